' Adds an ArcMap editor command that turns the focus map's graphic elements into features of the
' editor's current layer. OnCreate ties the command to the editor and computes the enable state,
' and the editor's context menu event recomputes that state later. OnClick fills a new
' PolygonOptionsForm through ckOutLayer, which counts the map's polygon, polyline and point
' graphics, both all and selected, with ET_CountGraphicsByType, and enables the option groups that
' fit the layer's shape type. If the dialog ends with OK, ConvertGroup runs once per graphic kind
' inside one edit operation, and the collected display area is redrawn once afterwards.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports CogoTools

Namespace CytaRen
    ''' <summary>
    ''' CytaRen ETGraphicsToShapes Utility
    ''' </summary>
     <ComClass(ETGraphicsToShapes.ClassId, ETGraphicsToShapes.InterfaceId, ETGraphicsToShapes.EventsId), _
     ProgId("CytaRen.ETGraphicsToShapes")> _
    Public NotInheritable Class ETGraphicsToShapes
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "e41340de-f2cb-40dd-9ca1-2707630cc787"
        Public Const InterfaceId As String = "04204025-1527-4ffb-bfd5-78cace1c56b5"
        Public Const EventsId As String = "7113d3d9-433a-41a9-899f-70aa6a4e0c77"
#End Region

#Region "Class Constructor"
        Sub New()
            MyBase.New()

            ' m_category groups this command under "RenveTia" in the ArcMap Customize dialog,
            ' and m_name must stay unique among all registered commands.
            MyBase.m_category = "RenveTia" 'localizable text 
            MyBase.m_caption = "ET Graphics To Shapes" 'localizable text 
            MyBase.m_message = "Convert ET Graphics to Shapes" 'localizable text 
            MyBase.m_toolTip = "Convert ET Graphics to Shapes" 'localizable text 
            MyBase.m_name = "RenveTia_ETGraphicsToShapes"    'unique string ID like "MyCategory_MyCommand"

            MyBase.m_helpID = 1054
            MyBase.m_helpFile = AppContext.HelpFilePath
        End Sub
#End Region

#Region "Class Variables"
        'Editor instance handle
        Private pEditor As ESRI.ArcGIS.Editor.IEditor

        'Editor events instance handle
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

        'Command enable state
        Private m_bCommandEnable As Boolean
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Called by the .NET COM registration of the assembly; UnregisterFunction is its
        ''' counterpart when the assembly is unregistered.
        ''' </summary>
        <ComRegisterFunction(), ComVisible(False)> _
        Shared Sub RegisterFunction(ByVal registerType As Type)
            RegisterCommand(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Shared Sub UnregisterFunction(ByVal registerType As Type)
            UnregisterCommand(registerType)
        End Sub

        Private Shared Sub RegisterCommand(ByVal registerType As Type)
            ' The doubled braces are literal braces in String.Format, so the key reads
            ' HKEY_CLASSES_ROOT\CLSID\{guid} with this class's GUID inside the braces.
            Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ' Register the COM object in the Mxcommands category for use in ArcMap customization.
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
        End Sub

        Private Shared Sub UnregisterCommand(ByVal registerType As Type)
            ' Builds the same key as RegisterCommand, so unregistering removes exactly the
            ' category entry that registration added.
            Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            'Unregister the COM object from the Mxcommands category.
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
        End Sub
#End Region

#Region "Class method overrides"
        ''' <summary>
        ''' Occurs when this command is created
        ''' </summary>
        ''' <param name="hook">Instance of the application</param>
        Public Overrides Sub OnCreate(ByVal hook As Object)

            ' Any exception while hooking the application is shown in a message box and swallowed,
            ' so ArcMap keeps loading the command.
            Try

                'Before starting, check to make sure you are licensed to use this tool.
                StringTables.Initialize()

                '02/09/2010
                If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                    ' Enabled is overridden to return m_bCommandEnable, so this write alone does
                    ' not decide the button state; that field still holds its default False here,
                    ' which keeps the command disabled.
                    MyBase.m_enabled = False
                    Exit Sub
                End If

                ' A Nothing hook skips all setup, leaving pEditor unset and m_bCommandEnable at
                ' False, so the command reports itself disabled.
                If Not hook Is Nothing Then
                    'Disable if it is not the ArcMap application
                    If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then

                        AppContext.MxApplication = DirectCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                        ' The editor is looked up once here; OnClick later reads the current edit
                        ' layer and the display from this same reference.
                        pEditor = EditorAccess.GetEditor()
                        ' Assigning to the WithEvents field connects ETSetButtonEnableState_,
                        ' which handles OnContextMenu, to this editor.
                        m_pEditorEvents = pEditor

                        'Disable the command if there is no workspace.  Otherwise enable for now, 
                        'OnClick will handle additional checks.
                        ETSetButtonEnableState()
                        ' Copies the computed state into the base class field too, although the
                        ' overridden Enabled reads m_bCommandEnable directly.
                        MyBase.m_enabled = m_bCommandEnable

                    Else
                        MyBase.m_enabled = False
                    End If
                End If
            Catch ex As Exception
                Dim result As MsgBoxResult
                result = MsgBox(Err.Description, MsgBoxStyle.OkOnly, "RenveTia")
            End Try

        End Sub

        ''' <summary>
        ''' Only m_bCommandEnable decides the state. It is computed when the command is created
        ''' and again each time the editor raises OnContextMenu.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Return m_bCommandEnable
            End Get
        End Property

        ''' <summary>
        ''' Sub to enable or disable this tool based on the workspace selected and level of editing enabled.
        ''' </summary>
        Private Sub ETSetButtonEnableState()
            Try
                ' Or does not short-circuit, so all three workspace lists are checked each time;
                ' the command is enabled when any one of them yields a valid edit layer. Only the
                ' first check passes the two extra False arguments.
                m_bCommandEnable = LayerUtilities.IsValidEditLayer(g_gWorkspaceConnDirList, False, False) Or _
                                   LayerUtilities.IsValidEditLayer(g_gCadWorkspaceConnDirList) Or _
                                   LayerUtilities.IsValidEditLayer(g_gDWGCadWorkspaceConnDirList)

            Catch ex As Exception
                ' Any failure during the checks leaves the command disabled.
                m_bCommandEnable = False
                MsgBox("Error Number: " & Err.Number & vbCrLf & _
                       "Error Description: " & Err.Description & vbCrLf & _
                       "Error Source: " & Err.Source & vbCrLf & _
                       "Sub: ETSetButtonEnableState")
            End Try
        End Sub

        ''' <summary>
        ''' Sub to enable or disable this tool based on the workspace selected and level of editing enabled.
        ''' </summary>
        Private Sub ETSetButtonEnableState_() Handles m_pEditorEvents.OnContextMenu
            Try
                ' Same test as ETSetButtonEnableState, rerun each time the editor raises
                ' OnContextMenu, so the state is refreshed after OnCreate.
                m_bCommandEnable = LayerUtilities.IsValidEditLayer(g_gWorkspaceConnDirList, False, False) Or _
                                   LayerUtilities.IsValidEditLayer(g_gCadWorkspaceConnDirList) Or _
                                   LayerUtilities.IsValidEditLayer(g_gDWGCadWorkspaceConnDirList)

            Catch ex As Exception
                Dim result As MsgBoxResult
                result = MsgBox("Error Number: " & Err.Number & vbCrLf & _
                                "Error Description: " & Err.Description & vbCrLf & _
                                "Error Source: " & Err.Source & vbCrLf & _
                                "Sub: ETSetButtonEnableState")
            End Try
        End Sub

        ''' <summary>
        ''' Occurs when this command is clicked
        ''' </summary>
        Public Overrides Sub OnClick()
            Dim pMxApp As ESRI.ArcGIS.Framework.IApplication = Nothing
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
            Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
            Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
            Dim lHandle As Long
            Dim bCheck As Boolean
            Dim pFrmSelect As New PolygonOptionsForm
            Dim FrmAtClick As New SelsaLioAtClick '04/12/2010
            Dim pMap As ESRI.ArcGIS.Carto.IMap
            Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea  '04/12/2010
            Dim pPnt As ESRI.ArcGIS.Geometry.IPoint '04/12/2010
            Dim Left As Integer '04/12/2010
            Dim Top As Integer '04/12/2010
            Dim iOffsetX As Integer
            Dim iOffsetY As Integer
            Dim pCursor As ESRI.ArcGIS.Framework.IMouseCursor '04/12/2010
            Dim bOperationOpen As Boolean = False

            Try

                '04/12/2010
                pMxApp = AppContext.MxApplication
                ' The document, map and extent are read fresh at each click rather than kept from
                ' OnCreate.
                pMxDoc = pMxApp.Document
                pMap = pMxDoc.FocusMap
                pActiveView = pMxDoc.FocusMap
                pEnv = pActiveView.Extent
                ' The editor is queried as IEditLayers to get the layer chosen as the edit target;
                ' with no current layer the next line fails and the Catch reports it before any
                ' operation is opened.
                pEditLayers = pEditor
                pFeatureLayer = pEditLayers.CurrentLayer
                pFeatureClass = pFeatureLayer.FeatureClass
                pGeoDataset = pFeatureClass
                pSpatialReference = pGeoDataset.SpatialReference

                ' Pass info to form.
                pFrmSelect.LayerLabel.Text = pFeatureLayer.Name
                pFrmSelect.MapSrefLabel.Text = pMap.SpatialReference.Name
                ' ckOutLayer fills the form's labels and lists; a False result, after its own
                ' message, ends the click before any dialog or edit, and Finally still disposes
                ' the form.
                bCheck = ckOutLayer(pFeatureClass, pFrmSelect)


                If bCheck = False Then Exit Sub

                ' The upper-left corner of the visible extent is the anchor for placing the
                ' dialog.
                pPnt = pEnv.UpperLeft
                ' Setting GWL_HWNDPARENT makes the ArcMap main window the owner of the dialog, so
                ' the dialog stays above ArcMap.
                lHandle = AppContext.SetWindowLong(pFrmSelect.Handle.ToInt32, AppContext.GWL_HWNDPARENT, pMxApp.hWnd)

                '04/12/2010
                Dim bCheck1 As Boolean
                ' The form is moved only when the map point could be turned into screen
                ' coordinates; otherwise it opens at its default position.
                bCheck1 = FrmAtClick.TryGetScreenPosition(pPnt, Left, Top, iOffsetX, iOffsetY)
                If bCheck1 = True Then
                    pFrmSelect.Left = Left
                    pFrmSelect.Top = Top
                End If
                '04/12/2010

                Dim result As DialogResult = pFrmSelect.ShowDialog()

                '04/12/2010
                pInvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
                ' The invalid area is tied to the editor's display so the regions marked during
                ' conversion can be redrawn together at the end.
                pInvalidArea.Display = pEditor.Display
                pCursor = New ESRI.ArcGIS.Framework.MouseCursor
                pCursor.SetCursor(2)
                '04/12/2010

                ' Convert closes the dialog with OK and Close with Cancel. The conversion is one
                ' edit operation.
                If result = DialogResult.OK Then
                    ' One operation wraps all three groups, so a single undo removes every feature
                    ' added; the operation's name is the command caption passed to StopOperation.
                    pEditor.StartOperation()
                    ' The flag tells the Catch whether an operation is open; it is cleared right
                    ' after StopOperation so a later failure does not try to abort a finished
                    ' operation.
                    bOperationOpen = True
                    ' Groups run in the order polygons, polylines, points; each one returns at
                    ' once if its group is disabled or set to none.
                    ConvertGroup(pFrmSelect, pFrmSelect.PolygonsGroup, pFrmSelect.Pg1Option, pFrmSelect.PgOption, pFrmSelect.PgAllLabel, pFrmSelect.PgSelLabel, StringTable.GetString(1992), pFeatureLayer, pInvalidArea, pMxApp)
                    ConvertGroup(pFrmSelect, pFrmSelect.PolylinesGroup, pFrmSelect.Pl1Option, pFrmSelect.Pl2Option, pFrmSelect.PlAllLabel, pFrmSelect.PlSelLabel, StringTable.GetString(3024), pFeatureLayer, pInvalidArea, pMxApp)
                    ConvertGroup(pFrmSelect, pFrmSelect.PointsGroup, pFrmSelect.Pnt1Option, pFrmSelect.Pnt2Option, pFrmSelect.PntAllLabel, pFrmSelect.PntSelLabel, StringTable.GetString(1085), pFeatureLayer, pInvalidArea, pMxApp)
                    ' Redraws every screen cache once for the area collected across all three
                    ' groups.
                    pInvalidArea.Invalidate(CShort(ESRI.ArcGIS.Display.esriScreenCache.esriAllScreenCaches))
                    pEditor.StopOperation(MyBase.m_caption)
                    bOperationOpen = False
                End If

            Catch ex As Exception
                ' Rolls back partial work only when StartOperation ran, so errors raised before or
                ' during the dialog do not call AbortOperation with no operation open.
                If bOperationOpen Then pEditor.AbortOperation()
                MsgBox("Error Number: " & Err.Number & vbCrLf & _
                       "Error Description: " & Err.Description & vbCrLf & _
                       "Error Source: " & Err.Source & vbCrLf & _
                       "Sub: OnClick")
            Finally
                ' Finally also runs after the early exit taken when ckOutLayer fails, so the
                ' document is released and the form disposed on every path.
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                pMap = Nothing
                pEditLayers = Nothing
                pFeatureLayer = Nothing
                pInvalidArea = Nothing '04/12/2010
                pCursor = Nothing
                pFeatureClass = Nothing
                pGeoDataset = Nothing
                pSpatialReference = Nothing
                pEnv = Nothing
                ' A new form is created on each click, so disposing it here also discards the
                ' combo items ckOutLayer added; the next click starts from empty lists.
                pFrmSelect.Dispose()
            End Try
        End Sub


        ''' <summary>
        ''' Stores the map's graphics of one kind (sIn1: polygon, polyline or point) as features of
        ''' the layer through ET_Gr2ShapeDo, with the options of the dialog: all or only the selected
        ''' graphics, or none when the group is set to none or disabled for this layer. The layer's
        ''' type gives the output kind; the priority list holds the modes -2 to 2 in order.
        ''' </summary>
        Private Sub ConvertGroup(ByVal pFrm As PolygonOptionsForm, ByVal pGroup As GroupBox, ByVal pSelOption As RadioButton, ByVal pNoneOption As RadioButton, _
                                 ByVal pAllLabel As Label, ByVal pSelLabel As Label, ByVal sIn1 As String, _
                                 ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, ByVal pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                                 ByVal pApp As ESRI.ArcGIS.Framework.IApplication)
            ' Or evaluates both sides, and a disabled group is skipped even when its none option
            ' is unchecked; for example, on a polygon layer ckOutLayer disables the points group,
            ' so points convert nothing.
            If Not pGroup.Enabled Or pNoneOption.Checked Then Exit Sub
            ' The output kind follows the layer's type label set by ckOutLayer: POLYGON and POINT
            ' pick the same entries passed as those groups' input kinds, and any other text,
            ' POLYLINE included, keeps the polylines entry.
            Dim sOut As String = StringTable.GetString(3024)
            Select Case pFrm.TypeLabel.Text
                Case "POLYGON"
                    sOut = StringTable.GetString(1992)
                Case "POINT"
                    sOut = StringTable.GetString(1085)
            End Select
            ' The count is the label text the dialog showed, selected or all; with 3 of 10
            ' polygons selected and the selected option checked, 3 is passed. CInt fails on
            ' non-numeric text, which lands in OnClick's Catch and aborts the open operation.
            Dim lCount As Integer = CInt(If(pSelOption.Checked, pSelLabel.Text, pAllLabel.Text))
            ' AddPriorityCombo's SelectedIndex 0 to 4 becomes -2 to 2; the fourth item, index 3,
            ' gives 1. Val reads the leading number of the buffer text, so an empty box gives 0
            ' and "2.5m" gives 2.5.
            GraphicsGenerators.ET_Gr2ShapeDo(pFLayer, pInvalidArea, sIn1, sOut, pFrm.AddPriorityCombo.SelectedIndex - 2, _
                                             pFrm.PolylineActionCombo.Text, pFrm.PolygonActionCombo.Text, pFrm.Pl2PgActionCombo.Text, _
                                             pSelOption.Checked, lCount, Val(pFrm.BufferTextBox.Text), pFrm.DeleteCheckBox.Checked, _
                                             SettingsAccess.Settings.AddressOver, pApp)
        End Sub

        ''' <summary>
        ''' Sub to Check if Output ShapeFile Exist and Check if Output Parameters are OK.
        ''' For example, you can not create Arc and Polyline Shapefile with no WorkSpace.
        ''' </summary>
        ''' <param name="pFeatureClass">ESRI.ArcGIS.Geodatabase.IFeatureClass</param>
        ''' <param name="pFrm">PolygonOptionsForm</param>
        Private Function ckOutLayer(ByVal pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
                                    ByVal pFrm As PolygonOptionsForm) As Boolean
            Dim lPg As Long
            Dim lPl As Long
            Dim lPnt As Long
            ' Any error jumps to ErrorHandler, which shows the message and returns False, so
            ' OnClick stops before the dialog opens.
            On Error GoTo ErrorHandler

            Dim bCheck As Boolean

            Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            pGeoDataset = pFeatureClass
            Dim pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
            pSpatialReference = pGeoDataset.SpatialReference

            ' The shape type string decides below which option groups are enabled and is shown in
            ' TypeLabel, which ConvertGroup reads later to choose the output kind.
            Dim strType As String = ArcObjectHelpers.ET_GetShapeTypeFromFC(pFeatureClass)

            pFrm.OutSrefLabel.Text = pSpatialReference.Name
            pFrm.TypeLabel.Text = strType
            bCheck = ET_CountGraphicsByType(lPg, lPl, lPnt, False)
            ' The Long counts are converted to text for the labels; ConvertGroup converts them
            ' back with CInt.
            pFrm.PgAllLabel.Text = lPg
            pFrm.PlAllLabel.Text = lPl
            pFrm.PntAllLabel.Text = lPnt
            ' The same three variables are reused: the first call filled the all-graphics labels,
            ' and this call overwrites them with the selected counts, resetting them to zero
            ' first.
            bCheck = ET_CountGraphicsByType(lPg, lPl, lPnt, True)
            pFrm.PgSelLabel.Text = lPg
            pFrm.PlSelLabel.Text = lPl
            pFrm.PntSelLabel.Text = lPnt

            ' These lists start empty because each click builds a new form; the Text line after
            ' each list sets its default entry.
            pFrm.PolygonActionCombo.Items.Add("polygon & polyline")
            pFrm.PolygonActionCombo.Items.Add("polygon & point")
            pFrm.PolygonActionCombo.Items.Add("polyline & polygon")
            pFrm.PolygonActionCombo.Items.Add("polyline & point")
            pFrm.PolygonActionCombo.Items.Add("point & polygon")
            pFrm.PolygonActionCombo.Text = "polygon & polyline"

            pFrm.PolylineActionCombo.Items.Add("polygon & polyline")
            pFrm.PolylineActionCombo.Items.Add("polygon & point")
            pFrm.PolylineActionCombo.Items.Add("polyline & polygon")
            pFrm.PolylineActionCombo.Text = "polyline & polygon"

            ' The order of these five items matters, because ConvertGroup turns their index 0 to 4
            ' into the priority values -2 to 2.
            pFrm.AddPriorityCombo.Items.Add("graphic color & graphic polygon to polyline")
            pFrm.AddPriorityCombo.Items.Add("polyline & point")
            pFrm.AddPriorityCombo.Items.Add("polyline & graphic polyline ")
            pFrm.AddPriorityCombo.Items.Add("polyline & graphic polygon")
            pFrm.AddPriorityCombo.Items.Add("polyline & graphic point")
            pFrm.AddPriorityCombo.Text = "graphic color & graphic polygon to polyline"

            pFrm.Pl2PgActionCombo.Items.Add("polyline & polygon")
            pFrm.Pl2PgActionCombo.Items.Add("polyline & point")
            pFrm.Pl2PgActionCombo.Text = "polyline & point"


            ' Type strings other than these three leave the groups and lists in the state the form
            ' defines.
            Select Case strType

                ' A polygon layer keeps the polygon and polyline graphics groups on and, of the
                ' lists, enables only the priority list and the polyline-to-polygon action list.
                Case "POLYGON"
                    pFrm.PolygonsGroup.Enabled = True
                    pFrm.PolylinesGroup.Enabled = True
                    pFrm.PointsGroup.Enabled = False
                    pFrm.PolygonActionCombo.Enabled = False
                    pFrm.AddPriorityCombo.Enabled = True
                    pFrm.PolylineActionCombo.Enabled = False
                    pFrm.Pl2PgActionCombo.Enabled = True
                ' A polyline layer enables the opposite set of lists: both action lists, and
                ' neither the priority list nor the polyline-to-polygon list.
                Case "POLYLINE"
                    pFrm.PolygonsGroup.Enabled = True
                    pFrm.PolylinesGroup.Enabled = True
                    pFrm.PointsGroup.Enabled = False
                    pFrm.PolygonActionCombo.Enabled = True
                    pFrm.AddPriorityCombo.Enabled = False
                    pFrm.PolylineActionCombo.Enabled = True
                    pFrm.Pl2PgActionCombo.Enabled = False
                ' A point layer accepts only point graphics; the action lists are left in the
                ' form's own state.
                Case "POINT"
                    pFrm.PointsGroup.Enabled = True
                    pFrm.PolygonsGroup.Enabled = False
                    pFrm.PolylinesGroup.Enabled = False
            End Select

            ckOutLayer = True
            Exit Function
ErrorHandler:
            MsgBox(Err.Description)
            ckOutLayer = False
        End Function

        ''' <summary>
        ''' Function to return the numbers of all graphics.
        ''' </summary>
        ''' <param name="lPg">Long</param>
        ''' <param name="lPl">Long</param>
        ''' <param name="lPnt">Long</param>
        ''' <param name="bSel">Boolean</param>
        ''' <returns>Boolean</returns>
        Public Function ET_CountGraphicsByType(ByRef lPg As Long, ByRef lPl As Long, ByRef lPnt As Long, ByVal bSel As Boolean) As Boolean
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pappDisplay As ESRI.ArcGIS.Framework.IApplication
            Dim pMap As ESRI.ArcGIS.Carto.IMap
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
            Dim pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
            Dim pGraphicsContainer As ESRI.ArcGIS.Carto.IGraphicsContainer
            Dim i As Integer
            Dim lSelCnt As Integer

            Try

                pappDisplay = AppContext.MxApplication
                pMxDoc = pappDisplay.Document
                pMap = pMxDoc.FocusMap
                pActiveView = pMap
                pScreenDisplay = pActiveView.ScreenDisplay

                ' The ByRef counters are reset before either branch, so callers see zeros when
                ' nothing matches or nothing is selected.
                lPg = 0
                lPl = 0
                lPnt = 0
                Dim pElement As ESRI.ArcGIS.Carto.IElement
                If bSel = True Then
                    Dim pGraphicsSel As ESRI.ArcGIS.Carto.IGraphicsContainerSelect = pMap
                    lSelCnt = pGraphicsSel.ElementSelectionCount

                    ' With nothing selected the function leaves here without setting a result, so
                    ' it returns False with all counts zero; Finally still releases the document.
                    If lSelCnt = 0 Then Exit Function

                    For i = 0 To lSelCnt - 1
                        pElement = pGraphicsSel.SelectedElement(i)
                        ' The first matching test wins, so an element counted as a polygon is
                        ' never also counted as a line or marker; text elements and other kinds
                        ' match none of the tests and are not counted.
                        If TypeOf pElement Is ESRI.ArcGIS.Carto.IEllipseElement Or _
                           TypeOf pElement Is ESRI.ArcGIS.Carto.ICircleElement Or _
                           TypeOf pElement Is ESRI.ArcGIS.Carto.IPolygonElement Or _
                           TypeOf pElement Is ESRI.ArcGIS.Carto.IRectangleElement Or _
                           TypeOf pElement Is ESRI.ArcGIS.Carto.IFillShapeElement Then

                            lPg = lPg + 1

                        ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.ILineElement Then

                            lPl = lPl + 1

                        ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.IMarkerElement Then

                            lPnt = lPnt + 1

                        End If
                    Next
                Else
                    ' The map is walked as a graphics container; Reset makes Next start from the
                    ' first element, and the loop ends when Next returns Nothing.
                    pGraphicsContainer = pMap

                    pGraphicsContainer.Reset()
                    pElement = pGraphicsContainer.Next
                    Do Until pElement Is Nothing
                        If TypeOf pElement Is ESRI.ArcGIS.Carto.IEllipseElement Or _
                           TypeOf pElement Is ESRI.ArcGIS.Carto.ICircleElement Or _
                           TypeOf pElement Is ESRI.ArcGIS.Carto.IPolygonElement Or _
                           TypeOf pElement Is ESRI.ArcGIS.Carto.IRectangleElement Or _
                           TypeOf pElement Is ESRI.ArcGIS.Carto.IFillShapeElement Then

                            ' The selected and all-graphics branches use the same type tests, so
                            ' the two sets of counts in the dialog are comparable.
                            lPg = lPg + 1
                        ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.ILineElement Then
                            lPl = lPl + 1
                        ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.IMarkerElement Then
                            lPnt = lPnt + 1
                        End If
                        pElement = pGraphicsContainer.Next
                    Loop
                End If
                ' Reached only after a full count, so True means the walk finished; an exception
                ' instead shows a message and returns False.
                Return True

            Catch ex As Exception
                MsgBox(Err.Description & " in function: ET_CountGraphicsByType")
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                pMap = Nothing
                pActiveView = Nothing
                pScreenDisplay = Nothing
            End Try


        End Function

#End Region
    End Class
End Namespace
