' Provides an ArcMap editing tool that picks the feature nearest a map click in the editor's
' current layer and loads it into the extension host's form. OnCreate must run first: it stores
' the application in AppContext, keeps the editor and subscribes to its start/stop events, whose
' handlers keep m_enableEvents in step with the edit layer. A mouse down turns the pixel into a
' search envelope, projects it into the layer, counts and then fetches the features there, and
' passes a copy of the first shape to CogoFunctions.GetTraverseFromFeature with Z and M values
' read from two combo boxes. After a traverse is read, the checked attribute fields are copied
' into the configuration grid and the feature's OID goes into the search box.
Option Strict Off
Option Explicit On
Imports System.Math
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports CogoTools

Namespace CytaRen
<ComClass(ETCogoSelectGetTraverse.ClassId, ETCogoSelectGetTraverse.InterfaceId, ETCogoSelectGetTraverse.EventsId), _
System.Runtime.InteropServices.ProgId("CytaRen.ETCogoSelectGetTraverse")> Public NotInheritable Class ETCogoSelectGetTraverse
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "Class ETCogoSelectGetTraverse  Constant GUIDs"
''' <summary>
''' These three GUIDs are the COM identity named in the ComClass attribute; changing any of them
''' makes ArcMap see a different, unregistered command.
''' </summary>
Public Const ClassId As String = "642400fb-df40-40b0-92c5-d5f7744d3da2"
Public Const InterfaceId As String = "fda98543-4d95-4365-b94d-524a26594027"
Public Const EventsId As String = "fed392ef-3794-4b5d-86e0-2306a2f9d8e9"
#End Region
    ''' <summary>
    ''' Set once in OnCreate; OnMouseDown reads the current edit layer through this editor, not
    ''' through the one it fetches itself.
    ''' </summary>
    Dim m_pEditor As IEditor
    ''' <summary>
    ''' Assigning the editor to this WithEvents field is what connects InitializeEvents and
    ''' UninitializeEvents to its start and stop events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' OnClick assigns the focus map here, which attaches the AfterDraw handler to that map and
    ''' detaches it from any map assigned earlier.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Dim m_enableEvents As Boolean
    ''' <summary>
    ''' Compared in the AfterDraw handler; set to "Finished" there once the matching refresh has
    ''' been requested.
    ''' </summary>
    Dim movetype As String
    Dim m_movePoly As IActiveView
    Dim m_transform As IDisplayTransformation
    Dim m_screenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer position seen by OnMouseMove, in screen pixels.
    ''' </summary>
    Dim x_off As Integer
    Dim y_off As Integer
    ''' <summary>
    ''' Set to True at the start of every mouse down.
    ''' </summary>
    Dim BTraverse As Boolean

    ''' <summary>
    ''' Runs when the assembly is registered for COM, so ArcMap can list the tool among its
    ''' commands.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction(), System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction(), System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are escapes, so the key comes out as, for example,
        ' HKEY_CLASSES_ROOT\CLSID\{642400fb-df40-40b0-92c5-d5f7744d3da2}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub

    ''' <summary>
    ''' Fills the BaseTool fields that ArcMap reads for the caption, tooltip, help and bitmap; the
    ''' category text comes from the string table.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = "select inverse"
        m_message = "Select feature at locator position"
        m_toolTip = "Select feature at locator position"
        m_name = "select inverse"
        m_helpID = 1009
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.select_inverse

        ' The custom cursor is built from an embedded resource; if that fails the tool keeps the
        ' default cursor, and since this is the last step nothing else is skipped.
        Try
            Dim Str As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(Str)


        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            'validation check
            StringTables.Initialize()
            ' The tool stays disabled unless this weighted sum of four integer-table entries
            ' equals 28; on failure the editor is never hooked, so m_pEditor stays Nothing.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then

                m_enabled = False
                Return
            End If
            If Not hook Is Nothing Then

                If TypeOf hook Is IMxApplication Then

                    AppContext.MxApplication = CType(hook, IMxApplication)


                    m_pEditor = EditorAccess.GetEditor()

                    '  The Editor's OnStartEditing and OnStopEditing events are wired into via a 
                    '  COM connection point this is achieved by firing an Editor event. 
                    '  OnStartEditing and OnStopEditing events and fire an editor event.
                    m_pEditorEvents = m_pEditor

                    ' check if the edit state from the global function
                    If m_pEditor.EditState = esriEditState.esriStateEditing Then
                        ' If editing was already under way when the tool was created,
                        ' OnStartEditing will not fire again, so the edit layer is checked here
                        ' instead.
                        m_enableEvents = LayerUtilities.IsValidEditLayer("ESRIObjectEditor.Editor")
                    End If

                    m_enabled = m_enableEvents

                Else
                    m_enabled = False
                End If

            End If

        Catch e As Exception

            ' Err is filled from the caught exception, so its description is the exception's
            ' message.
            MsgBox(Err.Description, vbOKOnly + vbCritical, m_category)

        End Try
    End Sub

    ''' <summary>
    ''' ArcMap asks this property for the tool's state, and it returns m_enableEvents, the flag the
    ''' editor start/stop handlers refresh, not m_enabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enableEvents
        End Get
    End Property

    ' Sub to initialize my events.
    Private Sub InitializeEvents() Handles m_pEditorEvents.OnStartEditing


        Try
            ' Get the editor events

            m_enableEvents = LayerUtilities.IsValidEditLayer("ESRIObjectEditor.Editor")

        Catch ex As Exception

            ' The Editor's OnStartEditing and OnStopEditing events are wired into via a 
            ' COM connection point this is achieved by firing an Editor event. If your edit tool or new toool
            ' is long-lived then you will need to monitor the OnStartEditing and OnStopEditing events and
            ' enable / disable your tool accordingly. 

            m_enableEvents = False

            ' Error number, description, source and a string-table message are joined into one
            ' text for a single message box.
            Dim strErr(6) As String
            strErr(0) = "Error Number: "
            strErr(1) = Err.Number
            strErr(2) = vbCrLf & "Error Description: "
            strErr(3) = Err.Description
            strErr(4) = vbCrLf & "Error in: "
            strErr(5) = Err.Source
            strErr(6) = StringTable.GetString(4492)

            Dim Msg As MsgBoxResult = MsgBox(String.Concat(strErr), vbOKOnly, Nothing)

        End Try

    End Sub

    Private Sub UninitializeEvents() Handles m_pEditorEvents.OnStopEditing


        Try

            ' Both start and stop editing recompute the flag from the edit layer, rather than
            ' simply turning it on or off.
            m_enableEvents = LayerUtilities.IsValidEditLayer("ESRIObjectEditor.Editor")

        Catch ex As Exception
            Dim strErr(6) As String
            strErr(0) = "Error Number: "
            strErr(1) = Err.Number
            strErr(2) = vbCrLf & "Error Description: "
            strErr(3) = Err.Description
            strErr(4) = vbCrLf & "Error in: "
            strErr(5) = Err.Source
            strErr(6) = StringTable.GetString(4575)

            Dim Msg As MsgBoxResult = MsgBox(String.Concat(strErr), vbOKOnly, Nothing)

        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw


        Try

            ' Refresh causes another draw and so another AfterDraw; setting movetype to "Finished"
            ' stops that from looping, so the refresh runs once per setting of movetype.
            If movetype = StringTable.GetString(94) Then
                m_movePoly.Refresh()
                movetype = "Finished"
            End If

        Catch ex As Exception
            Dim strErr(6) As String
            strErr(0) = "Error Number: "
            strErr(1) = Err.Number
            strErr(2) = vbCrLf & "Error Description: "
            strErr(3) = Err.Description
            strErr(4) = vbCrLf & "Error in: "
            strErr(5) = Err.Source
            strErr(6) = StringTable.GetString(4644)

            MsgBox(String.Concat(strErr))
        End Try
    End Sub

    ''' <summary>
    ''' Selecting the tool caches the focus map, its display and its transformation, and starts
    ''' listening to that map's draw events.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pDoc As IMxDocument
        Dim pMxApp As IApplication

        pMxApp = CType(AppContext.MxApplication, IApplication)
        pDoc = CType(pMxApp.Document, IMxDocument)
        m_movePoly = pDoc.FocusMap
        m_transform = m_movePoly.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pDoc.FocusMap
        m_screenDisplay = m_movePoly.ScreenDisplay

    End Sub

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean


        'Return True means ArcMap should not display the default context menu.
        Return True


    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pmap As IMap = Nothing

        ' Make sure some feature was hit, else exit

        Dim pPoint As IPoint
        Dim pEnv As IEnvelope
        Dim pEditor As IEditor
        Dim pFClass As IFeatureClass = Nothing
        Dim pLayer As IFeatureLayer
        Dim pCursor As IFeatureCursor = Nothing
        Dim pFeature As IFeature
        Dim pActiveView As IActiveView
        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pRubberBand As IRubberBand
        Dim nRet As Integer
        Dim pMxApp As IApplication
        Dim pCursor2 As IMouseCursor
        Try
            pEditor = EditorAccess.GetEditor()
            ' The active view and document come from AppContext, which OnCreate filled, so a mouse
            ' down before OnCreate has hooked the application fails into the Catch.
            BTraverse = True


            pMxApp = CType(AppContext.MxApplication, IApplication)
            pDoc = CType(pMxApp.Document, IMxDocument)
            pmap = pDoc.FocusMap

            ' Get Active View and Current layer where edits can occur
            Dim pSpatialReference As ISpatialReference = pmap.SpatialReference
            pActiveView = CType(pmap, IActiveView)
            pEditLayers = CType(m_pEditor, ESRI.ArcGIS.Editor.IEditLayers)
            ' Turns the click's pixel position into a map point; its envelope has no area until it
            ' is expanded below.
            pPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnv = pPoint.Envelope
            ' Widening the point by the document's search tolerance lets a click that lands near a
            ' thin line or point still find it.
            pEnv.Expand(pDoc.SearchTolerance, pDoc.SearchTolerance, False)

            ' Get the selected layer which in this case is the VCP feature class from COGO
            pEditLayers = CType(m_pEditor, ESRI.ArcGIS.Editor.IEditLayers)
            pLayer = pEditLayers.CurrentLayer
            pFClass = pLayer.FeatureClass
            pGeoDataset = CType(pFClass, IGeoDataset)
            pSpatialRef = pGeoDataset.SpatialReference

            'Project the point into the current layer and make a search.

            pEnv.SpatialReference = pSpatialReference
            ' The envelope must carry the map's spatial reference before Project, or the
            ' projection has no source system to convert from.
            pEnv.Project(pSpatialRef)


            'check spatial reference is not nothing

            nRet = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFClass, pSpatialRef, StringTable.GetString(266))
            ' A click that hits nothing ends with a beep before any search is made.
            If nRet < 1 Then
                Beep()
                Exit Sub
            End If

            ' Without the extension form there is nowhere to read Z/M values or show results, so
            ' the pick stops here.
            If AppContext.ExtensionHost Is Nothing Then Exit Sub

            Dim nZ As Integer
            Dim nM As Integer
            ' A numeric entry is rounded by CInt with banker's rounding, so "3.6" gives 4 and
            ' "2.5" gives 2; any non-numeric text falls back to 2.
            If IsNumeric(AppContext.ExtensionHost.comboboxZ.Text) Then
                nZ = CInt(AppContext.ExtensionHost.comboboxZ.Text)
            Else
                nZ = 2

            End If

            If IsNumeric(AppContext.ExtensionHost.comboboxM.Text) Then
                nM = CInt(AppContext.ExtensionHost.comboboxM.Text)
            Else
                nM = 2
            End If

            ' It uses the same envelope and where clause as the count above, so a nonzero count
            ' should yield a feature, and only the first one returned is used.
            pCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFClass, pSpatialRef, StringTable.GetString(266), StringTable.GetString(474))
            pFeature = pCursor.NextFeature
            If Not pFeature Is Nothing Then

                ' ShapeCopy hands the traverse routine its own geometry, so the stored shape of
                ' the feature is not changed.
                Dim pGeo As IGeometry = pFeature.ShapeCopy
                ' The vertex grid is cleared before the traverse is read, even if reading it then
                ' fails.
                AppContext.ExtensionHost.gridvertices.Rows.Clear()

                'get the traverse
                Dim bol As Boolean
                bol = CogoFunctions.GetTraverseFromFeature(pGeo, nZ, nM)
                ' If no traverse can be read, the user hears a beep and the attribute grid and
                ' search fields are left as they were.
                If Not bol Then
                    Beep()
                    Exit Sub
                End If

                'populate the form with the feture attributes
                GetFeatureAttributes(pFeature)
                AppContext.ExtensionHost.comboconfig.Text = "Select all the Fields you want to change"
                AppContext.ExtensionHost.fieldupdate.Enabled = True
                AppContext.ExtensionHost.btnSearch.Enabled = True

                AppContext.ExtensionHost.txtSearch.Text = pFeature.OID.ToString

                ' Or evaluates both sides; if either the modify box or the search button text is
                ' empty, the label is shown and the button text becomes a prompt.
                If AppContext.ExtensionHost.textboxModify.Text = "" Or AppContext.ExtensionHost.btnSearch.Text = "" Then
                    AppContext.ExtensionHost.tolbl.Visible = True
                    AppContext.ExtensionHost.btnSearch.Text = "Please enter the Feature ID number"
                End If
            End If


        Catch ex As Exception

            Dim strErr(6) As String
            strErr(0) = "Error Number: "
            strErr(1) = Err.Number
            strErr(2) = vbCrLf & "Error Description: "
            strErr(3) = Err.Description
            strErr(4) = vbCrLf & "Error in: "
            strErr(5) = Err.Source
            strErr(6) = StringTable.GetString(4711)

            Dim Msg As MsgBoxResult = MsgBox(String.Concat(strErr), vbOKOnly, Nothing)


        Finally

            ' Finally also runs on the early Exit Sub paths, so the document, map and feature
            ' cursor COM references are handed to the release helper on every exit.
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
            ArcObjectHelpers.ET_ReleaseObject(pmap)
            ArcObjectHelpers.ET_ReleaseObject(pCursor)

            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubberBand = Nothing
            pEditLayers = Nothing
            pLayer = Nothing
            pFClass = Nothing
            pSpatialRef = Nothing
            pInvalidArea = Nothing
            pCursor2 = Nothing
            pGeoDataset = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Only records the pointer position; nothing is drawn while the mouse moves.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            x_off = X
            y_off = Y


        Catch eX As Exception
            Dim strErr(6) As String
            strErr(0) = "Error Number: "
            strErr(1) = Err.Number
            strErr(2) = vbCrLf & "Error Description: "
            strErr(3) = Err.Description
            strErr(4) = vbCrLf & "Error in: "
            strErr(5) = Err.Source
            strErr(6) = StringTable.GetString(4754)

            Dim Msg As MsgBoxResult = MsgBox(String.Concat(strErr), vbOKOnly, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Each mouse release looks for a fixed command item on the "Under_Construction" toolbar and
    ''' deletes it if found, so after the first removal later releases do nothing.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        'check if toolbar exists and if add button exists, if so delete
        Dim commandBar As ESRI.ArcGIS.Framework.ICommandBar
        Dim pDoc As ESRI.ArcGIS.Framework.IDocument
        Dim categoryID As UID = New UIDClass

        Try
            'Cast the ArcMap application to IApplication
            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pDoc = pApp.Document
            ' Find the "Name" toolbar.
            commandBar = CType(pDoc.CommandBars.Find("Under_Construction"), ESRI.ArcGIS.Framework.ICommandBar)

            ' A missing toolbar is not an error; the method just returns.
            If commandBar Is Nothing Then
                ' Bail if we can't find the toolbar.
                Exit Sub
            End If
            ' Look for and" button.
            Dim addUID As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
            addUID.Value = "CytaRen_09_ETCogoAngles"

            Dim commandItem As ESRI.ArcGIS.Framework.ICommandItem
            commandItem = commandBar.Find(addUID)


            If Not commandItem Is Nothing Then
                ' Deleting the item does not redraw the bar, so the bar is cast to ICommandItem
                ' and refreshed.
                commandItem.Delete()
                CType(commandBar, ESRI.ArcGIS.Framework.ICommandItem).Refresh()
            End If

            Exit Sub

        Catch ex As Exception


            Dim Msg As MsgBoxResult = MsgBox(Err.Description & " Not able to delete PopupMenu. Please delete it manually", vbOKOnly, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Each grid row holds a field name in column 0, a check box in column 1 and the value to show
    ''' in column 2; only column 2 is written.
    ''' </summary>
    Private Sub GetFeatureAttributes(ByVal pFeature As IFeature)


        Dim pgridcheckbox As DataGridViewCheckBoxCell
        Dim indx As Integer
        Dim fieldname As String
        Dim stemp As String

        ' Query VCP feature class and get field names. 
        ' Provide an option on the form to select fields to change
        Try

            ' The loop starts at row 0, so every row of the grid is read.
            For inx = 0 To AppContext.ExtensionHost.gridcodeconfig.RowCount - 1

                ' A row whose name cell is empty throws here; the empty Catch then ends the loop
                ' quietly, leaving the rest of the rows as they were.
                fieldname = AppContext.ExtensionHost.gridcodeconfig.Rows(inx).Cells(0).Value.ToString()

                indx = pFeature.Fields.FindField(fieldname)

                ' FindField gives -1 for a name the feature class lacks, and such rows are left
                ' unchanged.
                Select Case indx

                    Case -1


                    Case Else

                        pgridcheckbox = CType(AppContext.ExtensionHost.gridcodeconfig.Rows(inx).Cells(1), DataGridViewCheckBoxCell)


                        ' CBool of an unset check box value gives False, so unchecked and
                        ' never-touched rows both get an empty value.
                        If CBool(pgridcheckbox.Value) = True Then

                            stemp = pFeature.Value(indx).ToString

                            Select Case stemp

                                ' DBNull converts to an empty string, so a null value, an empty
                                ' text and a value of only spaces all end up as "" in the grid.
                                Case System.DBNull.Value.ToString

                                    AppContext.ExtensionHost.gridcodeconfig.Rows(inx).Cells(2).Value = ""

                                Case Else

                                    AppContext.ExtensionHost.gridcodeconfig.Rows(inx).Cells(2).Value = Trim(stemp)

                            End Select

                        Else

                            AppContext.ExtensionHost.gridcodeconfig.Rows(inx).Cells(2).Value = ""

                        End If

                End Select



            Next

        Catch ex As Exception


        End Try


    End Sub

End Class
End Namespace
