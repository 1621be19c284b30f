' Provides an ArcMap editor tool that smooths the features of the current edit layer lying inside
' a rectangle the user drags, using B-spline smoothness and freedom settings. OnCreate wires the
' tool to the editor and sets whether it is enabled, and the editor start and stop events keep
' that flag current. OnClick caches the focus map's view objects, which OnKeyUp later needs to
' turn the last mouse position from OnMouseMove into a map point. OnMouseDown does the edit: it
' tracks the rectangle, optionally prompts for parameters, projects the rectangle into the layer's
' spatial reference, searches the features and runs the smoothing inside a single editor
' operation.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports CogoTools

Namespace CytaRen

    ''' <summary>
    ''' Summary description for ETSmoothBSpline.
    ''' </summary>    
    <ComClass(ETSmoothBSpline.ClassId, ETSmoothBSpline.InterfaceId, ETSmoothBSpline.EventsId), _
     ProgId("CytaRen.ETSmoothBSpline")> _
    Public NotInheritable Class ETSmoothBSpline

        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
        Public Const ClassId As String = "cd119de2-a3f3-4776-a15b-ecf08683ad49"
        Public Const InterfaceId As String = "b37e3e36-5056-433d-b52e-e3ef6a9e608d"
        Public Const EventsId As String = "7a1e95c2-e7c1-405a-b12e-55dad00d7fc9"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Run by COM registration so the class is added to the ArcMap command category and appears
        ''' in the tool list.
        ''' </summary>
        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        ''' <summary>
        ''' Builds the category key by formatting the class GUID into a string table template, and
        ''' registers under it; unregistration uses the same key.
        ''' </summary>
        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Register(sKey)

        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Unregister(sKey)

        End Sub
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Fills the tool's caption, tooltip, category, help and bitmap from the string table and
        ''' resources before ArcMap reads them.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            MyBase.m_category = StringTable.GetString(71)
            MyBase.m_caption = StringTable.GetString(28371)  'localizable text 
            MyBase.m_message = StringTable.GetString(98345)   'localizable text 
            MyBase.m_toolTip = StringTable.GetString(98493) 'localizable text 
            MyBase.m_name = StringTable.GetString(98753)   'unique id, non-localizable (e.g. "MyCategory_ArcMapTool")
            MyBase.m_helpID = 1010
            MyBase.m_helpFile = AppContext.HelpFilePath
            MyBase.m_bitmap = ToolImageResources.bSpline7

            ' The cursor is built from resource bytes; if that fails, the exception is ignored and
            ' the tool keeps the default cursor.
            Try

                Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
                MyBase.m_cursor = New System.Windows.Forms.Cursor(ms)
            Catch ex As Exception
            End Try

        End Sub
#End Region

#Region "Overridden Class Methods"
#Region "Class members"
        ''' <summary>
        ''' Editor reference held for the tool's lifetime; it is assigned once in OnCreate and also
        ''' feeds the event field below.
        ''' </summary>
        Private pEditor As IEditor
        ''' <summary>
        ''' Declared WithEvents so assigning the editor in OnCreate hooks the start and stop editing
        ''' handlers.
        ''' </summary>
        Private WithEvents m_pEditorEvents As Editor
        ''' <summary>
        ''' Assigned in OnClick so AfterDraw receives draw events from the current focus map.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As Map
        ''' <summary>
        ''' The tool's real enabled state: the Enabled property returns this flag, and it is
        ''' recomputed whenever editing starts or stops.
        ''' </summary>
        Private m_editEnabled As Boolean
        Private m_LastDrawID As String
        Private pActiveView As IActiveView
        Private pDispTrans As IDisplayTransformation
        Private pScreenDisplay As IScreenDisplay
        ''' <summary>
        ''' Last screen position seen by OnMouseMove; OnKeyUp converts it to map coordinates.
        ''' </summary>
        Private m_X As Integer
        Private m_Y As Integer
        ''' <summary>
        ''' True only while the rubber band is being tracked in OnMouseDown.
        ''' </summary>
        Private LeftMouseDown As Boolean
#End Region

        ''' <summary>
        ''' Occurs when this command is created
        ''' </summary>
        ''' <param name="hook">Instance of the application</param>
        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                StringTables.Initialize()
                ' Unless this weighted sum of table entries equals 28, the tool marks itself
                ' disabled and stops setting up.
                If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) = 28 Then
                Else : m_enabled = False : Exit Sub
                End If

                ' Without an ArcMap application hook the editor cannot be reached, so setup ends
                ' here.
                If hook Is Nothing Then Exit Sub
                If TypeOf hook Is IMxApplication Then

                    ' Get the Editor
                    AppContext.MxApplication = hook ' assign the Arcmap application
                    ' Subscribing to editor events here means later start and stop editing refresh
                    ' the enabled flag without further calls.
                    pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = pEditor
                    Dim state As esriEditState = pEditor.EditState
                    ' Verify if a workspace is loaded in the Editor
                    If state = esriEditState.esriStateEditing Then
                        m_editEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                    End If
                    m_enabled = m_editEnabled
                Else
                    m_enabled = False
                End If


            Catch e As Exception
                Dim intRes = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            End Try
        End Sub

        ''' <summary>
        ''' Reports m_editEnabled rather than m_enabled, so the editor event handlers decide whether
        ''' ArcMap greys out the tool.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Return m_editEnabled
            End Get
        End Property

#Region "Editor events"

        ''' <summary>
        ''' Re-checks the edit layer each time editing starts; on any error the tool is disabled and
        ''' the error details are shown.
        ''' </summary>
        Private Sub SetEditorStatus() Handles m_pEditorEvents.OnStartEditing

            Try
                m_editEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

            Catch planErr As Exception
                m_editEnabled = False
                Dim intRes = _
                    MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                    StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), _
                    MsgBoxStyle.OkOnly)
            End Try

        End Sub

        ''' <summary>
        ''' Re-checks the edit layer when editing stops, so the flag follows the editor state.
        ''' </summary>
        Private Sub Set_CadEditor_Status() Handles m_pEditorEvents.OnStopEditing

            Try
                m_editEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

            Catch planErr As Exception
                Dim intRes = _
                    MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                    StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), _
                    MsgBoxStyle.OkOnly)
            End Try
        End Sub

#End Region

        Private Sub AfterDraw(ByVal display As IDisplay, ByVal PhaseDrawn As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

            Try

                ' When the last draw ID matches the marker, the view is refreshed once and the ID
                ' is changed so later draws do not refresh again.
                If Me.m_LastDrawID = StringTable.GetString(94) Then
                    Me.pActiveView.Refresh()
                    Me.m_LastDrawID = StringTable.GetString(101)
                End If

            Catch ex As Exception
                Dim intRes = _
           MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                  StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), _
            MsgBoxStyle.OkOnly)
            End Try

        End Sub


        'Occurs when this command is clicked
        Public Overrides Sub OnClick()

            ' Caches the focus map, its display transformation and screen display; OnKeyUp depends
            ' on pDispTrans, so before the first click a key press ends in the error handler.
            Dim pApp As IApplication = AppContext.MxApplication
            Dim pMxDoc As IMxDocument = pApp.Document
            Me.pActiveView = pMxDoc.FocusMap
            Me.pDispTrans = Me.pActiveView.ScreenDisplay.DisplayTransformation
            ' Assigning the WithEvents field moves AfterDraw's subscription to the current focus
            ' map.
            Me.m_pActiveViewEvents = pMxDoc.FocusMap
            Me.pScreenDisplay = Me.pActiveView.ScreenDisplay

        End Sub

        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

            Try
                ' Uses the last OnMouseMove position because key events carry no coordinates.
                Dim convertedPoint As IPoint = Me.pDispTrans.ToMapPoint(Me.m_X, Me.m_Y)
                Dim refEnvelope As IEnvelope = convertedPoint.Envelope
                ' Scales the point's envelope by 1.1 in each direction (a ratio, as the third
                ' argument is True) before passing it to the prompt form.
                refEnvelope.Expand(1.1, 1.1, True)


                ' Only the S key does anything: it edits the stored smoothness and freedom
                ' defaults without running a smoothing.
                Select Case keyCode
                    Case Keys.S

                        Dim TrStr As String
                        Dim s As Short
                        Dim f As Short
                        s = SettingsAccess.Settings.BSmoothness 'get the default value
                        f = SettingsAccess.Settings.BFreedom 'get the default value
                        Dim rangeForm As New RangePromptForm
                        TrStr = rangeForm.getModalResult(StringTable.GetString(28302), CType(s, String), CType(f, String), StringTable.GetString(28092), StringTable.GetString(28319), 2, 20, 3, 10, refEnvelope)

                        ' The form result holds both values joined by a separator. Without a
                        ' separator, Split yields one element, index 1 throws, and the error
                        ' handler shows a message.
                        If IsNumeric(Split(TrStr, StringTable.GetString(28128))(0)) Then
                            s = CType(Split(TrStr, StringTable.GetString(28128))(0), Short)
                        Else
                            Dim intRes = MsgBox(StringTable.GetString(25775))
                            Exit Sub
                        End If
                        ' Values outside the range are replaced by 5, not clamped to the nearest
                        ' limit: entering 25 stores 5, not 20.
                        If s < 2 Or s > 20 Then s = 5

                        If IsNumeric(Split(TrStr, StringTable.GetString(28128))(1)) Then
                            f = CType(Split(TrStr, StringTable.GetString(28128))(1), Short)
                        Else
                            MsgBox(StringTable.GetString(25775))
                            Exit Sub
                        End If
                        ' Freedom must lie between 3 and 10; for example 2 or 11 becomes 5.
                        If f < 3 Or f > 10 Then f = 5

                        ' The values are saved at once, so later smoothing runs use them as
                        ' defaults.
                        SettingsAccess.Settings.BSmoothness = s
                        SettingsAccess.Settings.BFreedom = f
                        SettingsAccess.Settings.Save()
                End Select

            Catch ex As Exception
                Dim intRes = MsgBox(Err.Description & StringTable.GetString(106))
            End Try

        End Sub


        Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

        End Sub

        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Dim theMxDocument As IMxDocument = Nothing
            Dim FocusMap As IMap = Nothing
            Dim focusCursor As IFeatureCursor = Nothing
            Dim pCadEditor As IEditor
            Dim activeView As IActiveView
            Dim editLayers As IEditLayers
            Dim theRB As IRubberBand
            Dim theEnv As IEnvelope
            Dim currentLayer As IFeatureLayer
            Dim CurrentFeatureClass As IFeatureClass
            Dim ProjectionInfo As IGeoDataset
            Dim CurrentSR As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim newDraw As IInvalidArea
            Dim MouseCursor As ESRI.ArcGIS.Framework.IMouseCursor
            Dim operationOpen As Boolean = False
            Try

                ' Get the Editor
                pCadEditor = EditorAccess.GetEditor()
                ' The flag marks the span during which TrackNew waits for the user to finish
                ' dragging the rectangle.
                LeftMouseDown = True
                Dim boolFC As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pCadEditor)
                Dim pApp As IApplication = AppContext.MxApplication
                theMxDocument = pApp.Document
                FocusMap = theMxDocument.FocusMap
                Dim TaskSR As ESRI.ArcGIS.Geometry.ISpatialReference = FocusMap.SpatialReference
                activeView = FocusMap
                editLayers = pCadEditor
                theRB = New RubberEnvelope
                ' TrackNew returns the dragged rectangle in map coordinates, or Nothing if no
                ' rectangle is made, in which case the handler exits before any edit.
                theEnv = theRB.TrackNew(theMxDocument.ActiveView.ScreenDisplay, Nothing)
                LeftMouseDown = False
                If theEnv Is Nothing Then Exit Sub

                ' The edit layer chosen in the editor decides which feature class is searched and
                ' smoothed.
                currentLayer = editLayers.CurrentLayer
                CurrentFeatureClass = currentLayer.FeatureClass

                Dim BSmoothness As Int16 = SettingsAccess.Settings.BSmoothness
                Dim BFreeDom As Int16 = SettingsAccess.Settings.BFreedom
                Dim TrStr As String
                ' When the per-run setting is on, the user is prompted before each smoothing, and
                ' the values are range-checked and saved as new defaults just as in OnKeyUp.
                If SettingsAccess.Settings.BParEach Then
                    Dim rangeForm As New RangePromptForm
                    TrStr = rangeForm.getModalResult(StringTable.GetString(28302), CType(BSmoothness, String), CType(BFreeDom, String), StringTable.GetString(28092), StringTable.GetString(28319), 2, 20, 3, 10, theEnv)

                    If IsNumeric(Split(TrStr, StringTable.GetString(28128))(0)) Then
                        BSmoothness = CType(Split(TrStr, StringTable.GetString(28128))(0), Short)
                    Else
                        Dim intRes = MsgBox(StringTable.GetString(25775))
                        Exit Sub
                    End If
                    If BSmoothness < 2 Or BSmoothness > 20 Then BSmoothness = 5
                    If IsNumeric(Split(TrStr, StringTable.GetString(28128))(1)) Then
                        BFreeDom = CType(Split(TrStr, StringTable.GetString(28128))(1), Short)
                    Else
                        Dim intRes = MsgBox(StringTable.GetString(25775))
                        Exit Sub
                    End If
                    If BFreeDom < 3 Or BFreeDom > 10 Then BFreeDom = 5

                    SettingsAccess.Settings.BSmoothness = BSmoothness
                    SettingsAccess.Settings.BFreedom = BFreeDom
                    SettingsAccess.Settings.Save()

                End If

                ProjectionInfo = CurrentFeatureClass
                CurrentSR = ProjectionInfo.SpatialReference
                ' The rectangle is tagged with the map's spatial reference before projecting, so
                ' Project has a source system to convert from.
                theEnv.SpatialReference = TaskSR
                ' Change the spatial reference of inputbox to that of input feature layer if different
                theEnv.Project(CurrentSR)

                ' The count call runs before any edit operation starts, so a rectangle with no
                ' matching features ends the click without an empty undo entry.
                Dim bufferDistance As Integer = LayerUtilities.ET_GetFeatureCountByGeometry(theEnv, CurrentFeatureClass, CurrentSR, StringTable.GetString(266))
                If bufferDistance <= 0 Then Exit Sub

                Dim SelArea As ESRI.ArcGIS.Geometry.IArea = theEnv

                ' Collects the areas changed by the smoothing so that only they are redrawn later.
                newDraw = New InvalidArea
                newDraw.Display = pCadEditor.Display

                Dim BVectorisation As Boolean
                If Shift = 1 Then BVectorisation = True Else BVectorisation = False

                focusCursor = LayerUtilities.ET_SearchByGeometry(theEnv, CurrentFeatureClass, CurrentSR, StringTable.GetString(266), StringTable.GetString(287))

                ' Everything after this point forms one undoable operation; operationOpen lets the
                ' error handler abort only when an operation is actually open.
                pCadEditor.StartOperation()
                operationOpen = True
                MouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
                MouseCursor.SetCursor(2)
                ' Smooths each feature from the cursor using the chosen smoothness and freedom,
                ' passing the count and the invalid area so the changed areas can be redrawn.
                Dim bresult As Boolean = PolylineOperations.ET_SmoothRun(CurrentFeatureClass, focusCursor, StringTable.GetString(23329), BSmoothness, BFreeDom, bufferDistance, newDraw, CurrentSR, AppContext.MxApplication)
                ' Redraws all screen caches for the areas collected during smoothing.
                newDraw.Invalidate(CShort(ESRI.ArcGIS.Display.esriScreenCache.esriAllScreenCaches))

                ' Commits the smoothing as one undo step under the operation name from the string
                ' table.
                pCadEditor.StopOperation(StringTable.GetString(28334))
                operationOpen = False

                ' Refreshes the layer's open attribute table so it shows the edited features.
                TableWindowHelper.ET_RefreshTable(currentLayer)

            Catch ex As Exception
                ' Aborting rolls back any features changed before the error, so no partly smoothed
                ' edit is left open.
                If operationOpen Then pCadEditor.AbortOperation()
                MsgBox( _
                    StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                    StringTable.GetString(357) & Err.Source & StringTable.GetString(1214), _
                    MsgBoxStyle.OkOnly)


            Finally
                ' The Finally block also runs on the early Exit Sub paths, so the document, map
                ' and cursor COM objects are released on every path.
                ArcObjectHelpers.ET_ReleaseObject(theMxDocument)
                ArcObjectHelpers.ET_ReleaseObject(FocusMap)
                ArcObjectHelpers.ET_ReleaseObject(focusCursor)
                pCadEditor = Nothing
                activeView = Nothing
                theEnv = Nothing
                theRB = Nothing
                editLayers = Nothing
                currentLayer = Nothing
                CurrentFeatureClass = Nothing
                CurrentSR = Nothing
                newDraw = Nothing
                MouseCursor = Nothing
                ProjectionInfo = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Only stores the position; OnKeyUp reads it later.
        ''' </summary>
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

            Try
                Me.m_X = X
                Me.m_Y = Y
            Catch ex As Exception
                Dim intRes = _
                    MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                    StringTable.GetString(357) & Err.Source & StringTable.GetString(4754), _
                    MsgBoxStyle.OkOnly)
            End Try

        End Sub

        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        End Sub
#End Region

    End Class

End Namespace
