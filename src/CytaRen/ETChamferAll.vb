' Provides an ArcMap editing tool that, when the user clicks a single feature in the current edit
' layer, runs the chamfer-all routine on it with the saved chamfer size, inside one undoable edit
' operation. OnCreate and the editor's start and stop events set the enabled state that Enabled
' reports. OnClick caches the focus map's view, display transformation and screen display, so it
' must run before OnKeyUp can convert the mouse position. OnMouseMove records the pointer
' position, and pressing S opens a prompt that replaces the stored chamfer size. OnMouseDown does
' the actual chamfer work.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Display
Imports CogoTools

Namespace CytaRen
<ComClass(ETChamferAll.ClassId, ETChamferAll.InterfaceId, ETChamferAll.EventsId), _
 ProgId("CytaRen.ETChamferAll")> _
Public NotInheritable Class ETChamferAll
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "28e2d34a-7ba2-411b-9f9a-4b9258468dad"
    Public Const InterfaceId As String = "985c3926-30d6-4844-8e94-18cb2415af76"
    Public Const EventsId As String = "a1fbc7cc-5ef4-4d41-b19b-7bf505152589"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()

        ' Caption, category, message, tooltip and name all come from the localized message table
        ' indexed by the current language.
        MyBase.m_category = gERRMSGS(Lang, 71)
        MyBase.m_caption = gERRMSGS(Lang, 102081)
        MyBase.m_message = gERRMSGS(Lang, 102126)
        MyBase.m_toolTip = gERRMSGS(Lang, 102173)
        MyBase.m_name = gERRMSGS(Lang, 102339)
        MyBase.m_helpID = 1070
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.chamfer_all

        ' The cursor is loaded from an embedded resource, and a failure is ignored so that
        ' construction still succeeds with the default cursor.
        Try
            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream(ToolImageResources.sel_new1)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As System.Exception
        End Try

    End Sub

#Region "Component Category Registration"
    <ComRegisterFunction(), ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces in the format string produce literal braces, so a type GUID of
        ' 28e2... yields the key HKEY_CLASSES_ROOT\CLSID\{28e2...}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registering under the MxCommands category is what makes ArcMap list this tool among its
        ' commands.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region

#Region "members"
    Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    ''' <summary>
    ''' Enable state returned by the Enabled property and updated by the editor start and stop
    ''' handlers; it stays False until editing is found active.
    ''' </summary>
    Private m_enabled2 As Boolean
    ''' <summary>
    ''' Compared against a message-table entry in the AfterDraw handler to decide whether one extra
    ''' refresh is needed.
    ''' </summary>
    Private m_optLyrName As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer position in screen pixels, written by OnMouseMove and used by OnKeyUp to place
    ''' the size prompt near the cursor.
    ''' </summary>
    Private m_MouseX As Integer
    Private m_MouseY As Integer
    Private m_newTemp As Boolean

#End Region

#Region "Overriden Class Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The OnCreate method is called by the host (MMXApplication) 
    ''' to allow a command to perform any initialization.  For instance, 
    ''' querying the HTVHook to disable the command if a certain extension 
    ''' that it relies on is not loaded.
    ''' If OnCreate() is called then the command is assumed to be enabled.  
    ''' Therefore, initialize the Enabled property to true.  If there is 
    ''' a condition for initially disabling the command, be sure to set 
    ''' m_enabled2 to false inside the If statement.
    ''' </summary>
    ''' <param name="hook">Variant containing the host COM object.  
    ''' Typically an IApplication for ArcMap, ArcCatalog, ArcGlobe, or 
    ''' ArcScene.  This can be used to query ESRI interfaces for other 
    ''' objects.
    ''' </param>
    ''' <remarks>You can disable your command programmatically by setting 
    ''' m_enabled2 = False </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try

            StringTables.Initialize()

            ' If a weighted sum of entries from the integer table is not 28, the tool is disabled
            ' and none of the hook setup below runs.
            If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then
                MyBase.m_enabled = False
                Return
            End If

            If Not hook Is Nothing Then

                ' TryCast returns Nothing for hosts other than ArcMap, which sends control to the
                ' branch that disables the tool.
                Dim pMxApp As IMxApplication = TryCast(hook, IMxApplication)

                If Not pMxApp Is Nothing Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_pEditor = EditorAccess.GetEditor()
                    ' Assigning to the WithEvents field wires up the OnStartEditing and
                    ' OnStopEditing handlers below.
                    m_pEditorEvents = CType(m_pEditor, Editor)
                    ' Only an active edit session checks the edit layer; in any other state
                    ' m_enabled2 keeps its current value, which is False on first creation.
                    Select Case m_pEditor.EditState
                        Case esriEditState.esriStateEditing
                            m_enabled2 = LayerUtilities.IsValidEditLayer(ETExtName)
                    End Select
                    MyBase.m_enabled = m_enabled2
                Else
                    MyBase.m_enabled = False
                End If
            End If

        Catch ex As System.Exception
            MsgBox(Err.Description, , gERRMSGS(Lang, 71))
        End Try

    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled2
        End Get
    End Property

    ''' <summary>
    ''' Rechecks the edit layer each time editing starts, and disables the tool if the check throws.
    ''' </summary>
    Private Sub setEnableState() Handles m_pEditorEvents.OnStartEditing
        Try
            m_enabled2 = LayerUtilities.IsValidEditLayer(ETExtNameEdit)

        Catch ex As Exception
            m_enabled2 = False
            Dim Msg As String = C.cERR & CStr(Err.Number) _
                & C.cDes & CStr(Err.Description) _
                & C.cSrc & CStr(Err.Source) _
                & C.cFld & CStr(102288)
            Dim answer As Integer = MsgBox(Msg)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the start handler, a failure here leaves m_enabled2 unchanged and only shows the
    ''' error.
    ''' </summary>
    Private Sub setEnableStateAtEditStopping() Handles m_pEditorEvents.OnStopEditing
        Try
            'get the update state
            m_enabled2 = LayerUtilities.IsValidEditLayer(ETExtNameEdit)

        Catch ex As Exception
            Dim Msg As String = C.cERR & CStr(Err.Number) _
                & C.cDes & CStr(Err.Description) _
                & C.cSrc & CStr(Err.Source) _
                & C.cFld & CStr(102365)
            Dim answer As Integer = MsgBox(Msg)
        End Try

    End Sub

    Private Sub refreshOnAfterDraw(ByVal Display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Setting the flag back after the refresh matters because Refresh triggers another
            ' AfterDraw, and leaving the flag as it was would repeat the refresh on every draw.
            If m_optLyrName = gERRMSGS(Lang, 94) Then
                m_pActiveView.Refresh()
                m_optLyrName = gERRMSGS(Lang, 101)
            End If

        Catch ex As Exception
            Dim Msg As String = C.cERR & CStr(Err.Number) _
                & C.cDes & CStr(Err.Description) _
                & C.cSrc & CStr(Err.Source) _
                & gERRMSGS(Lang, 4644)
            Dim answer As Integer = MsgBox(Msg, , Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub OnClick()
        Dim eMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim eActivedoc As ESRI.ArcGIS.Framework.IApplication
        ' The view, transformation and screen display are cached here for the key handler, and
        ' assigning the focus map to the WithEvents field starts AfterDraw notifications.
        eActivedoc = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        eMxDocument = eActivedoc.Document
        m_pActiveView = eMxDocument.FocusMap
        m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = eMxDocument.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay
    End Sub

    ''' <summary>handles the chamfer</summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim frm As New NumericPromptForm
        Dim pEnv As IEnvelope
        Dim pMousePoint As IPoint
        Try
            ' Depends on OnClick having set m_pDisplayTransformation first; otherwise the call
            ' throws, and the catch below shows the error.
            pMousePoint = m_pDisplayTransformation.ToMapPoint(m_MouseX, m_MouseY)
            pEnv = pMousePoint.Envelope
            ' The envelope around the last mouse point is passed to the prompt form together with
            ' the text strings.
            pEnv.Expand(1.1, 1.1, True)

            Select Case keyCode
                ' Key code 83 is S; every other key goes through the Select without doing
                ' anything.
                Case 83 ' "S"
                    'prompt user for a new value
                    Dim dblSize As Double = SettingsAccess.Settings.Chamfer
                    dblSize = frm.getModalResult(gERRMSGS(Lang, 101924), CStr(dblSize), _
                        gERRMSGS(Lang, 6779), False, pEnv)
                    ' Only a positive size is stored and saved, so entering 0 or -1 leaves the
                    ' setting unchanged.
                    If dblSize > 0 Then
                        SettingsAccess.Settings.Chamfer = dblSize
                        SettingsAccess.Settings.Save()
                    End If

            End Select
        Catch ex As System.Exception
            Dim answer As Integer = MsgBox(Err.Description & gERRMSGS(Lang, 106), MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Empty override; all key handling happens on key release.
    ''' </summary>
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub
    ''' <summary>
    ''' perform ChamferAll
    ''' </summary>
    ''' <param name="Button"></param>
    ''' <param name="Shift"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <remarks></remarks>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim bContinue As Boolean
        Dim eMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim eActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim eSearchBuffer As Double        'map units
        Dim pEditor As IEditor
        Dim pEnv As IEnvelope
        Dim pEditLayer As ESRI.ArcGIS.Editor.IEditLayers
        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pFCur As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pGeodataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pSRW As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim eMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pINV As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pMC As ESRI.ArcGIS.Framework.IMouseCursor
        Dim pRB As ESRI.ArcGIS.Display.IRubberBand
        Dim bOpStarted As Boolean = False
        Try

            pEditor = EditorAccess.GetEditor()
            m_newTemp = True

            Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            eMxDocument = pApp.Document
            eMap = eMxDocument.FocusMap
            Dim eSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference
            eSpatialRef = eMap.SpatialReference
            eActiveView = eMap
            pEditLayer = m_pEditor
            ' The chamfer size in map units comes from the saved settings, and if it is zero or
            ' negative the user is warned and nothing is edited.
            eSearchBuffer = SettingsAccess.Settings.Chamfer
            'check to see if there is value for chamfer
            If eSearchBuffer <= 0 Then
                'warn user
                MsgBox(gERRMSGS(Lang, 101957), , gERRMSGS(Lang, 71))
                Return
            End If

            Dim pCoord As IPoint
            ' Turns the clicked pixel into a map point, then grows its envelope by the document
            ' search tolerance to get the hit area.
            pCoord = (eActiveView).ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnv = pCoord.Envelope()
            pEnv.Expand(eMxDocument.SearchTolerance, eMxDocument.SearchTolerance, False)
            pEditLayer = m_pEditor
            pFLayer = pEditLayer.CurrentLayer
            pFC = pFLayer.FeatureClass
            pGeodataset = CType(pFC, IGeoDataset)
            pSRW = pGeodataset.SpatialReference
            ' The envelope is tagged with the map's spatial reference and then projected into the
            ' feature class's reference, so the search below compares like coordinates.
            pEnv.SpatialReference = eSpatialRef
            pEnv.Project(pSRW)
            ' The click must hit exactly one feature; for example, a click where two features
            ' touch gives a count of 2, and a click on empty space gives 0, and both beep and
            ' return.
            Select Case LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFC, pSRW, _
                "FEATURE")
                Case Is <> 1
                    Beep()
                    Return
                Case 1

            End Select
            pCoord.SpatialReference = eSpatialRef
            pCoord.Project(pSRW) 'the click point
            ' The invalid area is tied to the editor's display and collects the regions the
            ' chamfer routine changes, so only those regions are redrawn afterwards.
            pINV = New InvalidAreaClass()
            pINV.Display = m_pEditor.Display
            bContinue = SettingsAccess.Settings.AddressOver

            pFCur = LayerUtilities.ET_SearchByGeometry(pEnv, pFC, pSRW, _
                "FEATURE", "ANY")
            Dim pF As IFeature = pFCur.NextFeature
            ' A repeat check in case the search cursor returns no row even though the count was 1.
            If pF Is Nothing Then
                Beep()
                Return
            End If
            pMC = New MouseCursorClass
            pMC.SetCursor(2)                       'hour glass
            ' bOpStarted is set right after StartOperation so the catch aborts only an operation
            ' that is really open, which keeps a failed chamfer out of the undo stack.
            m_pEditor.StartOperation()
            bOpStarted = True
            ' Passes the open cursor, its first feature and the chamfer size to the shared chamfer
            ' routine, which edits the features and adds changed areas to pINV.
            bContinue = ChamferTools.ET_ChamferAllRun(pFCur, pFC, pF, _
                pINV, eSearchBuffer, _
                False, AppContext.MxApplication)
            pINV.Invalidate(-2)
            ' Closes the operation under a localized name, which becomes the single undo entry for
            ' the whole chamfer.
            m_pEditor.StopOperation(gERRMSGS(Lang, 102052))
            bOpStarted = False
            'refresh table
            TableWindowHelper.ET_RefreshTable(pFLayer)
        Catch ex As System.Exception
            Dim Msg As String = C.cERR & CStr(Err.Number) _
                & C.cDes & CStr(Err.Description) _
                & C.cSrc & CStr(Err.Source) _
                & C.cFld & CStr(B.cOnMouseDown)
            ' Rolls back partial edits before the error is shown, so the edit session is never
            ' left with an operation still open.
            If bOpStarted Then m_pEditor.AbortOperation()
            Dim answer As Integer = MsgBox(Msg, , Nothing)
        Finally
            ' The document, map and cursor COM objects are released explicitly; the other
            ' references are only set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(eMxDocument)
            ArcObjectHelpers.ET_ReleaseObject(eMap)
            ArcObjectHelpers.ET_ReleaseObject(pFCur)
            pEditor = Nothing
            eActiveView = Nothing
            pEnv = Nothing
            pRB = Nothing
            pEditLayer = Nothing
            pFLayer = Nothing
            pFC = Nothing
            pSRW = Nothing
            pINV = Nothing
            pMC = Nothing
            pGeodataset = Nothing
        End Try
    End Sub

    ''' <summary>Occurs when the mouse pointer is moved over the sender</summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' Only stores the position; OnKeyUp reads it later to place the size prompt.
            m_MouseX = X
            m_MouseY = Y

        Catch ex As Exception
            Dim Msg As String = C.cERR & CStr(Err.Number) _
                & C.cDes & CStr(Err.Description) _
                & C.cSrc & CStr(Err.Source) _
                & C.cFld & CStr(C.cOnMouseMove)
            Dim answer As Integer = MsgBox(Msg, , Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Empty override; the chamfer runs entirely on mouse down.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region

End Class
End Namespace
