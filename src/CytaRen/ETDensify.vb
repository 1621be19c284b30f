' An ArcMap tool that densifies features of the current edit layer inside a rectangle the user
' drags. Availability is worked out from the editor's state and the edit layer's validity, and is
' re-checked each time editing starts. OnClick caches the focus map's view and display
' transformation, and OnMouseMove keeps the last pointer position. OnKeyUp needs both of these to
' position the settings dialog when S is pressed. OnMouseDown tracks the rectangle, may prompt for
' the two tolerances, selects the features under it, and wraps the densify call in one editor
' operation that is aborted on error.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports CogoTools

Namespace CytaRen
    ''' <summary>
    ''' The three GUID constants below feed this attribute, so changing any of them gives ArcMap a
    ''' different COM identity and orphans existing registrations and toolbar placements.
    ''' </summary>
    <ComClass(ETDensify.ClassId, ETDensify.InterfaceId, ETDensify.EventsId)> _
    Public NotInheritable Class ETDensify
        Inherits BaseTool
#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Runs when the assembly is registered for COM and adds the class to the ArcMap command
        ''' category, so the tool appears in the Customize dialog.
        ''' </summary>
        <ComRegisterFunction(), ComVisibleAttribute(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)

        End Sub

        ''' <summary>
        ''' Mirror of RegisterFunction; removes the category entry when the assembly is
        ''' unregistered.
        ''' </summary>
        <ComUnregisterFunction(), ComVisibleAttribute(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType)

        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' Doubled braces are literal braces, so for ClassId this builds
            ' HKEY_CLASSES_ROOT\CLSID\{5b89afee-7ae0-4ed6-b269-f34ed40acdfd}.
            Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(sKey)
        End Sub

        ''' <summary>
        ''' Builds the same key as ArcGISCategoryRegistration so the unregister targets exactly the
        ''' entry that was added.
        ''' </summary>
        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(sKey)
        End Sub

#End Region

        Public Const ClassId As String = "5b89afee-7ae0-4ed6-b269-f34ed40acdfd"
        Public Const InterfaceId As String = "669005ac-5e75-44a4-9efd-bbb39ed1e2f7"
        Public Const EventsId As String = "12968992-849c-4a81-b4f0-df34ee22754a"

        ''' <summary>
        ''' Editor obtained in OnCreate; OnMouseDown declares its own local of the same name, so
        ''' this field is not touched there.
        ''' </summary>
        Private pEditor As IEditor

        ''' <summary>
        ''' Assigning the editor to this WithEvents field in OnCreate is what connects the
        ''' OnStartEditing handler below.
        ''' </summary>
        Private WithEvents m_pEditorEvents As Editor
        Private WithEvents m_pActiveViewEvents As Map

        ''' <summary>
        ''' Backing value for the Enabled property; starts False and is updated only by edit-layer
        ''' checks.
        ''' </summary>
        Private bEnabled As Boolean
        ''' <summary>
        ''' Guards pActiveView_AfterDraw so its refresh happens once per "SelectDir" request.
        ''' </summary>
        Private sCheck As String


        Private pActiveView As IActiveView

        ''' <summary>
        ''' Set in OnClick; OnKeyUp uses it to turn the stored pixel position into map coordinates.
        ''' </summary>
        Private pDisplayTransformation As IDisplayTransformation

        Private pDisplay As IScreenDisplay
        ''' <summary>
        ''' Last pointer position in device pixels, written by OnMouseMove and read by OnKeyUp.
        ''' </summary>
        Private pX As Integer
        Private pY As Integer
        ''' <summary>
        ''' True only while the rubber-band rectangle is being tracked in OnMouseDown.
        ''' </summary>
        Private MouseDown As Boolean

        Public Sub New()
            MyBase.m_category = "ET GeoWizards"
            MyBase.m_caption = "ET Densify"
            MyBase.m_message = "ET Densify"
            MyBase.m_toolTip = "ET Densify"
            MyBase.m_name = "ET_Densify"  'unique id string required

            ' Help file and topic ID let ArcMap open context help for this tool.
            MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath

            MyBase.m_helpID = 1010

            'set bitmap for toolbar
            MyBase.m_bitmap = ToolImageResources.densify7

            ' If the cursor resource cannot be read, the exception is swallowed and the tool keeps
            ' the default cursor.
            Try
                Dim cursorStream As MemoryStream
                cursorStream = New MemoryStream(ToolImageResources.Select_Rect_ET)
                m_cursor = New System.Windows.Forms.Cursor(cursorStream)
            Catch ex As Exception

            End Try

        End Sub

#Region "Overridden Class Methods"

        ''' <summary>
        ''' Occurs when this command is created
        ''' </summary>
        ''' <param name="hook">Instance of the application</param>
        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                StringTables.Initialize()

                Dim intCheck As Integer

                ' Sums entries 5, 2, 9 and 8 of the initialized integer table, doubling entries 5
                ' and 8.
                intCheck = 2 * StringTables.IntTableA(5) _
                  + StringTables.IntTableA(2) _
                  + StringTables.IntTableA(9) _
                  + 2 * StringTables.IntTableA(8)

                ' On a mismatch the method returns before the hook is stored or the editor is
                ' wired, so bEnabled stays False and the tool stays disabled.
                If intCheck <> 28 Then
                    'disable the command
                    MyBase.m_enabled = False

                    Exit Sub
                End If

                ' A hook that is not an IMxApplication, such as one from another host, leaves the
                ' tool disabled.
                If Not hook Is Nothing Then
                    Dim hookHelper As IMxApplication = TryCast(hook, IMxApplication)

                    If hookHelper Is Nothing Then
                        MyBase.m_enabled = False
                    Else
                        'set the hook
                        CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)

                        'Get the IEditor
                        pEditor = EditorAccess.GetEditor()

                        ' From here on, every start of an edit session re-runs the edit-layer
                        ' check.
                        m_pEditorEvents = pEditor

                        ' If editing is not yet active, bEnabled keeps its initial False until
                        ' OnStartEditing fires.
                        If pEditor.EditState = esriEditState.esriStateEditing Then
                            bEnabled = LayerUtilities.IsValidEditLayer("ET_Advanced")
                        End If

                        MyBase.m_enabled = bEnabled

                    End If

                End If
            Catch ex As Exception
                MsgBox(Err.Description, MsgBoxStyle.ApplicationModal, "ET GeoWizards")

            Finally

            End Try

        End Sub

        ''' <summary>
        ''' ArcMap polls this; it returns bEnabled, so availability follows the latest edit-layer
        ''' check rather than MyBase.m_enabled.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Return bEnabled
            End Get
        End Property

        ''' <summary>
        ''' Despite its name, this handler is attached to OnStartEditing, so the check runs when a
        ''' session starts.
        ''' </summary>
        Private Sub m_editEvents_OnCurrentEditLayerChanged() Handles m_pEditorEvents.OnStartEditing
            Try

                bEnabled = LayerUtilities.IsValidEditLayer("ET_Advanced")

            Catch ex As Exception
                ' Any failure in the check disables the tool before the error is shown.
                bEnabled = False
                MsgBox("Error: " & Err.Number & " Description: " & Err.Description & " Source: " & Err.Source & " in Sub m_editEvents_OnCurrentEditLayerChanged()")

            Finally

            End Try
        End Sub

        Private Sub pActiveView_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As esriViewDrawPhase)
            Try


                ' Refresh causes another draw, so the flag is reset straight after to keep the
                ' refresh from repeating on every draw.
                If sCheck = "SelectDir" Then
                    pActiveView.Refresh()
                    sCheck = "DoNothing"

                End If
            Catch ex As Exception
                MsgBox("Error: " & Err.Number & " Description: " & Err.Description & " Source: " & Err.Source & " in Sub pActiveView_AfterDraw()")
            Finally

            End Try

        End Sub
        ''' <summary>
        ''' Repeats the same edit-layer check as the OnStartEditing handler.
        ''' </summary>
        Private Sub m_ETDensify_Restart()
            Try
                bEnabled = LayerUtilities.IsValidEditLayer("ET_Advanced")


            Catch ex As Exception
                MsgBox("Error: " & Err.Number & " Description: " & Err.Description & " Source: " & Err.Source & " in Sub m_ETDensify_Restart()")
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Caches the focus map's view, display and transformation. It must run before OnKeyUp,
        ''' which otherwise hits a null transformation and only shows the error message.
        ''' </summary>
        Public Overrides Sub OnClick()
            Dim pApp As IApplication
            Dim pMxDoc As IMxDocument

            pApp = CogoTools.AppContext.MxApplication
            pMxDoc = pApp.Document
            pActiveView = pMxDoc.FocusMap
            pDisplayTransformation = pActiveView.ScreenDisplay.DisplayTransformation
            ' Assigning the focus map to a WithEvents field subscribes this tool to that map's
            ' view events.
            m_pActiveViewEvents = pMxDoc.FocusMap

            pDisplay = pActiveView.ScreenDisplay


        End Sub


        ''' <summary>
        ''' Lets the user change the stored tolerances by pressing S without dragging a rectangle;
        ''' no edit is made.
        ''' </summary>
        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
            Try

                Dim pPoint As IPoint
                Dim pEnv As IEnvelope

                ' Converts the last OnMouseMove pixel position to a map point; its envelope is
                ' what the dialog receives.
                pPoint = pDisplayTransformation.ToMapPoint(pX, pY)
                pEnv = pPoint.Envelope
                ' With asRatio True, the envelope is scaled about its centre by a factor of 1.1 in
                ' each direction.
                pEnv.Expand(1.1, 1.1, True)

                Select Case keyCode

                    Case Keys.S

                        Dim frmResults As InputDialog2

                        Dim dblDensifyTolerance1 As Double
                        Dim dblDensifyTolerance2 As Double

                        frmResults = New InputDialog2

                        dblDensifyTolerance1 = SettingsAccess.Settings.DenTol1
                        dblDensifyTolerance2 = SettingsAccess.Settings.DenTol2

                        ' The dialog returns one string whose fields are separated by
                        ' ETFieldDelimiter; field 0 is the first tolerance and field 1 the second.
                        Dim strFilter As String = frmResults.getModalResult("ET Densify", CStr(dblDensifyTolerance1), CStr(dblDensifyTolerance2), ET_UnitsIDArray0, ET_VertexLocation0, ET_TrueArray, ET_TrueArray, False, False, pEnv)


                        ' A non-numeric field shows the type error and returns before anything is
                        ' saved. Fewer than two fields makes the index throw, and the Catch
                        ' reports it instead.
                        If IsNumeric(Split(strFilter, ETFieldDelimiter)(0)) = True Then
                            dblDensifyTolerance1 = CDbl(Split(strFilter, ETFieldDelimiter)(0))
                        Else
                            Dim lStr As MsgBoxResult
                            lStr = MsgBox(ET_TypeErrorTxt, MsgBoxStyle.OkOnly, Nothing)
                            Exit Sub
                        End If

                        If IsNumeric(Split(strFilter, ETFieldDelimiter)(1)) = True Then
                            dblDensifyTolerance2 = CDbl(Split(strFilter, ETFieldDelimiter)(1))
                        Else
                            Dim lStr As MsgBoxResult
                            lStr = MsgBox(ET_TypeErrorTxt, MsgBoxStyle.OkOnly, Nothing)
                            Exit Sub
                        End If



                        ' The first tolerance must be above zero and the second may be zero: 2.5
                        ' and 0 are accepted, while 0 and 2 are rejected with ET_PositiveValueTxt.
                        If dblDensifyTolerance1 <= 0 Or dblDensifyTolerance2 < 0 Then
                            Dim lStr As MsgBoxResult
                            lStr = MsgBox(ET_PositiveValueTxt, MsgBoxStyle.OkOnly, Nothing)
                            Exit Sub
                        Else



                            'store densification parameters in the settings
                            SettingsAccess.Settings.DenTol1 = dblDensifyTolerance1
                            ' Both values are written before Save, so the next OnMouseDown and the
                            ' next prompt start from them.
                            SettingsAccess.Settings.DenTol2 = dblDensifyTolerance2


                            'save settings (in User.config)
                            SettingsAccess.Settings.Save()

                        End If


                End Select
            Catch ex As Exception
                MsgBox(Err.Description & Chr(13) & Chr(10) & " in Sub OnKeyUp()")

            End Try
        End Sub
        ''' <summary>
        ''' Occurs when a key is pressed
        ''' </summary>
        ''' <param name="keyCode"></param>
        ''' <param name="shift"></param>
        ''' <remarks></remarks>
        Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
        End Sub


        ''' <summary>
        ''' Performs the densification. The steps are: track a rectangle, optionally prompt for
        ''' tolerances, project the rectangle into the layer's reference, select features, then
        ''' densify inside one editor operation that can be undone.
        ''' </summary>
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Dim pMxDoc As IMxDocument = Nothing
            Dim pMap As IMap = Nothing
            Dim pCursor As IFeatureCursor = Nothing
            Dim pEditor As IEditor
            Dim pActiveView As IActiveView
            Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
            Dim pRubberEnv As IRubberBand
            Dim pEditLayers As IEditLayers
            Dim pFeatureLayer As IFeatureLayer
            Dim pIn As IFeatureClass
            Dim pSpRef As ISpatialReference
            Dim pInvalDisplay As ESRI.ArcGIS.Geodatabase.IInvalidArea
            Dim pMouseCursor As IMouseCursor
            Dim pGDS As IGeoDataset
            Dim bOpStarted As Boolean = False
            Try

                Dim bBoolean As Boolean
                Dim bSubProcess As Boolean

                Dim dblDensifyTolerance1 As Double
                Dim dblDensifyTolerance2 As Double


                ' This local shadows the pEditor field, and pActiveView below likewise shadows its
                ' field, so neither field changes here.
                pEditor = EditorAccess.GetEditor()

                MouseDown = True

                bSubProcess = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

                Dim pApp As IApplication
                Dim pMapSpRef As ISpatialReference
                Dim pId As Integer

                pApp = CogoTools.AppContext.MxApplication
                pMxDoc = pApp.Document
                pMap = pMxDoc.FocusMap
                pMapSpRef = pMap.SpatialReference
                pActiveView = pMap

                pEditLayers = pEditor


                ' TrackNew blocks until the drag ends and returns the rectangle in map
                ' coordinates.
                pRubberEnv = New RubberEnvelopeClass
                pEnv = pRubberEnv.TrackNew(pActiveView.ScreenDisplay, Nothing)
                MouseDown = False
                ' A cancelled drag jumps to errHandler, which exits; the Finally block still
                ' releases the COM objects.
                If pEnv Is Nothing Then GoTo errHandler


                ' The current edit layer's feature class is the one densified, whatever layer lies
                ' under the rectangle.
                pFeatureLayer = pEditLayers.CurrentLayer
                pIn = pFeatureLayer.FeatureClass

                dblDensifyTolerance1 = SettingsAccess.Settings.DenTol1
                dblDensifyTolerance2 = SettingsAccess.Settings.DenTol2

                ' When GenParEach is False, the saved tolerances are used without asking.
                If SettingsAccess.Settings.GenParEach = True Then


                    Dim frmResults As InputDialog2

                    frmResults = New InputDialog2

                    ' Same parsing and validation as OnKeyUp. Any rejection exits before an edit
                    ' operation is started, so nothing needs aborting.
                    Dim strFilter As String = frmResults.getModalResult("ET Densify", CStr(dblDensifyTolerance1), CStr(dblDensifyTolerance2), ET_UnitsIDArray0, ET_VertexLocation0, ET_TrueArray, ET_TrueArray, False, False, pEnv)


                    If IsNumeric(Split(strFilter, ETFieldDelimiter)(0)) = True Then
                        dblDensifyTolerance1 = CDbl(Split(strFilter, ETFieldDelimiter)(0))
                    Else
                        Dim lStr As MsgBoxResult
                        lStr = MsgBox(ET_TypeErrorTxt, MsgBoxStyle.OkOnly, Nothing)
                        Exit Sub
                    End If

                    If IsNumeric(Split(strFilter, ETFieldDelimiter)(1)) = True Then
                        dblDensifyTolerance2 = CDbl(Split(strFilter, ETFieldDelimiter)(1))
                    Else
                        Dim lStr As MsgBoxResult
                        lStr = MsgBox(ET_TypeErrorTxt, MsgBoxStyle.OkOnly, Nothing)
                        Exit Sub
                    End If

                    If dblDensifyTolerance1 <= 0 Or dblDensifyTolerance2 < 0 Then
                        Dim lStr As MsgBoxResult
                        lStr = MsgBox(ET_PositiveValueTxt, MsgBoxStyle.OkOnly, Nothing)
                        Exit Sub
                    Else

                        'store densification parameters in the settings
                        SettingsAccess.Settings.DenTol1 = dblDensifyTolerance1
                        SettingsAccess.Settings.DenTol2 = dblDensifyTolerance2

                        'save settings (in User.config)
                        SettingsAccess.Settings.Save()

                    End If
                End If

                pGDS = pIn
                pSpRef = pGDS.SpatialReference


                ' The tracked envelope carries no reference, so the map's reference is attached
                ' first; Project needs a known source before converting into the feature class's
                ' reference.
                pEnv.SpatialReference = pMapSpRef

                pEnv.Project(pSpRef)

                ' The count found within the rectangle, using mzSelectionBuffer, is later handed
                ' to ET_Densify. A count of zero or less ends the method before any edit
                ' operation.
                pId = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pIn, pSpRef, mzSelectionBuffer)

                If pId <= 0 Then Exit Sub

                Dim pArea As ESRI.ArcGIS.Geometry.IArea
                pArea = pEnv

                ' Collects the screen area that has to be redrawn; it is filled during ET_Densify
                ' and invalidated afterwards.
                pInvalDisplay = New InvalidAreaClass
                pInvalDisplay.Display = pEditor.Display

                ' In ArcObjects a Shift value of 1 means the Shift key alone was held.
                If Shift = 1 Then
                    bBoolean = True
                Else
                    bBoolean = False
                End If

                ' Uses the same buffer as the count above, so the cursor covers the features that
                ' were counted.
                pCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pIn, pSpRef, mzSelectionBuffer, mzOID)


                ' bOpStarted records that an operation is open, so the Catch aborts only an
                ' operation this method started.
                pEditor.StartOperation()
                bOpStarted = True


                pMouseCursor = New MouseCursorClass
                pMouseCursor.SetCursor(2)


                ' Its Boolean result overwrites the Shift-based flag set just above.
                bBoolean = PolylineOperations.ET_Densify(pCursor, mzLayerName, dblDensifyTolerance1, dblDensifyTolerance2, _
                            pSpRef, pMapSpRef, pId, pInvalDisplay, CogoTools.AppContext.MxApplication)


                ' Redraws every screen cache over the collected area so the densified geometry
                ' appears at once.
                pInvalDisplay.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

                ' ET_Densification is the name shown for this step in the editor's undo history.
                pEditor.StopOperation(ET_Densification)
                bOpStarted = False

                ' Refreshes any open attribute table of the layer so it reflects the edited
                ' features.
                TableWindowHelper.ET_RefreshTable(pFeatureLayer)

                GoTo NoError
' Reached only by the GoTo after a cancelled drag; the GoTo NoError above skips it on success.
errHandler:
                Exit Sub

NoError:
            Catch ex As Exception
                ' Aborting rolls back any partial edits from ET_Densify so the edit session is not
                ' left with an open operation.
                If bOpStarted Then pEditor.AbortOperation()
                MsgBox("Error: " & Err.Number & " Description: " & Err.Description & " Source: " & Err.Source & " in Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)")

            Finally
                ' Runs on every exit path, including Exit Sub and GoTo; the COM references to the
                ' document, map and feature cursor are released explicitly.
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                ArcObjectHelpers.ET_ReleaseObject(pMap)
                ArcObjectHelpers.ET_ReleaseObject(pCursor)
                pEditor = Nothing
                pActiveView = Nothing
                pEnv = Nothing
                pRubberEnv = Nothing
                pEditLayers = Nothing
                pFeatureLayer = Nothing
                pIn = Nothing
                pSpRef = Nothing
                pInvalDisplay = Nothing
                pMouseCursor = Nothing
                pGDS = Nothing

            End Try
        End Sub
        ''' <summary>
        ''' Only stores the pointer position for OnKeyUp; nothing is drawn.
        ''' </summary>
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Try
                pX = X
                pY = Y
            Catch ex As Exception

                MsgBox("Error: " & Err.Number & " Description: " & Err.Description & " Source: " & Err.Source & " in Sub OnMouseMove")
            End Try

        End Sub


        ''' <summary>
        ''' The drag is fully handled by TrackNew inside OnMouseDown, so nothing happens on release.
        ''' </summary>
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        End Sub

#End Region


    End Class

End Namespace
