' Provides an ArcMap editing tool that copies features from a configured source layer into the
' current edit layer. The user drags a rectangle, the source layer's features inside it are
' counted, and the shared polygon editor runs the copy inside one edit operation. Editor start and
' stop events keep the enabled state and the target geometry flag current, and OnClick caches the
' focus map's view and display transformation for the later handlers. OnMouseMove records the
' cursor position that OnKeyUp uses to place its prompts. There the A and S keys change the copy
' actions and the source layer in the shared settings, which OnMouseDown reads again on each drag.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports CogoTools

Namespace CytaRen

    ''' <summary>
    ''' Registered under a fixed ProgId and COM identity so ArcMap can create the tool; BaseTool
    ''' supplies the mouse and key plumbing that the overrides below hook into.
    ''' </summary>
    <ComClass(ETSelectAndCopy.ClassId, ETSelectAndCopy.InterfaceId, ETSelectAndCopy.EventsId), _
     ProgId("CytaRen.ETSelectAndCopy")> _
    Public NotInheritable Class ETSelectAndCopy
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "357c3471-3a5c-4bdc-85f6-5f7ace902813"
        Public Const InterfaceId As String = "c957f44e-53a0-4373-aa2c-ff7e94997180"
        Public Const EventsId As String = "a9f2c383-6f2a-406a-9e28-e9d084f585c2"
#End Region

#Region "Class Instance Declarations"
        ''' <summary>
        ''' Editor obtained once in OnCreate; its edit layers give the current target layer to the
        ''' key, mouse and editor event handlers.
        ''' </summary>
        Private m_pEditor As IEditor
        ''' <summary>
        ''' Same editor object, cast to the coclass so that its OnStartEditing and OnStopEditing
        ''' events reach the handlers below.
        ''' </summary>
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
        ''' <summary>
        ''' Assigned the focus map in OnClick, which attaches getStatus to that map's AfterDraw
        ''' event.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As Map
        ''' <summary>
        ''' Backing value for the Enabled override; it changes in OnCreate and on each edit start
        ''' and stop, independently of MyBase.m_enabled.
        ''' </summary>
        Private m_isEnabled As Boolean

        Private m_status As String
        Private m_activeView As IActiveView
        Private m_displayTransformation As IDisplayTransformation
        Private m_screenDisplay As IScreenDisplay
        ''' <summary>
        ''' Last screen position seen by OnMouseMove, in device pixels; OnKeyUp converts it to a map
        ''' point to anchor its prompts.
        ''' </summary>
        Private m_mouseX, m_mouseY As Integer
        Private m_isLineStart As Boolean
        Private m_lineFeedback As INewLineFeedback
        Private m_startPoint As IPoint
        Private m_statusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Private m_promptEnvelope As IEnvelope
        Private m_count As Long
        Private m_snapEnvironment As ISnapEnvironment
        Private m_snapPoint As IPoint
        Private m_isTracking As Boolean

        ''' <summary>
        ''' True when the current edit layer holds polygons, False when it holds polylines; any
        ''' other shape type keeps the previous value. It decides which settings the A key edits and
        ''' whether a buffer distance is required on copy.
        ''' </summary>
        Private m_isPolygonTarget As Boolean

#End Region

        '*************************************************
        '** class constructor 

        Public Sub New()
            MyBase.New()

            ' Captions, messages and names all come from the shared string table by id.
            MyBase.m_category = StringTable.GetString(71)
            MyBase.m_caption = StringTable.GetString(95659)
            MyBase.m_message = StringTable.GetString(95686)
            MyBase.m_toolTip = StringTable.GetString(95882)
            MyBase.m_name = StringTable.GetString(96208)
            MyBase.m_helpID = 1022
            MyBase.m_helpFile = AppContext.HelpFilePath

            MyBase.m_bitmap = ToolImageResources.CopyFromLayer

            'Get the cursor for the button from the resource

            Try
                ' A failure to load the cursor resource is swallowed, so the tool then keeps the
                ' base class default cursor.
                Dim MemStream As New IO.MemoryStream(ToolImageResources.Select_Rect_ET)

                MyBase.m_cursor = New System.Windows.Forms.Cursor(MemStream)

            Catch ex As Exception

            End Try

        End Sub

#Region "Overridden Class Methods"

        '*************************************************
        '** COM Registration Function(s)
        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComVisible(False), ComUnregisterFunction()> _
        Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType)
        End Sub

#Region "ArcGIS Component Category Registrar generated code"
        ''' <summary>
        ''' Required method for ArcGIS Component Category registration -
        ''' Do not modify the contents of this method with the code editor.
        ''' </summary>
        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' The key is built from the class GUID wrapped in braces under HKEY_CLASSES_ROOT\CLSID
            ' and registered in the ArcMap commands category so the tool appears in the customize
            ' list.
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(regKey)

        End Sub
        ''' <summary>
        ''' Required method for ArcGIS Component Category unregistration -
        ''' Do not modify the contents of this method with the code editor.
        ''' </summary>
        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            ' Removal mirrors registration with the same key format.
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(regKey)

        End Sub

#End Region

#End Region

        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                ' The string tables must be initialized before any lookup, including the check on
                ' the next line.
                StringTables.Initialize()

                ' When this weighted sum of table entries is not 28, the tool is disabled and
                ' returns before taking the hook or wiring editor events.
                If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then
                    MyBase.m_enabled = False
                    Exit Sub
                End If

                ' A Nothing hook leaves the enabled flags at their defaults; any hook that is not
                ' the ArcMap application disables the tool.
                If Not hook Is Nothing Then
                    If TypeOf hook Is IMxApplication Then

                        ' Stored globally so OnClick, OnMouseDown and the copy routine all reach
                        ' the same application.
                        AppContext.MxApplication = CType(hook, IMxApplication)

                        m_pEditor = EditorAccess.GetEditor()

                        ' Assigning the WithEvents field here is what subscribes the edit start
                        ' and stop handlers.
                        Me.m_pEditorEvents = CType(Me.m_pEditor, ESRI.ArcGIS.Editor.Editor)

                        ' If editing is already under way when the tool is created, OnStartEditing
                        ' will not fire for this session, so validity is checked now.
                        If m_pEditor.EditState = esriEditState.esriStateEditing Then
                            Me.m_isEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or _
                                LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
                        End If

                        ' Outside an edit session m_isEnabled is still False here, so the tool
                        ' starts disabled.
                        MyBase.m_enabled = m_isEnabled

                    Else
                        MyBase.m_enabled = False
                    End If
                End If
            Catch Ex As Exception
                Dim res As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            End Try
        End Sub

        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                ' Returns the field updated by the editor events, so enablement follows the edit
                ' session without a new OnCreate.
                Return Me.m_isEnabled
            End Get
        End Property

        ''' <summary>
        ''' On each edit start, recomputes whether a usable edit layer exists and, if so, records
        ''' the target geometry from the current edit layer. On failure the tool is disabled and the
        ''' error number, description and source are shown.
        ''' </summary>
        Private Sub ETgetEditErrors() Handles m_pEditorEvents.OnStartEditing

            Try
                '*************************************
                'Check About the Layer  selection
                '**************************************
                Me.m_isEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) _
                Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)

                If Me.m_isEnabled = True Then

                    Dim editlayers As IEditLayers = CType(Me.m_pEditor, IEditLayers)
                    Dim edtfClass As IFeatureClass = editlayers.CurrentLayer.FeatureClass
                    ' Only polyline and polygon targets change the flag; other shape types keep
                    ' the value from the last check.
                    If edtfClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        Me.m_isPolygonTarget = False
                    ElseIf edtfClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        Me.m_isPolygonTarget = True
                    End If

                End If

            Catch ex As Exception
                Me.m_isEnabled = False
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description _
                    & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), MsgBoxStyle.OkOnly, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' Runs the same validity and shape checks on edit stop; unlike the start handler, its
        ''' catch reports the error but leaves m_isEnabled unchanged.
        ''' </summary>
        Private Sub ETcheckEditLayer() Handles m_pEditorEvents.OnStopEditing

            Try
                '*************************************
                'Check About the Layer  selection
                '**************************************
                Me.m_isEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) _
                Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)

                If Me.m_isEnabled Then

                    Dim editlayers As IEditLayers = CType(Me.m_pEditor, IEditLayers)
                    Dim edtfClass As IFeatureClass = editlayers.CurrentLayer.FeatureClass
                    If edtfClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        Me.m_isPolygonTarget = False
                    ElseIf edtfClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        Me.m_isPolygonTarget = True
                    End If

                End If

            Catch ex As Exception
                Dim RES As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description _
                    & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), MsgBoxStyle.OkOnly, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' On each map redraw, refreshes the view once when the status equals one table string and
        ''' then switches it to another, so the AfterDraw raised by that refresh does not start
        ''' another refresh.
        ''' </summary>
        Private Sub getStatus(ByVal display As IDisplay, ByVal viewDrawPhase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
            Try
                If Me.m_status = StringTable.GetString(94) Then
                    Me.m_activeView.Refresh()
                    Me.m_status = StringTable.GetString(101)
                End If
            Catch ex As Exception
                ' Display the error message in a box and return
                Dim RES As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description _
                    & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), MsgBoxStyle.OkOnly, Nothing)
            End Try
        End Sub


        ''' <summary>
        ''' Caches the focus map as active view, with its screen display and display transformation,
        ''' and subscribes to the map's draw events; OnKeyUp depends on the transformation set here.
        ''' </summary>
        Public Overrides Sub OnClick()

            Dim mxdoc As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication

            Dim docMx As IMxDocument
            docMx = mxdoc.Document
            Me.m_activeView = docMx.FocusMap

            Me.m_displayTransformation = Me.m_activeView.ScreenDisplay.DisplayTransformation

            ' Setting the WithEvents field attaches getStatus; clicking again rebinds it to
            ' whichever map is focused then.
            Me.m_pActiveViewEvents = docMx.FocusMap
            Me.m_screenDisplay = Me.m_activeView.ScreenDisplay

        End Sub      'OnClick


        ''' <summary>
        ''' Opens settings prompts on key release at the last mouse position: key code 65 (A) edits
        ''' the copy action for the current source and target pairing, and key code 83 (S) picks the
        ''' source layer. Other keys only compute the prompt envelope, and any error, including a
        ''' missing transformation when OnClick has not run, ends in a message box.
        ''' </summary>
        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

            Dim frm As New ComboPromptOptionsForm

            Try

                ' Converts the pixel position stored by OnMouseMove into map units so the prompt
                ' form can be placed near the cursor.
                Dim tmpPoint As IPoint = Me.m_displayTransformation.ToMapPoint(Me.m_mouseX, Me.m_mouseY)
                Dim tmpEnv As IEnvelope = tmpPoint.Envelope
                tmpEnv.Expand(1.1, 1.1, True)
                Select Case keyCode
                    ' The action prompt needs a set source layer that differs from the edit
                    ' target, the same checks OnMouseDown makes before copying.
                    Case Is = 65
                        Dim newValue As String
                        Dim sourcelayerName As String

                        sourcelayerName = SettingsAccess.Settings.Source_Layer

                        ' A stored source equal to this sentinel string means no source has been
                        ' chosen yet, so the user is told and nothing is prompted.
                        If sourcelayerName = StringTable.GetString(24620) Then
                            Dim res As MsgBoxResult = MsgBox(StringTable.GetString(24688))

                            Exit Sub
                        End If

                        'get current layer
                        'to ensure that source is not the same as target.
                        Dim editlayers As IEditLayers = CType(Me.m_pEditor, IEditLayers)
                        Dim currentLayer As IFeatureLayer
                        currentLayer = editlayers.CurrentLayer

                        'get the featureClass for schema
                        Dim tfc As IFeatureClass
                        Dim fl As IFeatureLayer
                        fl = LayerUtilities.GetFeatureLayerByName(sourcelayerName)
                        If fl Is Nothing Then
                            Dim res As MsgBoxResult = MsgBox(StringTable.GetString(4039))
                            Exit Sub

                        ElseIf fl.Name = currentLayer.Name Then
                            Dim res As MsgBoxResult = MsgBox(StringTable.GetString(25299))
                            Exit Sub
                        End If

                        tfc = fl.FeatureClass
                        ' Four prompts are possible: a polygon target with a polyline source edits
                        ' the polyline-to-polygon mode, a polygon target with any other source
                        ' edits the priority, a polyline target with a polyline source edits the
                        ' polyline action, and a polyline target with any other source edits the
                        ' polygon action.
                        If Me.m_isPolygonTarget = True Then

                            Select Case tfc.ShapeType
                                Case esriGeometryType.esriGeometryPolyline

                                    sourcelayerName = SettingsAccess.Settings.Polyline_To_Polygon

                                    newValue = frm.getModalResult(StringTable.GetString(95535), _
                                                                  StringTable.GetString(1117), _
                                                                  sourcelayerName, _
                                                                  tmpEnv, _
                                                                  StringTable.GetString(83568))

                                    ' An empty answer, as from a cancelled prompt, keeps the
                                    ' stored value; the same rule holds for each prompt below.
                                    If Len(newValue) > 0 Then
                                        SettingsAccess.Settings.Polyline_To_Polygon = newValue
                                    End If

                                Case Else

                                    ' Priority is stored as a number and shown as formatted text;
                                    ' the answer is parsed back and narrowed to Short, so a value
                                    ' outside Short range raises an error that the catch reports.
                                    sourcelayerName = ArcObjectHelpers.FormatPriority(CStr(SettingsAccess.Settings.Priority))
                                    newValue = frm.getModalResult(StringTable.GetString(95574), _
                                                                  StringTable.GetString(2020), _
                                                                  sourcelayerName, _
                                                                  tmpEnv, _
                                                                  StringTable.GetString(2051))

                                    If Len(newValue) > 0 Then
                                        SettingsAccess.Settings.Priority = CShort((ArcObjectHelpers.ParsePriority(newValue)))
                                    End If
                            End Select

                        Else

                            Select Case tfc.ShapeType
                                Case esriGeometryType.esriGeometryPolyline
                                    sourcelayerName = SettingsAccess.Settings.Pl_PolylineAction
                                    newValue = frm.getModalResult(StringTable.GetString(95599), _
                                                                  StringTable.GetString(1117), _
                                                                  sourcelayerName, _
                                                                  tmpEnv, _
                                                                  StringTable.GetString(1144))
                                    If Len(newValue) > 0 Then
                                        SettingsAccess.Settings.Pl_PolylineAction = newValue
                                    End If
                                Case Else
                                    sourcelayerName = SettingsAccess.Settings.Pl_PolygonAction
                                    newValue = frm.getModalResult(StringTable.GetString(79309), _
                                                                  StringTable.GetString(1117), _
                                                                  sourcelayerName, _
                                                                  tmpEnv, _
                                                                  StringTable.GetString(79348))
                                    If Len(newValue) > 0 Then
                                        SettingsAccess.Settings.Pl_PolygonAction = newValue
                                    End If
                            End Select

                        End If
                        ' Settings are saved even when the prompt was cancelled and nothing
                        ' changed.
                        SettingsAccess.Settings.Save()

                    ' Source selection offers the current source as the default, or alternative
                    ' table text when none has been chosen yet.
                    Case Is = 83

                        Dim fSource As New ComboPromptWithFlagsForm
                        Dim newValue As String
                        Dim sourcelayerName As String
                        sourcelayerName = SettingsAccess.Settings.Source_Layer
                        If sourcelayerName = StringTable.GetString(24620) Then
                            sourcelayerName = StringTable.GetString(24661)
                        End If

                        newValue = fSource.getModalResult(StringTable.GetString(25272), _
                                                          StringTable.GetString(9579), _
                                                          sourcelayerName, _
                                                          tmpEnv, _
                                                          StringTable.GetString(4030), False, True)

                        ' A non-empty answer is saved only if it names an existing feature layer;
                        ' otherwise the method exits and the old source stays. An empty answer
                        ' resets the source to a fixed table string.
                        If Len(newValue) > 0 Then
                            Dim fl As IFeatureLayer
                            fl = LayerUtilities.GetFeatureLayerByName(newValue)
                            If fl Is Nothing Then
                                Exit Sub
                            End If
                            SettingsAccess.Settings.Source_Layer = newValue
                        Else
                            SettingsAccess.Settings.Source_Layer = StringTable.GetString(4005)
                        End If
                        SettingsAccess.Settings.Save()

                End Select

            Catch ex As Exception

                Dim res As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(106))

            End Try
        End Sub

        ''' <summary>
        ''' Keys are handled on release in OnKeyUp, so nothing happens on press.
        ''' </summary>
        Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

        End Sub

        ''' <summary>
        ''' Runs one copy: validates the source layer, lets the user drag a rectangle, counts source
        ''' features inside it, gathers the stored actions, then calls the copy routine inside a
        ''' single edit operation and refreshes the target's table. Every early exit happens before
        ''' StartOperation, so none of them leaves an operation open.
        ''' </summary>
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

            Dim fMapDoc As IMxDocument = Nothing
            Dim fMap As IMap = Nothing
            Dim fActiveView As IActiveView
            Dim pRubberEnv As IRubberBand
            Dim pEnvelope As IEnvelope
            Dim pEditor As IEditor
            Dim editlayers As IEditLayers
            Dim currentLayer As IFeatureLayer
            Dim fl As IFeatureLayer
            Dim pfeatClass As IFeatureClass
            Dim pidatSet As IFeatureCursor = Nothing
            Dim pSpatialRefactor As ISpatialReference
            Dim invalidArea As IInvalidArea
            Dim isSelectionSuccessful As Boolean
            Dim polylineAction As String
            Dim polygonAction As String
            Dim polyline_to_polygon As String
            Dim distance As String
            Dim buffer_distance As Double
            Dim AddressOver As Boolean
            Dim geodata As IGeoDataset
            Dim mouseCursor As IMouseCursor

            ' Tracks whether StartOperation has run, so the catch aborts only an open operation
            ' and an error after StopOperation does not abort again.
            Dim bOpStarted As Boolean = False
            Try

                pEditor = EditorAccess.GetEditor()
                Dim mxdoc As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication

                fMapDoc = mxdoc.Document
                fMap = fMapDoc.FocusMap
                fActiveView = fMap
                editlayers = CType(pEditor, IEditLayers)

                Dim layerName As String

                'get the sources
                layerName = SettingsAccess.Settings.Source_Layer
                ' Repeats the sentinel and same-name checks from the A key, because the settings
                ' or the current edit layer may have changed since.
                If layerName = StringTable.GetString(24620) Then

                    Dim res As MsgBoxResult = MsgBox(StringTable.GetString(24688))

                    Exit Sub
                End If

                currentLayer = editlayers.CurrentLayer

                'source 
                fl = LayerUtilities.GetFeatureLayerByName(layerName)


                If fl Is Nothing Then
                    Dim res As MsgBoxResult = MsgBox(StringTable.GetString(4039))
                    Exit Sub
                Else
                    If fl.Name = currentLayer.Name Then

                        Dim res As MsgBoxResult = MsgBox(StringTable.GetString(25299))

                        Exit Sub
                    End If
                End If

                'define metod
                pRubberEnv = New RubberEnvelope

                ' TrackNew returns once the user finishes dragging; a Nothing result ends the
                ' method quietly.
                pEnvelope = pRubberEnv.TrackNew(fActiveView.ScreenDisplay, Nothing)

                If pEnvelope Is Nothing Then
                    Exit Sub
                End If
                pfeatClass = fl.FeatureClass
                geodata = pfeatClass

                pSpatialRefactor = geodata.SpatialReference
                ' The rectangle is tagged with the map's spatial reference and then projected into
                ' the source feature class's, so the count and the copy work in source
                ' coordinates.
                pEnvelope.SpatialReference = fMap.SpatialReference

                pEnvelope.Project(pSpatialRefactor)

                'check points selected
                'found some points                    
                Dim numSelectedpoints As Integer
                ' The resulting count is both the gate below and an argument passed on to the copy
                ' routine.
                numSelectedpoints = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pfeatClass, pSpatialRefactor, StringTable.GetString(266))

                ' With zero features found, the method ends without an edit operation or an undo
                ' entry.
                If numSelectedpoints <= 0 Then Exit Sub

                '******************************************
                ' Set Actions that are depent on shape type
                '***********************************************
                polylineAction = SettingsAccess.Settings.Pl_PolylineAction
                polygonAction = SettingsAccess.Settings.Pl_PolygonAction

                polyline_to_polygon = SettingsAccess.Settings.Polyline_To_Polygon
                distance = SettingsAccess.Settings.Priority.ToString

                buffer_distance = SettingsAccess.Settings.Buffer_Distance
                If Me.m_isPolygonTarget = True Then

                    Select Case pfeatClass.ShapeType
                        Case esriGeometryType.esriGeometryPolyline
                            If polyline_to_polygon = StringTable.GetString(9038) Then

                                ' A buffer distance is needed only for a polygon target, a
                                ' polyline source and this particular conversion mode, and a
                                ' stored distance of zero or less triggers a numeric prompt. For
                                ' example, a stored 0 and an answer of 5 copies with 5 and saves
                                ' 5, so the next drag skips the prompt.
                                If buffer_distance <= 0 Then

                                    Dim frm As New NumericPromptForm
                                    Dim nBuffer_Distance As Double = frm.getModalResult(StringTable.GetString(6748), _
                                                                                         CStr(buffer_distance), _
                                                                                         StringTable.GetString(6779), _
                                                                                         False, _
                                                                                       Me.m_promptEnvelope)
                                    If nBuffer_Distance > 0 Then
                                        buffer_distance = nBuffer_Distance
                                        SettingsAccess.Settings.Buffer_Distance = buffer_distance
                                    Else
                                        ' An answer of zero or less cancels the copy before any
                                        ' edit operation starts.
                                        Dim res As MsgBoxResult = MsgBox(StringTable.GetString(6788))
                                        'Error needs to be larger than 0
                                        Exit Sub
                                    End If

                                End If
                            End If

                    End Select

                End If
                'set who is selecting

                AddressOver = SettingsAccess.Settings.AddressOver

                ' Passed to the copy routine so it can record changed areas; invalidating it
                ' afterwards redraws them on the editor's display.
                invalidArea = New InvalidArea
                invalidArea.Display = pEditor.Display


                ' All edits made by the copy routine fall into this one operation, giving a single
                ' undo step named by the table string passed to StopOperation.
                pEditor.StartOperation()
                bOpStarted = True
                mouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
                ' Sets the mouse cursor by numeric id before the copy runs.
                mouseCursor.SetCursor(2)


                ' The copy routine receives the edit target, the source layer name, the projected
                ' envelope, every stored action, the priority as text, the buffer distance, the
                ' application, the AddressOver flag and the feature count.
                isSelectionSuccessful = PolygonEditor.ET_CopySelectedFromLayer(currentLayer, _
                                                                    fl.Name, _
                                                                    invalidArea, _
                                                                    pEnvelope, _
                                                                    polylineAction, _
                                                                    polygonAction, _
                                                                    polyline_to_polygon, _
                                                                    distance, _
                                                                    buffer_distance, _
                                                                    CType(AppContext.MxApplication, AppRef), _
                                                                    AddressOver, _
                                                                    numSelectedpoints)

                'Clean up
                invalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
                ' Closes the operation after the redraw request, then clears the flag so a failure
                ' in the table refresh is reported without aborting a finished operation.
                pEditor.StopOperation(StringTable.GetString(95626))
                bOpStarted = False

                ' Refreshes the target layer's table view so the copied rows appear.
                TableWindowHelper.ET_RefreshTable(currentLayer)
            Catch ex As Exception
                ' Aborting the open operation rolls back partial edits before the error is
                ' reported.
                If bOpStarted Then pEditor.AbortOperation()
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description _
                    & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214), MsgBoxStyle.OkOnly, Nothing)
            Finally
                ' Exit Sub inside Try still runs Finally, so the document and map COM references
                ' are released on every path, early exits included.
                ArcObjectHelpers.ET_ReleaseObject(fMapDoc)
                ArcObjectHelpers.ET_ReleaseObject(fMap)
                ArcObjectHelpers.ET_ReleaseObject(pidatSet)


                pEditor = Nothing
                fActiveView = Nothing
                pEnvelope = Nothing
                pRubberEnv = Nothing
                editlayers = Nothing
                currentLayer = Nothing
                pfeatClass = Nothing
                pSpatialRefactor = Nothing
                invalidArea = Nothing
                mouseCursor = Nothing
                geodata = Nothing

            End Try
        End Sub
        ''' <summary>
        ''' Only stores the latest pixel position for OnKeyUp; nothing is drawn while the mouse
        ''' moves.
        ''' </summary>
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

            Try


                ' new point solutions
                Me.m_mouseX = X
                Me.m_mouseY = Y

            Catch ex As Exception
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description _
                    & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754), MsgBoxStyle.OkOnly, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' The drag is handled entirely inside OnMouseDown by TrackNew, so releasing the button
        ''' needs no work here.
        ''' </summary>
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        End Sub

    End Class

End Namespace
