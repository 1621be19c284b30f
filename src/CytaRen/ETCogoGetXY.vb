' Tracks the mouse with the editor's snapping agent and, on a click, writes the snapped point's X
' and Y into two text boxes on the extension host's form, after projecting the point into the
' current edit layer's spatial reference. OnCreate links the tool to the editor, its snap
' environment and its start and stop editing events. OnClick binds the focus map's view, display
' transformation and draw events. OnMouseMove needs the transformation set in OnClick, and it
' keeps mptPoint2 current for OnMouseDown and Refresh. On mouse up, a command item is removed from
' a named command bar.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports CogoTools

Namespace CytaRen
''' <summary>
''' The COM attributes expose the class under the three GUIDs below, so ArcMap can create it by its
''' ProgId.
''' </summary>
<ComClass(ETCogoGetXY.ClassId, ETCogoGetXY.InterfaceId, ETCogoGetXY.EventsId), _
 ProgId("CytaRen.ETCogoGetXY")> _
Public NotInheritable Class ETCogoGetXY
    Inherits BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "71ea9011-3fcd-485f-9d5a-deee88ba8030"
    Public Const InterfaceId As String = "e4eb5839-83f1-40a1-91c4-ae1d227f647d"
    Public Const EventsId As String = "9f9b534b-d2f1-4229-8c5c-bb27b3a89882"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs during COM registration and adds the class to the ArcMap commands category.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ArcMapCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ArcMapCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcMapCategoryRegistration(ByVal registerType As System.Type)
        ' The registry key comes from a format string in the string table, with the type's GUID
        ' filled in.
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcMapCategoryUnregistration(ByVal registerType As System.Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region

#Region "Class Members"
    Private pEditor As IEditor
    Private pboolEnabled As Boolean
    Private pactiveview As IActiveView
    Private ptransform As IDisplayTransformation
    Private pfeedback As INewLineFeedback
    Private pdisplay As IScreenDisplay
    Private mstrrestoretool As String
    Private mblnstartsketch As Boolean
    Private mintX As Integer
    Private mintY As Integer
    ''' <summary>
    ''' mptPoint2 is the last snapped map point, shared by OnMouseMove, OnMouseDown and Refresh.
    ''' </summary>
    Private mptPoint1 As IPoint
    Private mpTempPoint As IPoint
    Private pisnapenv As ISnapEnvironment
    Private mptPoint2 As IPoint
    ''' <summary>
    ''' mblnfirsttime is False until the first move after OnClick, so no erase is attempted for an
    ''' agent that was never drawn.
    ''' </summary>
    Private mblnfirsttime As Boolean

    ''' <summary>
    ''' These fields are declared WithEvents so the Handles clauses below attach when they are
    ''' assigned.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor

    Private WithEvents m_pActiveViewEvents As Map

#End Region

    '''<summary>
    ''' Default constructor: Set the base class members for the command's name, caption, 
    ''' category, message, tooltip, helpfile, helpid, bitmap and cursor.
    ''' </summary>
    Sub New()
        MyBase.New()

        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(5045)
        MyBase.m_message = StringTable.GetString(5070)
        MyBase.m_toolTip = StringTable.GetString(5070)
        MyBase.m_name = StringTable.GetString(5131)
        MyBase.m_helpID = 1015
        MyBase.m_helpFile = AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.cogoSetStartPoint_1

        Try

            ' The cursor is built from resource bytes; if that fails, a message is shown and the
            ' base cursor stays in place.
            Dim memStream As New System.IO.MemoryStream(ToolImageResources.CROSS02)

            m_cursor = New System.Windows.Forms.Cursor(memStream)
        Catch ex As Exception
            Dim intanswer As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(5160), MsgBoxStyle.OkOnly)

        End Try

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' If the weighted sum of these four table entries is not 28, the tool is disabled and
            ' all setup below is skipped, leaving pEditor and the snap environment unset.
            Dim checkValue As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If checkValue <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If
            ' With no hook, m_enabled is left unchanged and nothing is wired.
            If hook Is Nothing Then Exit Sub
            If TypeOf hook Is IMxApplication Then
                ' The result is kept in pboolEnabled, which is what Enabled returns, rather than
                ' only in m_enabled.
                pboolEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
                AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                pEditor = EditorAccess.GetEditor()

                ' Assigning the WithEvents field subscribes the start and stop editing handlers.
                m_pEditorEvents = CType(pEditor, ESRI.ArcGIS.Editor.Editor)
                MyBase.m_enabled = pboolEnabled
                ' Seeds mptPoint2 so Refresh has a point to invert before any mouse move.
                mptPoint2 = New ESRI.ArcGIS.Geometry.Point

                Me.pisnapenv = CType(pEditor, ESRI.ArcGIS.Editor.ISnapEnvironment)

            Else
                MyBase.m_enabled = False
            End If

        Catch ee As Exception
            Dim intanswer As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try

    End Sub

    ''' <summary>
    ''' Returns pboolEnabled, not MyBase.m_enabled, so the check in OnCreate disables the tool only
    ''' because pboolEnabled keeps its default of False.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return pboolEnabled
        End Get

    End Property

#Region "Editor Events"

    ''' <summary>
    ''' The valid edit layer is rechecked when editing starts or stops, so the tool follows the edit
    ''' session.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing

        Try
            pboolEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch er As Exception
            Dim intanswer As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
              & Err.Description & StringTable.GetString(357) & Err.Source & _
              StringTable.GetString(4575))

        End Try
    End Sub

    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing

        Try
            pboolEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch er As Exception
            Dim intanswer As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
              & Err.Description & StringTable.GetString(357) & Err.Source & _
              StringTable.GetString(4575))

        End Try
    End Sub

#End Region

#Region "Map Events"

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            ' When the restore marker equals entry 94, the view is refreshed once and the marker
            ' is switched to entry 101, so later draws do not refresh again.
            If Me.mstrrestoretool = StringTable.GetString(94) Then
                Me.pactiveview.Refresh()
                Me.mstrrestoretool = StringTable.GetString(101)
            End If

        Catch er As Exception
            Dim intanswer As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
              & Err.Description & StringTable.GetString(357) & Err.Source & _
              StringTable.GetString(4644))
        End Try

    End Sub

#End Region

    Public Overrides Sub OnClick()

        Dim pApp As IApplication
        pApp = CType(AppContext.MxApplication, IApplication)

        Dim pDoc As IMxDocument
        pDoc = CType(pApp.Document, IMxDocument)

        ' we need to get a new IActiveview instance from the MAP  
        ' that way we get the PageLayout view as well as the Data View 
        pactiveview = CType(pDoc.FocusMap, IActiveView)
        ' This transformation converts screen pixels to map coordinates in OnMouseMove.
        ptransform = pactiveview.ScreenDisplay.DisplayTransformation

        Me.m_pActiveViewEvents = CType(pDoc.FocusMap, Map)
        pdisplay = pactiveview.ScreenDisplay

        ' Resetting the flag makes the next mouse move draw the agent without first erasing one.
        Me.mblnfirsttime = False

        Me.m_pActiveViewEvents = CType(pDoc.FocusMap, Map)
        pdisplay = pactiveview.ScreenDisplay


    End Sub

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean


        Return True

    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            Me.mintX = X
            Me.mintY = Y

            ' Inverting the agent again at its old point restores the screen there, so the
            ' previous marker is erased before the point moves.
            If Me.mblnfirsttime Then Me.pEditor.InvertAgent(mptPoint2, 0)
            Me.mblnfirsttime = True
            mptPoint2 = ptransform.ToMapPoint(X, Y)
            ' SnapPoint may move mptPoint2 in place to a snap location within tolerance, so the
            ' agent drawn next shows the snapped position.
            Dim bolsnap As Boolean = pisnapenv.SnapPoint(mptPoint2)

            Me.pEditor.InvertAgent(mptPoint2, 0)
        Catch ex As Exception
            Dim intanswer As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
           & Err.Description & StringTable.GetString(357) & Err.Source & _
           StringTable.GetString(443))
        End Try

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            Me.mblnstartsketch = True

            Dim pApp As IApplication
            pApp = CType(AppContext.MxApplication, IApplication)

            Dim pDoc As IMxDocument
            pDoc = CType(pApp.Document, IMxDocument)

            Dim pMap As IMap
            pMap = pDoc.FocusMap
            Dim pSpatialReference As ISpatialReference
            pSpatialReference = pMap.SpatialReference

            Dim pEditLayers As IEditLayers
            pEditLayers = CType(pEditor, IEditLayers)
            Dim pFLayer As IFeatureLayer
            pFLayer = pEditLayers.CurrentLayer

            ' With no current edit layer, nothing is written, though mblnstartsketch is already
            ' True.
            If pFLayer Is Nothing Then
                Exit Sub
            End If

            Dim pFeatureLayerGeoDataset As IGeoDataset
            pFeatureLayerGeoDataset = CType(pFLayer, IGeoDataset)

            Dim pSpatialReference2 As ISpatialReference
            pSpatialReference2 = pFeatureLayerGeoDataset.SpatialReference

            Dim pPointTest As IPoint
            ' Assigning the interface copies only the reference, so the projection below also
            ' changes the shared mptPoint2.
            pPointTest = mptPoint2
            ' The map's spatial reference is stamped on the point first, so Project knows its
            ' source system.
            pPointTest.SpatialReference = pSpatialReference

            pPointTest.Project(pSpatialReference2)


            If Not AppContext.ExtensionHost Is Nothing Then
                Dim piNumDecimals As Integer
                ' The precision comes from TxtLPrec when it is numeric, otherwise 2. For example,
                ' with "3", an X of 1234.5678 is written as 1234.568 in locale number format.
                If IsNumeric(AppContext.ExtensionHost.TxtLPrec.Text) Then
                    piNumDecimals = CType(AppContext.ExtensionHost.TxtLPrec.Text, Integer)
                Else
                    piNumDecimals = 2

                End If


                AppContext.ExtensionHost.TxtS1.Text = FormatNumber(pPointTest.X, piNumDecimals)
                AppContext.ExtensionHost.TxtS2.Text = FormatNumber(pPointTest.Y, piNumDecimals)
                ' Enabling CmbMethod lets the user continue once a start point is filled in.
                AppContext.ExtensionHost.CmbMethod.Enabled = True

            End If
        Catch ex As Exception
            Dim intanswer As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
           & Err.Description & StringTable.GetString(357) & Err.Source & _
           StringTable.GetString(4711))
        Finally

        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pCommandBar As ICommandBar
        Dim pDoc As IDocument
        Dim pUID As UID
        pUID = New UID
        Try
            Dim pApp As IApplication
            pApp = CType(AppContext.MxApplication, IApplication)
            pDoc = pApp.Document
            ' Looks up the command bar by its string table name; the False arguments mean no
            ' recursive search and no search for menus only.
            pCommandBar = CType(pDoc.CommandBars.Find(StringTable.GetString(4813), False, False), ICommandBar)
            If pCommandBar Is Nothing Then Exit Sub

            ' Create UID object and add the GUID  
            Dim pUIDToRemove As New UID
            pUIDToRemove.Value = StringTable.GetString(4994)
            'verify that there is the item on the toolbar
            Dim pCommandItem As ICommandItem
            ' Searches only this bar's top level for the item with that GUID; it is deleted and
            ' the bar repainted only if it is found.
            pCommandItem = pCommandBar.Find(pUIDToRemove, False)
            If Not pCommandItem Is Nothing Then
                'remove it
                pCommandItem.Delete()
                pCommandBar.Refresh()
            End If
        Catch ex As Exception
            Dim intanswer As MsgBoxResult = _
              MsgBox(Err.Description & StringTable.GetString(4907))

        End Try

    End Sub

    Public Overrides Sub Refresh(ByVal hDC As Integer)

        Dim pApp As IApplication
        pApp = CType(AppContext.MxApplication, IApplication)

        Dim pDoc As IMxDocument
        pDoc = CType(pApp.Document, IMxDocument)


        ' draw the new line feed back  
        ' This is simply a temp feedback before the edited or  
        ' new feature is actually created  
        Try

            ' On repaint, the agent is drawn at mptPoint2 onto the given device context, so the
            ' marker survives screen redraws.
            pEditor.InvertAgent(mptPoint2, hDC)
            ' The line feedback is refreshed only if one exists.
            If pfeedback Is Nothing Then Exit Sub
            pfeedback.Refresh(hDC)

        Catch ex As Exception

        Finally
            ' The COM reference to the document is released in Finally, so it is released even if
            ' drawing fails.
            ArcObjectHelpers.ET_ReleaseObject(CObj(pDoc))
        End Try


    End Sub


End Class
End Namespace
