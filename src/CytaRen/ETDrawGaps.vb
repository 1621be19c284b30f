' Provides an ArcMap editor tool that lets the user drag a rectangle over the current edit layer
' and then passes that rectangle, with a gap symbol built from the settings, to
' PolygonBuilder.ETGridHighlightSelected. OnCreate must run first: it checks the string tables,
' stores the application hook and gets the editor. OnClick then caches the focus map's view,
' screen display and display transformation, which OnMouseDown reads, so OnClick has to run before
' the first mouse press. OnMouseDown projects the dragged envelope from the map's spatial
' reference into the feature class's, stops when no features are counted, and releases its
' references in a Finally block.
Option Strict OFF
Option Explicit ON

Imports System.IO
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display

Imports CogoTools

Namespace CytaRen
''' <summary>
''' Registered for COM under the three GUID constants below so ArcMap can create it by ProgId;
''' BaseTool supplies the command plumbing, and this class fills in its caption, bitmap and cursor
''' fields and overrides the lifecycle and mouse hooks.
''' </summary>
<ComClass(ETDrawGaps.ClassId, ETDrawGaps.InterfaceId, ETDrawGaps.EventsId)> _
<ProgId("CytaRen.ETDrawGaps")> _
Public NotInheritable Class ETDrawGaps
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "3c16f6a2-53d2-4df1-9104-b02f7dff668f"
    Public Const InterfaceId As String = "f71cdb14-098b-4335-a80f-0ef090b436a0"
    Public Const EventsId As String = "d03c7c60-4e0a-4d1c-a863-d61358bcb2e1"
#End Region

#Region "COM Registration Function(s)"
	''' <summary>
	''' Called when the assembly is registered for COM; it delegates to the category helper so the
	''' tool is listed among ArcMap commands.
	''' </summary>
	<ComRegisterFunction(), ComVisibleAttribute(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ET_ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction(), ComVisibleAttribute(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ET_ArcGISCategoryUnregistration(registerType)
	End Sub
#Region "ArcGIS Component Category Registrar generated code"
	''' <summary>
	''' Adds the class's CLSID key, built from the type's GUID, to the Mx commands component
	''' category.
	''' </summary>
	Private Shared Sub ET_ArcGISCategoryRegistration(ByVal registerType As Type)
		' The doubled braces give literal braces, for example
		' "HKEY_CLASSES_ROOT\CLSID\{3c16f6a2-53d2-4df1-9104-b02f7dff668f}".
		Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}",registerType.GUID)
		MxCommands.Register(key)

	End Sub
	''' <summary>
	''' Builds the same CLSID key as the registration helper, so the entry removed matches the one
	''' added.
	''' </summary>
	Private Shared Sub ET_ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}",registerType.GUID)
		MxCommands.Unregister(key)

	End Sub

#End Region
#End Region


    ''' <summary>
    ''' Sets the BaseTool fields that ArcMap reads for the caption, tooltip, status message,
    ''' category and help lookup.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "VelriVan"
        MyBase.m_caption = "Æ Delete Gaps Within or Touching Existing Polygons"
        MyBase.m_message = "Delete Gaps Within or Touching Existing Polygons"
        MyBase.m_toolTip = "Delete Gaps Within or Touching Existing Polygons"
        MyBase.m_name = "Delete Gaps Within or Touching Existing Polygons2"
        MyBase.m_helpID = 1020
        MyBase.m_helpFile = AppContext.HelpFilePath



        MyBase.m_bitmap = ToolImageResources.draw_gaps2
        ' The cursor comes from an embedded resource; if loading fails the exception is swallowed,
        ' so construction still succeeds with m_cursor left unset.
        Try
            Dim memoryStream As MemoryStream = New MemoryStream(ToolImageResources.Select_Rect_ET)
            Me.m_cursor = New System.Windows.Forms.Cursor(memoryStream)
        Catch ex As System.Exception
        End Try


    End Sub
#Region "public properties"

#End Region
#Region "private variables"
    ''' <summary>
    ''' Taken in OnCreate; OnMouseDown reads the current edit layer through its IEditLayers
    ''' interface.
    ''' </summary>
    Private m_pEditor As IEditor
    ''' <summary>
    ''' Held as the concrete Editor class under WithEvents, so assigning it subscribes this class to
    ''' the editor's events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Assigned in OnClick from the focus map, which attaches the AfterDraw handler below.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    ''' <summary>
    ''' Backs Enabled; only GetEditFeatureOnly and GetEditAnyFeature set it.
    ''' </summary>
    Private m_editfeatsonly As Boolean
    ''' <summary>
    ''' Compared in AfterDraw against a fixed marker string to decide whether one extra refresh is
    ''' due.
    ''' </summary>
    Private m_strPrevViewName As String
    ''' <summary>
    ''' Cached in OnClick together with the two display fields below.
    ''' </summary>
    Private m_pActiveView As IActiveView
    Private m_pDispTrans As IDisplayTransformation
    Private m_pDisp As IScreenDisplay
    ''' <summary>
    ''' Last pointer position, updated by OnMouseMove.
    ''' </summary>
    Private m_lastX As Integer
    Private m_lastY As Integer
    Private m_bNewSketchStartedinThisTool As Boolean
#End Region


#Region "Overridden Class Methods"

#Region "copy what is below in class clsArcOutput to your class"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try


            StringTables.Initialize()

            Dim k As Integer
            ' A weighted sum of entries from the freshly initialized string tables must equal 28;
            ' otherwise the tool is disabled and returns before the hook and editor are stored.
            k = (2 * StringTables.IntTableA(5)) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + (2 * StringTables.IntTableA(8))
            If Not k = 28 Then
                Me.m_enabled = False
                Exit Sub
            End If

            ' A Nothing hook skips all setup and leaves m_enabled as it was.
            If Not hook Is Nothing Then


                'Get a reference to the Application object.
                If TypeOf hook Is IMxApplication Then
                    ' Stored in the shared context so OnClick and OnMouseDown can reach the
                    ' document.
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)


                    'check the state again
                    Me.m_enabled = m_editfeatsonly
                Else
                    Me.m_enabled = False
                End If
            End If
        Catch
            ' Any failure during setup is reported with the tool's category as the message box
            ' title.
            MsgBox(Err.Description, , m_category)
        End Try
    End Sub


    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Returns the cached flag instead of querying the layers on each call, so Enabled only
            ' changes when one of the two methods below refreshes it.
            Return (m_editfeatsonly)
        End Get
    End Property


    ''' <summary>
    ''' Asks LayerUtilities.IsValidEditLayer with the same arguments as GetEditAnyFeature; the two
    ''' differ only on error, where this one resets the flag to False.
    ''' </summary>
    Private Sub GetEditFeatureOnly()
        Try
            m_editfeatsonly = LayerUtilities.IsValidEditLayer("arcinfo", False, False)
        Catch
            m_editfeatsonly = False
            MsgBox("Err.Number: " & Err.Number & vbNewLine & _
                      "Err.Description: " & Err.Description & vbNewLine & _
                       "Err.Source: " & Err.Source + vbNewLine + _
                       "Unexpected error Function: GetEditFeatureOnly")
        End Try

    End Sub
    ''' <summary>
    ''' On error this variant reports the failure but keeps the previous flag value.
    ''' </summary>
    Private Sub GetEditAnyFeature()

        Try
            m_editfeatsonly = LayerUtilities.IsValidEditLayer("arcinfo", False, False)
        Catch
            MsgBox("Err.Number: " & Err.Number & vbNewLine & _
                       "Err.Description: " & Err.Description & vbNewLine & _
                        "Err.Source: " & Err.Source + vbNewLine + _
                        "Unexpected error Function: GetEditAnyFeature")
        End Try

    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Refresh leads to another draw and another AfterDraw, so the marker is switched right
            ' after it to keep that redraw from triggering yet another refresh.
            If m_strPrevViewName = "ET_Globals.ET_GlobalsET_DRAWNEWBORINGRING" Then
                m_pActiveView.Refresh()
                m_strPrevViewName = "ET_Globals.ET_GlobalsET_NOTDRAWNEWBORINGRING"
            End If

        Catch
            MsgBox("Err.Number: " & Err.Number & vbNewLine & _
                       "Err.Description: " & Err.Description & vbNewLine & _
                        "Err.Source: " & Err.Source + vbNewLine + _
                        "Unexpected error Function: m_pActiveViewEvents_AfterDraw")
        End Try

    End Sub
    ''' <summary>
    ''' Assigning the WithEvents field attaches AfterDraw to the current focus map; clicking again
    ''' after the focus map changes reattaches it to the new map.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim mxApp As IApplication = AppContext.MxApplication
        Dim doc As IMxDocument = mxApp.Document

        m_pActiveView = doc.FocusMap

        m_pDispTrans = m_pActiveView.ScreenDisplay.DisplayTransformation

        m_pActiveViewEvents = CType(doc.FocusMap, ESRI.ArcGIS.Carto.Map)

        m_pDisp = m_pActiveView.ScreenDisplay

    End Sub


    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Does all the work on the press itself, because TrackNew runs the whole drag until release,
    ''' which is why OnMouseUp is empty.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim highlighted As Boolean
        Dim pActiveView As IActiveView
        Dim pEditLayers As IEditLayers
        Dim pEditor As IEditor
        Dim mouseCursor As ESRI.ArcGIS.Framework.IMouseCursor
        Dim mxdoc As IMxDocument
        ' Set to Nothing up front, like pMap below, so the Finally block can release both even
        ' when the method exits before they are assigned.
        mxdoc = Nothing

        Dim pCurrentLayer As IFeatureLayer
        Dim pFC As IFeatureClass
        Dim pDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim idReturn As Integer
        Dim pMap As IMap
        pMap = Nothing
        Dim removePolyEnv As IEnvelope

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pRubberEnvelope As IRubberBand
        pRubberEnvelope = New RubberEnvelope
        Dim theoutlinewidth As Double
        Dim lwrupdatecount As Long

        ' A step marker only: its last value is shown in the error message to locate the failing
        ' step, and the values are not in ascending order.
        lwrupdatecount = 0
        Try
            pEditor = EditorAccess.GetEditor()
            pRubberEnvelope = New RubberEnvelope
            removePolyEnv = pRubberEnvelope.TrackNew(m_pDisp, Nothing)   'removePolyEnv is in the active data frame spatial reference
            lwrupdatecount = 11
            ' A cancelled drag gives Nothing; Exit Sub here still runs the Finally block.
            If removePolyEnv Is Nothing Then
                Exit Sub
            End If


            Dim pApp As IApplication = AppContext.MxApplication
            mxdoc = pApp.Document


            pMap = mxdoc.FocusMap
            ' Uses the editor from OnCreate rather than the local pEditor; with no current layer
            ' the next line throws and lands in the Catch.
            pEditLayers = CType(m_pEditor, IEditLayers)


            pCurrentLayer = pEditLayers.CurrentLayer
            pFC = pCurrentLayer.FeatureClass
            lwrupdatecount = 2
            pDataset = CType(pFC, IGeoDataset)
            pSpatialRef = pDataset.SpatialReference

            'we should have a valid polygon to begin with

            'now convert this to the featureclass spatial reference
            removePolyEnv.SpatialReference = pMap.SpatialReference
            ' The map's reference has to be set first because Project converts from the geometry's
            ' own spatial reference.
            removePolyEnv.Project(pSpatialRef)  'removePolyEnv is now in the feature class spatial reference
            ' Counts features against the projected envelope, so geometry and feature class share
            ' one spatial reference.
            idReturn = LayerUtilities.ET_GetFeatureCountByGeometry(removePolyEnv, pFC, pSpatialRef, StringTable.GetString(266))

            If idReturn <= 0 Then 'special error codes
                Exit Sub
            End If

            lwrupdatecount = 31
            theoutlinewidth = SettingsAccess.Settings.GapOutlineWidth

            lwrupdatecount = 313
            If mxdoc.FocusMap.ReferenceScale > 0 Then
                Dim dOnePixelPoints As System.Double
                ' The width in points that draws as one pixel at the reference scale.
                dOnePixelPoints = (72.0 / m_pDispTrans.Resolution) * mxdoc.FocusMap.MapScale / mxdoc.FocusMap.ReferenceScale
                'if it is a black outline, don't draw the selected geometry widths that large, because it covers up square corners, etc.
                If theoutlinewidth < dOnePixelPoints Then
                    ' Example: at 96 dpi, map scale 2000 and reference scale 1000 give
                    ' 72/96*2000/1000 = 1.5 points, so a configured width of 1 becomes 1.65;
                    ' widths of 1.5 or more are kept.
                    theoutlinewidth = dOnePixelPoints * 1.1
                End If
            End If


            'changed 7/19/07 to display the gap being removed, instead of
            'the removePolyEnv which can be much larger.
            'don't need to tell it to select anything - it wasn't selected - just to display it
            'Display this area
            'Using symbols that are very similar to the standard select symbols.    Although
            'the standard select symbols have a width of 0 for the fill, and a width of 0 for
            'the outline if Topology is not displayed.

            lwrupdatecount = 314
            Dim pColorOutline As IRgbColor
            pColorOutline = New RgbColor
            lwrupdatecount = 315
            ' Only the R, G and B channels of the settings colors are copied into the ArcObjects
            ' colors.
            pColorOutline.Red = CInt(SettingsAccess.Settings.GapOutColor.R)
            pColorOutline.Green = CInt(SettingsAccess.Settings.GapOutColor.G)
            pColorOutline.Blue = CInt(SettingsAccess.Settings.GapOutColor.B)
            Dim pOutline As ISimpleLineSymbol
            pOutline = New SimpleLineSymbol
            pOutline.Color = pColorOutline
            pOutline.Width = theoutlinewidth
            lwrupdatecount = 316
            Dim pColor As IRgbColor
            pColor = New RgbColor
            pColor.Red = CInt(SettingsAccess.Settings.GapFillColor.R)
            pColor.Green = CInt(SettingsAccess.Settings.GapFillColor.G)
            pColor.Blue = CInt(SettingsAccess.Settings.GapFillColor.B)
            Dim pFillSym As ISimpleFillSymbol
            pFillSym = New SimpleFillSymbol
            pFillSym.Color = pColor
            ' The outline carries the width worked out above, so with a reference scale the gap
            ' edge uses the widened value.
            pFillSym.Outline = pOutline

            Dim theOn, theIs As Boolean
            theOn = ArcObjectHelpers.IsTopologyEnabled()
            If theOn Then
                theIs = SettingsAccess.Settings.Map_Topology
            Else
                theIs = False
            End If
            lwrupdatecount = 317
            ' Tied to the editor's display and handed to ETGridHighlightSelected along with the
            ' fill symbol.
            pInvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
            pInvalidArea.Display = pEditor.Display
            mouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
            mouseCursor.SetCursor(2)


            ' Receives the envelope already projected into the feature class's spatial reference;
            ' the Boolean result is kept in highlighted.
            highlighted = PolygonBuilder.ETGridHighlightSelected(pCurrentLayer, removePolyEnv, pInvalidArea, pFillSym, False, "Delete Gaps  ", AppContext.MxApplication)


            Exit Sub

        Catch
            MsgBox("Err.Number: " & Err.Number & vbNewLine & _
                      "Err.Description: " & Err.Description & vbNewLine & _
                       "Err.Source: " & Err.Source + vbNewLine + _
                       "Unexpected error Function: OnMouseDown" + vbNewLine + _
                       "lwrupdatecount: " & lwrupdatecount)
        Finally
            ' Only the document and map go through ET_ReleaseObject; the remaining references are
            ' just cleared.
            ArcObjectHelpers.ET_ReleaseObject(mxdoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)

            pEditor = Nothing
            pActiveView = Nothing
            removePolyEnv = Nothing
            pRubberEnvelope = Nothing
            pEditLayers = Nothing
            pCurrentLayer = Nothing
            pFC = Nothing
            pSpatialRef = Nothing
            pInvalidArea = Nothing
            mouseCursor = Nothing
            pDataset = Nothing
        End Try

    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try




            ' Records the pointer position on every move; nothing else happens here.
            m_lastX = X
            m_lastY = Y

        Catch ex As System.Exception
            MsgBox("Err.Number: " & Err.Number & vbNewLine & _
                          "Err.Description: " & Err.Description & vbNewLine & _
                           "Err.Source: " & Err.Source + vbNewLine + _
                           "Unexpected error Function: OnMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Empty because TrackNew in OnMouseDown has already consumed the drag through the button
    ''' release.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
#End Region
#End Region

End Class
End Namespace
