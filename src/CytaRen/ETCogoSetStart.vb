' Lets the user pick the start point of a coordinate-geometry traverse on the map while editing.
' Each mouse move converts the pointer to map coordinates, snaps it through the editor's snap
' environment and shows it as the editor's agent. A click projects that snapped point into the
' current edit layer's spatial reference and writes it into the shared form held by
' AppContext.ExtensionHost. OnClick must run before the mouse handlers, because it captures the
' view and display transformation they use.
Option Strict Off
Option Explicit On
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports System.Runtime.InteropServices
Imports CogoTools

Namespace CytaRen
<ProgId("CytaRen.ETCogoSetStart"), _
 ComClass(ETCogoSetStart.ClassId, ETCogoSetStart.InterfaceId, ETCogoSetStart.EventsId)> _
Public NotInheritable Class ETCogoSetStart
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "5bf3f0c6-64be-4079-9a13-abcee32eed1a"
    Public Const InterfaceId As String = "fbdfb283-c32b-47aa-92dc-0b2f1e881240"
    Public Const EventsId As String = "f0b263b1-775c-4a72-a68a-4d5b478866a3"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' This function exists to suppress an ArcGIS warning dialog:
        ' "To use this command it must be installed as part of the ... group"
        ' This dialog will appear the first time an extension-based command
        ' is called from a group for which IItem::Group has not been set to TRUE.

        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' The registry key is string-table entry 1 used as a format pattern with the class GUID filled
    ''' in, and MxCommands adds it to the ArcMap commands component category; unregistration builds
    ''' the identical key so the same entry is removed.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region
#End Region

    Private m_editor As IEditor
    ''' <summary>
    ''' Cached result of the edit-layer check, recomputed on start and stop of editing and returned
    ''' by Enabled.
    ''' </summary>
    Private m_blnEnable As Boolean

    ''' <summary>
    ''' Captured in OnClick and Nothing until then, so OnMouseMove and AfterDraw depend on the tool
    ''' having been clicked first.
    ''' </summary>
    Private pActiveView As IActiveView
    Private pDisplayTransformation As ESRI.ArcGIS.Display.IDisplayTransformation
    Private pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
    ''' <summary>
    ''' Compared in AfterDraw to decide whether one extra refresh is due; AfterDraw replaces it with
    ''' entry 101 after that refresh.
    ''' </summary>
    Dim strCurrToolName As String
    Dim blnIsMouseDown As Boolean
    Dim distX As Integer
    Dim distY As Integer
    Dim pPointStart As ESRI.ArcGIS.Geometry.IPoint
    Dim pPointEnd As ESRI.ArcGIS.Geometry.IPoint
    Dim m_snapEnviron As ISnapEnvironment
    ''' <summary>
    ''' Snapped map point drawn as the editor agent and taken as the start on click; OnCreate gives
    ''' it an empty Point so Refresh has an object before the first move.
    ''' </summary>
    Dim mNewpoint As IPoint
    ''' <summary>
    ''' True while an agent drawn by an earlier move is still on screen and must be inverted away
    ''' before the next one is drawn.
    ''' </summary>
    Dim blnMouseMove As Boolean
    Private WithEvents m_pEditorEvents As Editor
    Private WithEvents m_pActiveViewEvents As Map

    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(5045)
        MyBase.m_message = StringTable.GetString(5070)
        MyBase.m_toolTip = StringTable.GetString(5070)
        MyBase.m_name = StringTable.GetString(5131)
        MyBase.m_helpID = 1015
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.cogoSetStartPoint_1 'Bitmap must 16x16 with a 24-bit color 

        Try
            ' The cursor is read from an embedded byte resource through a memory stream; if that
            ' fails a message is shown and construction continues without the custom cursor.
            Dim strm As New System.IO.MemoryStream(ToolImageResources.CROSS02)
            m_cursor = New System.Windows.Forms.Cursor(strm)
        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(5160))
        End Try

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            StringTables.Initialize()
            ' Weighted sum of four integer-table entries; unless it is exactly 28 the tool is
            ' disabled and none of the editor wiring below happens.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then

                MyBase.m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    m_blnEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
                    AppContext.MxApplication = hook
                    m_editor = EditorAccess.GetEditor()
                    ' Assigning the WithEvents field with the Editor class type is what connects
                    ' the OnStartEditing and OnStopEditing handlers.
                    Me.m_pEditorEvents = CType(m_editor, ESRI.ArcGIS.Editor.Editor)

                    MyBase.m_enabled = m_blnEnable

                    mNewpoint = New Point
                    m_snapEnviron = CType(m_editor, ISnapEnvironment) 'Dynamic Cast

                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , StringTable.GetString(71))
        End Try


    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_blnEnable
        End Get
    End Property

    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing

        Try

            m_blnEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try

    End Sub

    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing

        Try

            m_blnEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try
    End Sub

    ''' <summary>
    ''' Refresh redraws the view, which raises AfterDraw again; switching strCurrToolName to entry
    ''' 101 right after it means the extra refresh happens once instead of repeating on every draw.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try

            If strCurrToolName = StringTable.GetString(94) Then
                pActiveView.Refresh()
                strCurrToolName = StringTable.GetString(101)
            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try

    End Sub

    ''' <summary>
    ''' Gathers what the mouse handlers need from the focus map; assigning the map to the WithEvents
    ''' field connects AfterDraw, and resetting blnMouseMove stops the first move from erasing an
    ''' agent that was never drawn.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        pActiveView = CType(pMxDoc.FocusMap, IActiveView)
        pDisplayTransformation = pActiveView.ScreenDisplay.DisplayTransformation

        m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
        pScreenDisplay = pActiveView.ScreenDisplay

        blnMouseMove = False

        m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
        pScreenDisplay = pActiveView.ScreenDisplay

    End Sub

    ''' <summary>
    ''' Returning True tells ArcMap the right-click was handled, so the default context menu is not
    ''' shown while the tool is active.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' Keeps one agent on screen: the old agent is inverted away, the pointer is converted to map
    ''' units, snapped in place and drawn again at the result.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try

            distX = X
            distY = Y

            If blnMouseMove Then m_editor.InvertAgent(mNewpoint, 0)
            blnMouseMove = True
            mNewpoint = pDisplayTransformation.ToMapPoint(X, Y)

            'Snap as required and get new coordinates
            Dim blnSnapped As Boolean = m_snapEnviron.SnapPoint(mNewpoint)

            ' SnapPoint moves mNewpoint itself when a snap is found, so its Boolean result is not
            ' needed; the agent is drawn at the point either way.
            m_editor.InvertAgent(mNewpoint, 0)

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443))
        End Try
    End Sub
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try

            blnIsMouseDown = True

            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
            Dim pMap As ESRI.ArcGIS.Carto.IMap
            pMap = pMxDoc.FocusMap
            Dim pSR As ISpatialReference
            pSR = pMap.SpatialReference
            Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
            pEditLayers = CType(m_editor, ESRI.ArcGIS.Editor.IEditLayers) 'Dynamic Cast
            Dim pLayer As IFeatureLayer
            pLayer = pEditLayers.CurrentLayer
            If pLayer Is Nothing Then Exit Sub

            Dim pgeodataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            pgeodataset = CType(pLayer, ESRI.ArcGIS.Geodatabase.IGeoDataset) 'Dynamic Cast
            Dim pSRFC As ESRI.ArcGIS.Geometry.ISpatialReference
            pSRFC = pgeodataset.SpatialReference

            Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
            ' pPoint refers to the same object as mNewpoint, so Project changes mNewpoint in
            ' place: the point is tagged with the map's spatial reference and converted into the
            ' layer's, and the labels show layer coordinates.
            pPoint = mNewpoint
            pPoint.SpatialReference = pSR
            pPoint.Project(pSRFC)

            If Not AppContext.ExtensionHost Is Nothing Then
                Dim iDecimal As Integer
                ' Precision is the form's precision text when it is numeric and 2 otherwise; for
                ' example X of 1234.5678 at precision 2 shows as 1,234.57 where the locale groups
                ' thousands with commas.
                If IsNumeric(AppContext.ExtensionHost.TxtLPrec.Text) Then
                    iDecimal = AppContext.ExtensionHost.TxtLPrec.Text
                Else
                    iDecimal = 2
                End If
                AppContext.ExtensionHost.LabXStart.Text = FormatNumber(pPoint.X, iDecimal)
                AppContext.ExtensionHost.LabYStart.Text = FormatNumber(pPoint.Y, iDecimal)

                AppContext.ExtensionHost.LabXCur.Text = FormatNumber(pPoint.X, iDecimal)
                AppContext.ExtensionHost.LabYCur.Text = FormatNumber(pPoint.Y, iDecimal)
                AppContext.ExtensionHost.CmbMethod.Enabled = True


                ' Only when the grid already has rows is createTraverse(True, False) called, after
                ' the new start coordinates have been written.
                If AppContext.ExtensionHost.PFlexGrid.RowCount > 0 Then
                    Dim pgeom As ESRI.ArcGIS.Geometry.IGeometry
                    pgeom = AppContext.ExtensionHost.createTraverse(True, False)

                End If

            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711))
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Finds a command bar and an item on it by string-table entries, deletes the item and
    ''' refreshes the bar; either lookup coming back empty ends the method quietly.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pApp As IApplication
        Dim pDoc As IDocument
        Dim pComItem As ESRI.ArcGIS.Framework.ICommandItem
        Dim pUid As ESRI.ArcGIS.esriSystem.UID
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar

        pUid = New UID
        Try

            pApp = CType(AppContext.MxApplication, IApplication)
            pDoc = pApp.Document
            pCommandBar = CType(pDoc.CommandBars.Find(StringTable.GetString(4813), False, False), ESRI.ArcGIS.Framework.ICommandBar)
            If pCommandBar Is Nothing Then Exit Sub

            Dim pUID2 As New ESRI.ArcGIS.esriSystem.UID
            pUID2.Value = StringTable.GetString(5811)
            pComItem = pCommandBar.Find(pUID2, False)
            If pComItem Is Nothing Then Exit Sub
            pComItem.Delete()
            CType(pCommandBar, ICommandItem).Refresh()

        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(4907))
        End Try

    End Sub

    ''' <summary>
    ''' Redraws the agent onto the given device context so it stays visible after the display is
    ''' repainted; errors are ignored and pMxDoc is released in Finally either way.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument

        pApp = CType(AppContext.MxApplication, IApplication)
        pMxDoc = CType(pApp.Document, IMxDocument)

        Try
            m_editor.InvertAgent(mNewpoint, hDC)
        Catch ex As Exception

        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try

    End Sub

End Class
End Namespace
