' Provides an ArcMap tool that lets the user drag a rectangle on the focus map and runs a
' duplicate-point routine over the current edit layer's features inside that rectangle, all as one
' undoable edit operation. OnCreate stores the application hook and subscribes to editor events.
' The start-editing and stop-editing handlers recompute the flag that Enabled returns. OnClick
' caches the focus map's view and display objects, and OnMouseMove records the pointer position
' for OnKeyUp. OnMouseDown does the actual work and does not depend on that cached state.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports CogoTools

Namespace CytaRen
<ComClass(ETRemoveDupPoints.ClassId, ETRemoveDupPoints.InterfaceId, ETRemoveDupPoints.EventsId), _
 ProgId("CytaRen.ETRemoveDupPoints")> _
Public NotInheritable Class ETRemoveDupPoints
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs identify the class to COM; changing them registers it as a different class, so
    ''' anything that refers to the old identifiers no longer finds the tool.
    ''' </summary>
    Public Const ClassId As String = "2d0a16aa-9543-4c76-8365-f4f4e075c95e"
    Public Const InterfaceId As String = "71a9ced9-2ebc-474d-8ef7-7d1d3e13010f"
    Public Const EventsId As String = "d5fde997-68c9-4f5f-bf0e-0befebafc815"
#End Region

#Region "class members"
    Dim m_pEdtr As IEditor
    ''' <summary>
    ''' Assigning these WithEvents fields is what connects the Handles methods below: the editor is
    ''' assigned in OnCreate and the focus map in OnClick.
    ''' </summary>
    Dim WithEvents m_pEditorEvents As Editor
    Dim WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' Availability flag returned by Enabled; it is recomputed only when editing starts or stops,
    ''' so it is False until the first of those events.
    ''' </summary>
    Dim m_ETlngEnabled As Boolean
    ''' <summary>
    ''' Compared in the AfterDraw handler; when it matches string entry 94 the view refreshes once
    ''' and the value moves on to entry 101.
    ''' </summary>
    Dim m_strMousePos As String
    Dim m_ActiveView As IActiveView
    Dim m_DisplayTransformation As IDisplayTransformation
    Dim m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last screen position reported by OnMouseMove, converted to a map point in OnKeyUp.
    ''' </summary>
    Dim m_intX As Integer
    Dim m_intY As Integer
    Private m_Selecting As Boolean
#End Region

    'A creatable COM class must have a Public Sub New() 
    'with no parameters, otherwise, the class will not be 
    'registered in the COM registry and cannot be created 
    'via CreateObject.
    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(104249)
        m_message = StringTable.GetString(104296)
        m_toolTip = StringTable.GetString(104296)
        m_name = StringTable.GetString(104432)
        m_helpID = 1049
        m_helpFile = AppContext.HelpFilePath

        'get the bitmap
        m_bitmap = ToolImageResources.delete_dup_points

        'set the cursor
        Try
            ' The cursor is built from embedded resource bytes, and any failure is swallowed so
            ' that construction still succeeds, leaving m_cursor unset.
            Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try

    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support 
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support 
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call 

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Registration and unregistration format the same string-table entry with the class GUID,
        ' so both must keep using entry 1 to add and remove the same key.
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try    'hook help information 
            ' The tables must be initialized before IntTableA is read on the next line.
            StringTables.Initialize()

            Dim SystemExtCheck As Integer
            ' Entries 5 and 8 count twice and entries 2 and 9 once; for instance, values 3, 4, 8
            ' and 5 give 6+4+8+10 = 28. Any other total disables the tool and skips all hook
            ' setup.
            SystemExtCheck = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)

            If SystemExtCheck <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            ' A Nothing hook leaves m_enabled and the editor fields untouched.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.HookApplication = CType(hook, IMxApplication)
                    'get the Editor object
                    m_pEdtr = EditorAccess.GetEditor()
                    ' Assigning the editor to the WithEvents field is what makes CheckEnableState
                    ' and SetEnableState receive start-editing and stop-editing events.
                    m_pEditorEvents = CType(m_pEdtr, Editor)
                    m_enabled = m_ETlngEnabled

                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            ' Any failure during setup is reported in a message box titled with the tool's
            ' category string.
            Dim s As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try

    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Availability follows only the edit-layer check made when editing starts or stops.
            Return m_ETlngEnabled
        End Get
    End Property

    Private Sub CheckEnableState() Handles m_pEditorEvents.OnStartEditing

        'Check for toolkit license

        Try
            ' Validates the current edit layer against string entry 1085; if the check throws, the
            ' tool is disabled and the error is shown.
            m_ETlngEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1085))

        Catch ex As Exception
            m_ETlngEnabled = False
            MsgBox(StringTable.GetString(339) & Err.Number _
                   & StringTable.GetString(352) & Err.Description _
                   & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try

    End Sub

    Private Sub SetEnableState() Handles m_pEditorEvents.OnStopEditing

        'Check for toolkit license

        Try
            ' Unlike the start-editing handler, a failure here keeps the previous flag value
            ' instead of clearing it.
            m_ETlngEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1085))

        Catch ex As Exception
            Dim s As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number _
                                        & StringTable.GetString(352) & Err.Description _
                                        & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try

    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try

            Select Case m_strMousePos
                Case StringTable.GetString(94)
                    ' The state is switched right after the refresh so that later AfterDraw events
                    ' do not keep refreshing the view.
                    m_ActiveView.Refresh()
                    m_strMousePos = StringTable.GetString(101)

            End Select

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number _
                   & StringTable.GetString(352) & Err.Description _
                   & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub

    'Other class methods

    Public Overrides Sub OnClick()
        Dim pApplication As IApplication
        Dim pDocument As IMxDocument
        ' get the activeview
        pApplication = AppContext.HookApplication
        pDocument = pApplication.Document
        ' The focus map serves as the active view, and its display transformation is cached for
        ' the point conversion in OnKeyUp.
        m_ActiveView = pDocument.FocusMap
        m_DisplayTransformation = m_ActiveView.ScreenDisplay.DisplayTransformation
        ' Each click re-points the AfterDraw subscription to whatever map has focus at that
        ' moment.
        m_pActiveViewEvents = pDocument.FocusMap
        m_pScreenDisplay = m_ActiveView.ScreenDisplay
    End Sub

    ''' <summary>
    ''' Converts the last mouse position into a map point and scales that point's envelope by a
    ''' factor of 1.1 about its center. The S key then computes an extent tolerance for it. If
    ''' OnClick has not run yet, m_DisplayTransformation is Nothing and the error goes to the
    ''' message box.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pPoint As IPoint
        Dim m_Envelope As IEnvelope
        Dim ReturnSelectionCode As Double
        Dim promptForm As New ComboPromptOptionsForm

        Try
            'define point at the "m_DisplayTransformation" of point x, y 

            pPoint = m_DisplayTransformation.ToMapPoint(m_intX, m_intY)
            'define the envelope around the point
            m_Envelope = pPoint.Envelope
            m_Envelope.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case System.Windows.Forms.Keys.S
                    'Select the rectangle drawn 
                    ReturnSelectionCode = ArcObjectHelpers.ComputeExtentTolerance(m_Envelope)

            End Select

        Catch ex As Exception
            Dim s As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(106))
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pSpatialReference As ISpatialReference

        Dim Invalid As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim ProgressBar As IMouseCursor
        Dim ppFCursor As IFeatureCursor = Nothing
        Dim pFeatureLayer As IFeatureLayer
        Dim lngNoOfFeature As Integer
        Dim dblTolerance As Double
        Dim ReturnSelectionCode As Boolean

        Dim pEditor As IEditor
        Dim pEditLayer As IEditLayers
        Dim pFeatureClass As IFeatureClass
        Dim pActiveView As IActiveView
        Dim pRubberBand As IRubberBand
        Dim pEnvelope As IEnvelope
        Dim tmpGeoDataset As IGeoDataset
        Dim pArea As IArea
        Dim blnOpStarted As Boolean = False

        Try
            pEditor = EditorAccess.GetEditor()
            m_Selecting = True

            Dim blnEditFeatures As Boolean
            blnEditFeatures = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            Dim pApplication As IApplication = AppContext.HookApplication
            pDoc = pApplication.Document
            pMap = pDoc.FocusMap
            pActiveView = pMap
            ' The editor object also exposes IEditLayers, whose CurrentLayer is the layer that
            ' receives the edits.
            pEditLayer = pEditor

            'Define the rubberband
            pRubberBand = New RubberEnvelope

            ' TrackNew returns only once the user finishes dragging; a Nothing result ends the
            ' click without starting any edit.
            pEnvelope = pRubberBand.TrackNew(pDoc.ActiveView.ScreenDisplay, Nothing)
            m_Selecting = False
            If pEnvelope Is Nothing Then Exit Sub

            'Get the FeatureLayer
            pFeatureLayer = pEditLayer.CurrentLayer

            pFeatureClass = pFeatureLayer.FeatureClass
            ' A positive Fuzzy setting wins; for example, a setting of 0 falls back to the feature
            ' class XY tolerance.
            dblTolerance = SettingsAccess.Settings.Fuzzy
            If dblTolerance <= 0 Then dblTolerance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeatureClass)

            'Get the lngNoOfFeature
            tmpGeoDataset = pFeatureClass
            pSpatialReference = tmpGeoDataset.SpatialReference
            ' The rubber band is drawn in map coordinates, so the envelope is tagged with the
            ' map's spatial reference before being projected into the feature class's reference;
            ' projecting without that source reference would not convert the coordinates.
            pEnvelope.SpatialReference = pMap.SpatialReference
            pEnvelope.Project(pSpatialReference)
            lngNoOfFeature = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatureClass, pSpatialReference, StringTable.GetString(266))
            ' Leaving here, before StartOperation, means that an empty rectangle adds nothing to
            ' the undo stack.
            If lngNoOfFeature <= 0 Then Exit Sub
            pArea = CType(pEnvelope, IArea)
            ' The tolerance is converted between the two spatial references at the rectangle's
            ' centroid, so it is only exact near the middle of the selection.
            dblTolerance = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pArea.Centroid, dblTolerance, pSpatialReference, pMap.SpatialReference)

            'Hightlight the area
            Invalid = New ESRI.ArcGIS.Carto.InvalidArea
            Invalid.Display = pEditor.Display
            pEditor.StartOperation()
            ' This flag tells the Catch block whether an open operation needs aborting; failures
            ' before StartOperation skip the abort.
            blnOpStarted = True

            ppFCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatureClass, pSpatialReference, StringTable.GetString(266), StringTable.GetString(474))

            ProgressBar = New MouseCursor
            ' The busy cursor is set before the potentially long removal pass.
            ProgressBar.SetCursor(2)

            'Remove the duplicated points
            ReturnSelectionCode = ChamferTools.ET_RemoveDupPoints(pFeatureClass, ppFCursor, lngNoOfFeature, Invalid, dblTolerance, AppContext.HookApplication)

            'Refresh the view
            Invalid.Invalidate(esriScreenCache.esriAllScreenCaches)
            ' The string passed to StopOperation becomes the operation's name in the undo history.
            pEditor.StopOperation(StringTable.GetString(27888))
            blnOpStarted = False

            ' Any open attribute table for the layer is refreshed to show the edited features.
            TableWindowHelper.ET_RefreshTable(pFeatureLayer)
        Catch ex As Exception
            Dim s As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number _
                                           & StringTable.GetString(352) & Err.Description _
                                           & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
            ' Aborting rolls back every edit made since StartOperation, so a partial removal is
            ' not kept.
            If blnOpStarted Then pEditor.AbortOperation()

        Finally
            ' Only the document, map and feature cursor are released explicitly; releasing the
            ' cursor ends the search it holds. The other references are just cleared.
            ArcObjectHelpers.ET_ReleaseObject(CObj(pDoc))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pMap))
            ArcObjectHelpers.ET_ReleaseObject(CObj(ppFCursor))

            pEditor = Nothing
            pActiveView = Nothing
            pEnvelope = Nothing
            pRubberBand = Nothing
            pEditLayer = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
            pSpatialReference = Nothing
            Invalid = Nothing
            ProgressBar = Nothing
            tmpGeoDataset = Nothing
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            'x and y captured at mouse move
            m_intX = X
            ' Only the coordinates are stored here; OnKeyUp reads them later.
            m_intY = Y

        Catch ex As Exception
            Dim s As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number _
                                        & StringTable.GetString(352) & Err.Description _
                                        & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
End Namespace
