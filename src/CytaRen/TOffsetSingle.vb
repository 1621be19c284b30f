' Provides an ArcMap editing tool that offsets one polyline of the current edit layer, picked by
' dragging a line across it. OnClick caches the focus map's display transformation, which the
' mouse and key handlers need, so it must run before them. OnMouseDown records the first point and
' starts rubber-band feedback, OnMouseMove moves that feedback, and OnMouseUp builds a search line
' from the two points. If exactly one feature is crossed, OnMouseUp runs the offset inside an edit
' operation. Pressing S sets the stored default offset distance, and editor start and stop events
' keep the enabled flag current.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports CogoTools

Namespace CytaRen
''' <summary>
''' Registered as a COM class so ArcMap can create it; BaseTool supplies the caption, bitmap and
''' cursor fields filled in the constructor.
''' </summary>
<ComClass(ETOffsetSingle.ClassId, ETOffsetSingle.InterfaceId, ETOffsetSingle.EventsId)> <ProgId("CytaRen.ETOffsetSingle")> Public NotInheritable Class ETOffsetSingle
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass turns this into the class GUID, and the registration functions below write it under
    ''' the CLSID key.
    ''' </summary>
    Public Const ClassId As String = "0acf9a9c-2ecc-4221-b46c-21ddba93a7eb"
    Public Const InterfaceId As String = "4e843ec7-07ed-4ac9-85ae-f217840a3212"
    Public Const EventsId As String = "e7626b4d-c5af-4437-92cc-563eb69e60bf"
#End Region

    ''' <summary>
    ''' Current ArcMap editor; supplies the edit layer, the display for feedback and the edit
    ''' operation calls.
    ''' </summary>
    Private m_Editor As IEditor
    ''' <summary>
    ''' Backs the Enabled property; set only from the edit-layer check at creation and on editing
    ''' start and stop.
    ''' </summary>
    Private m_enabled As Boolean
    Private m_ActiveView As IActiveView
    ''' <summary>
    ''' Screen-to-map converter cached in OnClick; every mouse and key handler calls ToMapPoint on
    ''' it.
    ''' </summary>
    Private m_Transformation As IDisplayTransformation
    ''' <summary>
    ''' Rubber-band line created on each mouse press and stopped on release.
    ''' </summary>
    Private mNLF As INewLineFeedback
    Private mScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' AfterDraw refreshes only while this holds "Active", then switches it to "Done".
    ''' </summary>
    Private mOffsetMode As String
    ''' <summary>
    ''' True between a mouse press and its release, so OnMouseMove only drags feedback while a line
    ''' is being drawn.
    ''' </summary>
    Private mFirstPtOk As Boolean
    ''' <summary>
    ''' Last cursor position in screen pixels, kept so OnKeyUp can place the distance prompt near
    ''' the pointer.
    ''' </summary>
    Private mCursorX As Int32
    Private mCursorY As Int32
    ''' <summary>
    ''' Press point, later tagged with the map's spatial reference and projected into the edit
    ''' layer's.
    ''' </summary>
    Private mFirstPT As IPoint
    Private mSecondPT As IPoint

    ''' <summary>
    ''' Declared as the concrete Editor class so VB's Handles clauses can bind its OnStartEditing
    ''' and OnStopEditing events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Bound to the focus map in OnClick so AfterDraw fires for that map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map


    Public Sub New()
        MyBase.m_category = "ET-GeoTools"
        MyBase.m_caption = "Offset"
        MyBase.m_message = "Offset"
        MyBase.m_toolTip = "Offset"
        MyBase.m_name = "Offset"
        MyBase.m_helpID = 1031
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.offset_single1

        Try
            ' The cursor comes from embedded resource bytes; if loading fails a message is shown
            ' and construction still completes with m_cursor unset.
            Dim ms_ As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms_)

        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(Err.Description & " Could not find cursor file.")
        End Try
    End Sub

#Region "COM Registration Function(s)"

    <ComRegisterFunction()> <ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> <ComVisible(False)> Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        ' The doubled braces are escapes, so the key reads HKEY_CLASSES_ROOT\CLSID\{guid} with the
        ' type's GUID inside literal braces.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try
            ' Call the License manager to turn off all addins
            Call StringTables.Initialize()
            ' Call the License manager to turn "On" specific addins
            Dim extensionsSumme As Integer
            ' Weighted sum of four table entries, each entry 5 and 8 counted twice.
            extensionsSumme = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            ' Only a sum of exactly 28 lets setup continue; any other value disables the tool and
            ' returns before the hook is stored.
            Select Case extensionsSumme
                Case 28
                    ' Important must also work with Grid
                Case Else
                    MyBase.m_enabled = False
                    Exit Sub
            End Select

            ' With a Nothing hook neither branch runs and MyBase.m_enabled is left as it was.
            If Not hook Is Nothing Then
                Dim app As IMxApplication = TryCast(hook, IMxApplication)
                If Not app Is Nothing Then
                    AppContext.MxApplication = hook

                    m_Editor = EditorAccess.getEditor()
                    m_pEditorEvents = CType(m_Editor, ESRI.ArcGIS.Editor.Editor)

                    ' The tool starts enabled only if editing is already under way and the layer
                    ' check passes; otherwise m_enabled keeps its default False.
                    If m_Editor.EditState = esriEditState.esriStateEditing Then
                        m_enabled = LayerUtilities.IsValidEditLayer("saveedits_etgt") ' for runtime
                    End If
                    MyBase.m_enabled = m_enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If

        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(Err.Description, , "ET-GeoTools")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the class field rather than the base flag, so the editing event handlers decide
    ''' availability.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property

    ''' <summary>
    ''' Re-runs the edit-layer check whenever editing starts; an exception leaves the tool disabled.
    ''' </summary>
    Private Sub SetEditorVars() Handles m_pEditorEvents.OnStartEditing

        Try
            m_enabled = LayerUtilities.IsValidEditLayer("saveedits_etgt") ' for runtime

        Catch ex As Exception
            m_enabled = False
            MsgBox("Error " & CStr(Err.Number) & ": " & Err.Description & " in " & Err.Source & " [Set Editor vars]")
        End Try

    End Sub

    ''' <summary>
    ''' Runs the same check when editing stops; on an exception m_enabled keeps its previous value.
    ''' </summary>
    Private Sub SetEditorMapVars() Handles m_pEditorEvents.OnStopEditing

        Try
            m_enabled = LayerUtilities.IsValidEditLayer("saveedits_etgt") ' for runtime

        Catch ex As Exception
            MsgBox("Error " & CStr(Err.Number) & ": " & Err.Description & " in " & Err.Source & " [Set Editor and Map vars]")
        End Try

    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            ' The mode flips to "Done" right after the refresh, so the redraw it causes does not
            ' trigger another refresh.
            If mOffsetMode = "Active" Then
                m_ActiveView.Refresh()
                mOffsetMode = "Done"
            End If
        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox("Error " & CStr(Err.Number) & ": " & Err.Description & " in " & Err.Source & " [AfterDraw]")
        End Try

    End Sub

    ''' <summary>
    ''' Caches the focus map as active view, its transformation and screen display, and rebinds the
    ''' map events; the mouse and key handlers depend on these being set first.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = pApp.Document
        m_ActiveView = pMxDoc.FocusMap
        m_Transformation = m_ActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pMxDoc.FocusMap
        mScreenDisplay = m_ActiveView.ScreenDisplay
    End Sub

    ''' <summary>
    ''' Returning True reports the right-click as handled, which stops ArcMap's default context
    ''' menu.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Dim retval As Boolean
        retval = True
        Return retval
    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Int32, ByVal shift As Int32)

        Dim OffDist As Double
        Dim retval As Double = Nothing
        Dim offsetForm As New NumericPromptForm
        Try
            Dim pGeo As IEnvelope
            Dim pPoint As IPoint
            ' The prompt envelope is built around the last cursor position from OnMouseMove.
            pPoint = m_Transformation.ToMapPoint(mCursorX, mCursorY)
            pGeo = pPoint.Envelope
            ' Expanded as a ratio of 1.1 and passed to the prompt form.
            pGeo.Expand(1.1, 1.1, True)
            Select Case keyCode
                ' Asc("S") is 83, the key code of the S key whether or not Shift is held.
                Case Asc("S")
                    OffDist = SettingsAccess.Settings.OffDist
                    retval = offsetForm.getModalResult("Offset Distance", OffDist, "Enter a value > 0 for the Offset Distance", False, pGeo)
                    ' Only a positive entry is saved; zero, a negative value or a cancelled prompt
                    ' leaves the stored distance unchanged.
                    If retval > 0 Then
                        SettingsAccess.Settings.OffDist = retval
                        SettingsAccess.Settings.Save()
                    End If

            End Select

        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(Err.Description & ": Error in OnKeyUp occured.")
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Int32, ByVal shift As Int32)
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            mCursorX = X
            mCursorY = Y
            If mFirstPtOk Then
                ' The feedback only follows the pointer after a press has started it.
                mNLF.MoveTo(m_Transformation.ToMapPoint(X, Y))
            End If
        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox("Error " & Err.Number & ": " & Err.Description & " in " & Err.Source & " [OnMouseMove]")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Any button starts a new line; the feedback start and mFirstPT are converted from the same
    ''' screen point but are separate point objects.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            mFirstPtOk = True
            mNLF = New NewLineFeedback
            mNLF.Display = m_Editor.Display
            mNLF.Start(m_Transformation.ToMapPoint(X, Y))
            mFirstPT = m_Transformation.ToMapPoint(X, Y)
        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox("Error " & Err.Number & ": " & Err.Description & " in " & Err.Source & " [OnMouseDown]")
        Finally

        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim YesNo As Boolean
        Dim AllSelected As Boolean
        Dim Collinear As Boolean
        Dim OffDist As Double
        Dim OffOptions As Int16
        ' Cnt marks progress through the steps and is shown in the error message to locate the
        ' failing stage.
        Dim Cnt As Long
        Dim outCursor As IFeatureCursor
        Dim pFC As IFeatureClass
        Dim FClayer As IFeatureLayer
        Dim pDataset As IGeoDataset
        Dim SR As ISpatialReference
        Dim pMap As IMap
        Dim pInvalidArea As IInvalidArea
        Dim mc As IMouseCursor
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument = Nothing
        Dim offsetForm As New NumericPromptForm
        Dim pPointColl As IPointCollection
        Dim pLine As IPolyline
        Dim pEnv As IEnvelope
        Dim pEnvP As IEnvelope
        Dim pEditLayers As IEditLayers
        Dim pSR As ISpatialReference
        Dim OpOpen As Boolean

        pMap = Nothing
        outCursor = Nothing
        Try
            mFirstPtOk = False
            YesNo = ArcObjectHelpers.ET_IsValidCurrEditSession(m_Editor)
            Cnt = 1

            If SettingsAccess.Settings.Extend_Action = "Radius" Then
                AllSelected = True
            Else
                AllSelected = False
            End If
            Cnt = 2

            pApp = AppContext.MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap
            pEditLayers = m_Editor
            FClayer = pEditLayers.CurrentLayer
            pFC = FClayer.FeatureClass
            OffDist = SettingsAccess.Settings.OffDist
            pDataset = FClayer
            SR = pDataset.SpatialReference

            'create search window
            pEnv = mFirstPT.Envelope
            pEnvP = mFirstPT.Envelope
            ' SearchTolerance is in map units, so the prompt envelope is widened around the press
            ' point by that distance.
            pEnv.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)
            'Temporary Graphics cusor
            mNLF.MoveTo(m_Transformation.ToMapPoint(X, Y))

            'end line
            mNLF.Stop()

            'Second Point
            mSecondPT = m_Transformation.ToMapPoint(X, Y)
            Cnt = 21
            pSR = pMap.SpatialReference
            ' Points from the display transformation get the map's spatial reference first, so
            ' Project can convert them into the layer's coordinates for the search and offset.
            mFirstPT.SpatialReference = pSR
            mSecondPT.SpatialReference = pSR
            pEnv.SpatialReference = pSR

            mFirstPT.Project(SR)
            mSecondPT.Project(SR)
            pEnv.Project(SR)
            Cnt = 22

            pPointColl = New Multipoint
            pPointColl.AddPoint(mFirstPT)
            pPointColl.AddPoint(mSecondPT)
            ' The straight line from press to release is the geometry that picks the feature to
            ' offset.
            pLine = ArcObjectHelpers.CreatePolyline(pPointColl)


            Dim LayerC As Long
            LayerC = LayerUtilities.ET_GetFeatureCountByGeometry(pLine, pFC, SR, "Normal")
            ' Exactly one crossed feature is required; none or several both abort with the same
            ' message.
            Select Case LayerC
                Case 1
                Case Else
                    MsgBox("Search Point is too far from any line")
                    Exit Sub
            End Select

            Cnt = 23
            ' With OffParEach set, the distance is asked for on every use; a value of zero or less
            ' aborts, and a valid one becomes the new stored default.
            If SettingsAccess.Settings.OffParEach Then
                OffDist = offsetForm.getModalResult("Offset Distance", OffDist, "Enter a value > 0 for the Offset Distance", False, pEnv)
                If OffDist <= 0 Then
                    MsgBox("Please enter appropriate offset. Exit Operation")
                    Exit Sub
                Else
                    SettingsAccess.Settings.OffDist = OffDist
                    SettingsAccess.Settings.Save()
                End If
            End If
            Cnt = 24

            ' Checked in order, so if several corner options are set, mitre wins over bevel and
            ' bevel over round.
            If SettingsAccess.Settings.OffMit = True Then
                OffOptions = 2
            ElseIf SettingsAccess.Settings.OffBev = True Then
                OffOptions = 4
            ElseIf SettingsAccess.Settings.OffRound = True Then
                OffOptions = 8
            Else
                MsgBox("No corner connection option selected. Open settings with a right cick on the tool and select a connection option.")
                Exit Sub
            End If
            Cnt = 25
            ' Shift holds key flags (1 Shift, 2 Ctrl, 4 Alt); only Shift alone gives 1 and turns
            ' Collinear off, while Shift+Ctrl gives 3 and keeps it on.
            Select Case Shift
                Case 1
                    Collinear = False
                Case Else
                    Collinear = True
            End Select

            Cnt = 3
            outCursor = LayerUtilities.ET_SearchByGeometry(pLine, pFC, SR, "Normal", "NEW")
            mc = New MouseCursor
            mc.SetCursor(2) ' Wait
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = m_Editor.Display

            Cnt = 4
            ' Wrapping the offset in one edit operation makes it a single undo step; OpOpen
            ' records that the operation is open so the catch block aborts only a started
            ' operation.
            m_Editor.StartOperation()
            OpOpen = True
            Cnt = 41
            YesNo = PolylineOperations.ET_OffsetPolyline(pFC, outCursor, mSecondPT, OffOptions, OffDist, Collinear, pInvalidArea, SR, pSR)
            Cnt = 42
            m_Editor.StopOperation("Offset Polyline")
            OpOpen = False
            TableWindowHelper.ET_RefreshTable(FClayer)
            Cnt = 5
            ' Redraws the area gathered during the offset; -2 selects all screen caches.
            pInvalidArea.Invalidate(-2)

        Catch ex As Exception
            MsgBox("Error " & Err.Number & ": " & Err.Description & " in " & Err.Source & vbNewLine & " in Temp Offset_Single Cnt = " & Cnt)
            If OpOpen Then
                m_Editor.AbortOperation()
            End If
        Finally

            ' COM objects from the document, map and cursor are released explicitly; the other
            ' references are only cleared.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(outCursor)
            mc = Nothing
            pEditLayers = Nothing
            FClayer = Nothing
            pDataset = Nothing
            SR = Nothing
            pFC = Nothing
        End Try

    End Sub

End Class
End Namespace
