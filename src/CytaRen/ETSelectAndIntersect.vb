' An ArcMap editing tool: the user drags a rectangle, and the features of the current edit layer
' that fall inside it are passed, within one edit operation, to
' PolylineOperations.ET_SelectAndIntersect2. Registration adds the class to an ArcMap command
' category, and OnCreate hooks editor start and stop events, whose handlers set the flag that
' Enabled reports. OnClick caches the focus map's view and display transformation and subscribes
' to its AfterDraw event, and OnKeyUp relies on that cache. OnMouseMove records the pointer
' position that OnKeyUp later converts to map coordinates.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
''' <summary>
''' ComClass makes ClassId the class's GUID, and registration builds its registry key from
''' registerType.GUID.
''' </summary>
<ComClass(ETSelectAndIntersect.ClassId, ETSelectAndIntersect.InterfaceId, ETSelectAndIntersect.EventsId)> _
<ProgId("CytaRen.ETSelectAndIntersect")> _
Public NotInheritable Class ETSelectAndIntersect
    Inherits BaseTool


#Region "Class Constants"
    ''' <summary>
    ''' These three GUIDs give the COM identity; registration keys are built from registerType.GUID,
    ''' so changing ClassId after registering leaves the old key unless unregistration runs first.
    ''' </summary>
    Public Const ClassId As String = "0db6cc66-b35b-4ebe-8aba-6d361b8f4254"
    Public Const InterfaceId As String = "5b73237b-e506-4f93-a496-1043019a88c6"
    Public Const EventsId As String = "7d7cb9a4-2e4e-431f-ab75-31bf98bd39fa"
#End Region

#Region "Class Factory Component Registration "
    ''' <summary>
    ''' Run by COM registration tools; the category key is a table format string filled with the
    ''' type's GUID, and both functions build the same key so unregistering removes what registering
    ''' added.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

#Region "Class Member Variables"
    ''' <summary>
    ''' Editor obtained in OnCreate; the WithEvents field below holds the same object so its start
    ''' and stop editing events reach this class.
    ''' </summary>
    Private m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Set in OnClick; assigning a new map to a WithEvents field moves the AfterDraw handler to
    ''' that map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Starts False and changes only in the editing event handlers, so the tool stays disabled
    ''' until an edit session has started.
    ''' </summary>
    Private m_bEnabled As Boolean
    ''' <summary>
    ''' Read and reset in etDisp; nothing in this class assigns it any other value.
    ''' </summary>
    Private m_pLastTool As String
    Private p_AView As IActiveView
    Private p_DisplayTrans As IDisplayTransformation
    Private p_SDisp As IScreenDisplay
    ''' <summary>
    ''' Last pointer position in screen pixels, kept by OnMouseMove for OnKeyUp.
    ''' </summary>
    Private mX As Integer
    Private mY As Integer
    ''' <summary>
    ''' True only while the rubber band in OnMouseDown is being tracked.
    ''' </summary>
    Private mbAbort As Boolean
#End Region

    ''' <summary>
    ''' Captions, message, tooltip and name all come from the string table, so UI text changes
    ''' belong there.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)  'sets the category in the customize dialog
        MyBase.m_caption = StringTable.GetString(76353)
        MyBase.m_message = StringTable.GetString(96264)
        MyBase.m_toolTip = StringTable.GetString(96385)
        MyBase.m_name = StringTable.GetString(76886)

        MyBase.m_helpID = 1004
        MyBase.m_helpFile = AppContext.HelpFilePath


        'Get the icon image associated with the tool
        'This must be an 16 by 16 bitmap.
        MyBase.m_bitmap = ToolImageResources.intersect2

        'create a new cursor from the custom cursor resource

        Try
            ' If the cursor resource cannot be read, the exception is swallowed and the tool is
            ' still created, just without its custom cursor.
            Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Exits with the tool disabled when the weighted sum of table entries is not 28 or the hook is
    ''' not the ArcMap application; any exception shows its description and leaves the tool as far
    ''' as it got.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        'add any initialization code here
        Try
            'deterime if the module is exclusive to a product
            Call StringTables.Initialize()

            ' Weights: entries 5 and 8 count twice, entries 2 and 9 once.
            Dim CR1 As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If CR1 <> 28 Then
                m_enabled = False
                Exit Sub
            End If


            'Check that the hook object is the application object
            If hook Is Nothing Then Exit Sub

            Dim hookHelper As IMxApplication = TryCast(hook, IMxApplication)
            If hookHelper Is Nothing Then
                'if it isn't, then disable the tool
                m_enabled = False
            Else
                'Save the application object
                AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                'yes, then enable the tool
                m_pEditor = EditorAccess.GetEditor()
                m_pEditorEvents = CType(m_pEditor, Editor)

                ' Copies the flag that Enabled reports, which is still False at this point unless
                ' an editing event has already fired.
                m_enabled = m_bEnabled
            End If

        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(Err.Description, , StringTable.GetString(71))
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Reports m_bEnabled, not the base class m_enabled, so the edit session state decides
    ''' availability.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            'determine if the tool is enabled in the current application

            Enabled = m_bEnabled

        End Get
    End Property

    ''' <summary>
    ''' When editing starts, the tool is enabled only if the layer check passes; an error disables
    ''' it and shows number, description and source.
    ''' </summary>
    Private Sub Et_SelectAndInteresct_Products_in_Use() Handles m_pEditorEvents.OnStartEditing
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            m_bEnabled = False

            Dim ret As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))

            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Re-runs the same layer check when editing stops; on an error the message is shown and the
    ''' previous flag is kept.
    ''' </summary>
    Private Sub Et_SelectAndInteresct_Max_Products() Handles m_pEditorEvents.OnStopEditing
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))

            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Fires after every draw of the map set in OnClick.
    ''' </summary>
    Private Sub etDisp(ByVal Display As IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try

            ' Refresh causes another draw and another AfterDraw, so m_pLastTool is changed right
            ' away; that stops a repeat refresh as long as the two table strings differ.
            If m_pLastTool = StringTable.GetString(94) Then
                p_AView.Refresh()
                m_pLastTool = StringTable.GetString(101)
            End If
        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))

            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Must run before OnKeyUp, which uses the transformation cached here; each click reloads the
    ''' view from the current focus map.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pMxApp As IApplication ' as ESRI.ArcGIS.Framework.IApplication
        pMxApp = AppContext.MxApplication
        Dim pMxDoc As IMxDocument = pMxApp.Document
        p_AView = pMxDoc.FocusMap
        p_DisplayTrans = p_AView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pMxDoc.FocusMap
        p_SDisp = p_AView.ScreenDisplay

    End Sub

    ''' <summary>
    ''' If OnClick has not run, p_DisplayTrans is Nothing and the resulting exception ends in the
    ''' message box.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pForm As New ComboPromptOptionsForm

        Try
            Dim pPnt As IPoint
            Dim pBox As IEnvelope
            Dim iD As Double
            pPnt = p_DisplayTrans.ToMapPoint(mX, mY)
            pBox = pPnt.Envelope
            ' Scales the envelope by 1.1 about its center, since the last argument makes the
            ' factors ratios.
            pBox.Expand(1.1, 1.1, True)
            Select Case keyCode
                Case 83 'S key pressed
                    iD = ArcObjectHelpers.ComputeExtentTolerance(pBox)
            End Select
        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(106))
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' The rubber band is tracked and released within this one call, so OnMouseUp has nothing to
    ''' do.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        'Selects the features of the current edit layer that intersect the rubberband and intersects them

        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim FeatCnt As Integer
        Dim Fuzzy As Double
        Dim pEditor As IEditor
        Dim pAView As IActiveView
        Dim pBox As IEnvelope
        Dim pLayer As IFeatureLayer
        Dim pFeatClass As IFeatureClass
        Dim pSpRef As ISpatialReference
        Dim pFeatCurs As IFeatureCursor = Nothing
        Dim pGDS As IGeoDataset
        Dim pInvalidArea As IInvalidArea
        Dim pRBand As IRubberBand
        Dim pApp As IArea
        Dim pSpatRef As ISpatialReference
        Dim pEditLayers As IEditLayers
        Dim pMouseSet As IMouseCursor
        Dim bAddATOnOff As Boolean
        Dim bOperationStarted As Boolean = False

        Try
            'Get the editor
            pEditor = EditorAccess.GetEditor()
            ' The flag is raised before TrackNew blocks for the drag and lowered once it returns.
            mbAbort = True
            Dim bEditEnabled As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            Dim pMxApp As IApplication
            pMxApp = AppContext.MxApplication
            pMxDoc = pMxApp.Document
            pMap = pMxDoc.FocusMap
            pSpatRef = pMap.SpatialReference
            pAView = pMap

            pEditLayers = pEditor

            pRBand = New RubberEnvelope
            pBox = pRBand.TrackNew(pAView.ScreenDisplay, Nothing)

            mbAbort = False
            ' Nothing is returned when no rectangle was drawn; the Finally block still releases
            ' the COM objects.
            If pBox Is Nothing Then Exit Sub

            pLayer = pEditLayers.CurrentLayer
            pFeatClass = pLayer.FeatureClass

            Fuzzy = SettingsAccess.Settings.Fuzzy


            ' A zero or negative Fuzzy setting falls back to the feature class XY tolerance.
            If Fuzzy <= 0 Then
                Fuzzy = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeatClass)
            End If


            pGDS = pFeatClass
            pSpRef = pGDS.SpatialReference


            pBox.SpatialReference = pSpatRef
            ' The box is tracked in map coordinates; tagging it with the map reference before
            ' projecting puts it in the feature class's coordinates for the search.
            pBox.Project(pSpRef)


            ' Counting first avoids opening an edit operation when the rectangle holds no matching
            ' features.
            FeatCnt = LayerUtilities.ET_GetFeatureCountByGeometry(pBox, pFeatClass, pSpRef, StringTable.GetString(266))


            If FeatCnt > 0 Then
                pApp = pBox

                ' Turns the tolerance into one for the box centroid, given the feature class and
                ' map references.
                Fuzzy = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pApp.Centroid, Fuzzy, pSpRef, pSpatRef)

                pInvalidArea = New InvalidArea
                pInvalidArea.Display = pEditor.Display

                bAddATOnOff = SettingsAccess.Settings.AddressOver

                ' From here until StopOperation every change is one undoable step;
                ' bOperationStarted tells the handler whether there is an open operation to abort.
                pEditor.StartOperation()
                bOperationStarted = True
                pFeatCurs = LayerUtilities.ET_SearchByGeometry(pBox, pFeatClass, pSpRef, StringTable.GetString(266), StringTable.GetString(474))

                pMouseSet = New MouseCursor
                pMouseSet.SetCursor(2)

                Dim bSuccess As Boolean
                ' The count goes with the cursor; the result is not checked, so the operation is
                ' stopped either way.
                bSuccess = PolylineOperations.ET_SelectAndIntersect2(pLayer, pFeatCurs, FeatCnt, pInvalidArea, Fuzzy, bAddATOnOff)

                ' Redraws the area collected in pInvalidArea during the intersect step before the
                ' operation closes.
                pInvalidArea.Invalidate(-2)
                pEditor.StopOperation(StringTable.GetString(96239))
                bOperationStarted = False
                Call TableWindowHelper.ET_RefreshTable(pLayer)
            End If

        Catch ex As Exception
            ' Aborts only an operation still open; after StopOperation the flag is False, so a
            ' failure in the table refresh does not abort.
            If bOperationStarted Then pEditor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
        Finally
            ' Runs on every path, including the early exit when no box was drawn; only the
            ' document, map and cursor get an explicit release.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCurs)
            pEditor = Nothing
            pAView = Nothing
            pBox = Nothing
            pRBand = Nothing
            pEditLayers = Nothing
            pLayer = Nothing
            pFeatClass = Nothing
            pSpRef = Nothing
            pInvalidArea = Nothing
            pMouseSet = Nothing
            pGDS = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Only stores the position; the conversion to map coordinates waits until OnKeyUp.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            mX = X
            mY = Y
        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))

            Exit Sub
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
End Class
End Namespace
