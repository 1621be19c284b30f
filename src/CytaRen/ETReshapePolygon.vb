Imports CogoTools

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace CytaRen
''' <summary>
''' Sketch tool. Each click adds a snapped vertex to a rubber-band polygon. A double-click ends the
''' sketch and reshapes the single feature in the current edit layer that the sketch's first vertex
''' selects.
''' </summary>
<ComClass(ETReshapePolygon.ClassId, ETReshapePolygon.InterfaceId, ETReshapePolygon.EventsId)> _
<ProgId("CytaRen.ETReshapePolygon")> _
Public NotInheritable Class ETReshapePolygon
    Inherits BaseTool
#Region "COM GUIDs"
    ' These GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "b64d1f21-9d5b-4418-ac3a-7357266004c3"
    Public Const InterfaceId As String = "16d9f273-3f1c-4bec-88af-b31baadbf92c"
    Public Const EventsId As String = "2a1f71f2-c298-421f-8357-021095774de2"
#End Region

#Region " Editor Declarations"
    Private m_editor As IEditor
    Private WithEvents m_pEditorEvents As Editor
#End Region

#Region " MapEvents Declarations"
    Private WithEvents m_pActiveViewEvents As Map
#End Region

#Region "Class Declarations"

    Private m_blnCommandEnabled As Boolean
    Private sRefresh As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private m_iX As Integer
    Private m_iY As Integer
    Private m_bIsDragging As Boolean
    Private m_pFeedback As INewPolygonFeedback
    Private m_pPoint As IPoint
    Private m_pStatusBar As IStatusBar
    Private m_pEnv As IEnvelope
    ''' <summary>
    ''' Number of vertices in the current sketch. It is set to 1 by the first click and reset on
    ''' activation.
    ''' </summary>
    Private m_pointColl As Long
    Private m_pSnapEnvironment As ISnapEnvironment
    ''' <summary>
    ''' Last mouse position after snapping, in map units. Clicks use this point rather than their
    ''' own coordinates, so vertices follow snapping.
    ''' </summary>
    Private m_pLastPoint As IPoint
    ''' <summary>
    ''' True once an agent has been drawn at m_pLastPoint, so the next move knows there is one to
    ''' erase.
    ''' </summary>
    Private m_bMouseMove As Boolean

#End Region

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(93817)
        m_message = StringTable.GetString(93817)
        m_toolTip = StringTable.GetString(94193)
        m_name = StringTable.GetString(94835)
        m_helpID = 1017
        m_helpFile = AppContext.HelpFilePath

        Me.m_bitmap = ToolImageResources.polygon_reshape1
        Dim MS As System.IO.MemoryStream
        ' If the cursor cannot be built from the resource bytes, the tool keeps the default
        ' cursor.
        Try
            MS = New System.IO.MemoryStream(ToolImageResources.CROSS02)
            m_cursor = New Windows.Forms.Cursor(MS)
        Catch ex As Exception
        End Try

    End Sub

    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub


#Region "Default Overrides"

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' Check for Valid License
            StringTables.Initialize()
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                ' If the license is not valid do not enable command
                MyBase.m_enabled = False
                Exit Sub
            End If


            If (hook Is Nothing = False) Then
                If TypeOf hook Is IMxApplication Then
                    ' Get reference to application
                    AppContext.MxApplication = hook
                    ' Set Editor
                    m_editor = EditorAccess.GetEditor()
                    ' Cast to the Editor class so editor events can be received through
                    ' m_pEditorEvents.
                    m_pEditorEvents = CType(m_editor, Editor)
                    ' If no edit session is active at creation, m_blnCommandEnabled keeps its
                    ' default of False.
                    If m_editor.EditState = esriEditState.esriStateEditing Then
                        m_blnCommandEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
                    End If
                    ' snapping
                    m_pLastPoint = New PointClass
                    ' The editor doubles as the snap environment, so sketch vertices snap by the
                    ' editor's snapping settings.
                    m_pSnapEnvironment = m_editor
                Else
                    MyBase.m_enabled = False
                End If
            End If

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

#Region "Interface Overrides"

    '  Interface Functions

    Public Overrides Function Deactivate() As Boolean
        ' This function is called whenever this command’s tool is deactivated. 
        ' For example, if this is a map tool, it would be called when the user 
        ' selects another tool. Return True to indicate a request to remain active. 
        ' Return False to indicate that it is ok to be Deactivated.
        Return True
    End Function

    ''' <summary>
    ''' Returning True marks the right-click as handled.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean

        ' This function is called whenever the user clicks the right mouse button over 
        ' an enabled tool in a toolbar. X and Y are the map coordinates of the location 
        ' the user clicked, in pixel units.  The hook is the containing hook object (might be a toolbar) 
        ' and the argument can be used to determine what the user right clicked on.
        Return True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' This property is supposed to return true if the command should be enabled.  
            ' This will be called whenever the containing toolbar has decided to paint itself.  
            ' For toolbar pushbuttons, the button will be disabled if this property returns false.  
            ' This function will typically examine the state of the environment to determine 
            ' whether it makes sense to enable this object.

            Return m_blnCommandEnabled
        End Get

    End Property

    ''' <summary>
    ''' Rechecks whether the edit layer qualifies and updates Enabled. On error the tool is
    ''' disabled.
    ''' </summary>
    Private Sub ET_GetSketchedData() Handles m_pEditorEvents.OnStartEditing
        Try
            m_blnCommandEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
        Catch ex As Exception
            m_blnCommandEnabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try

    End Sub

    ''' <summary>
    ''' Same check, but an error leaves the previous enabled state unchanged.
    ''' </summary>
    Private Sub ET_GetSketchedData2() Handles m_pEditorEvents.OnStopEditing
        Try
            m_blnCommandEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try

    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Refresh the Active View when requested
            If sRefresh = StringTable.GetString(94) Then
                ' Refresh causes another draw, so the flag is reset here. Without the reset, every
                ' draw would request the next one.
                m_pActiveView.Refresh()
                sRefresh = StringTable.GetString(101)
            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try


    End Sub

    ''' <summary>
    ''' Caches the view and display objects when the tool is chosen. Resetting m_bMouseMove stops
    ''' the first move from trying to erase an agent drawn during an earlier use.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApplication As IApplication
        Dim pDoc As IMxDocument
        pApplication = AppContext.MxApplication
        pDoc = pApplication.Document

        Try
            m_pActiveView = CType(pDoc.FocusMap, IActiveView)
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = CType(pDoc.FocusMap, Map)
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
            m_pStatusBar = pApplication.StatusBar

            m_pointColl = 0
            m_bMouseMove = False

        Catch ex As Exception
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
        End Try

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pInput As New ComboPromptOptionsForm
        Try

            Dim srRes As String, srResult As String, pEnvelope As IEnvelope, pPoint As IPoint

            ' Key events carry no coordinates, so the prompt is placed at the position stored by
            ' the last OnMouseMove.
            pPoint = m_pDisplayTransformation.ToMapPoint(m_iX, m_iY)
            pEnvelope = pPoint.Envelope
            pEnvelope.Expand(1.1, 1.1, True)

            ' Only the A key is handled: it edits the reshape priority used by the next
            ' double-click.
            Select Case keyCode
                Case Keys.A          'a

                    Dim m_priority_new As Short = SettingsAccess.Settings.Reshape_Priority
                    With pInput
                        srRes = ArcObjectHelpers.FormatPriority(m_priority_new)
                        srResult = .getModalResult(StringTable.GetString(93817), StringTable.GetString(2020), srRes, pEnvelope, StringTable.GetString(93848))
                        ' An empty answer keeps the stored priority. Otherwise the answer is
                        ' converted and narrowed to Short.
                        If Len(srResult) > 0 Then
                            m_priority_new = ArcObjectHelpers.ParsePriority(srResult)
                            SettingsAccess.Settings.Reshape_Priority = m_priority_new
                        End If
                        ' Settings are saved whether or not a new value was entered.
                        SettingsAccess.Settings.Save()
                    End With

            End Select
        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(106))
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' The vertex is the snapped point from the last mouse move, not X and Y. The first click
    ''' starts the rubber band and later clicks extend it.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pPoint As IPoint
        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Try
            pPoint = Me.m_pLastPoint
            pPoint = Me.m_pLastPoint
            If m_pFeedback Is Nothing Then

                ' Create the rubber band
                m_pFeedback = New NewPolygonFeedback
                m_pFeedback.Display = Me.m_pScreenDisplay
                ' Start the rubber band at the first mouse click
                m_pFeedback.Start(pPoint)
                m_pointColl = 1

            Else

                ' Otherwise add a vertex to the rubber band
                m_pFeedback.AddPoint(pPoint)
                m_pointColl = m_pointColl + 1

            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
        Finally
        End Try

    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pPoint As IPoint
        m_iX = X
        m_iY = Y
        Dim bResult As Boolean
        Try
            ' invalidate the last point
            If Me.m_bMouseMove = True Then
                ' The agent is drawn by inverting pixels, so drawing it again at the same point
                ' erases it. This removes the marker left by the previous move.
                m_editor.InvertAgent(m_pLastPoint, 0)
            End If
            Me.m_bMouseMove = True
            ' X and Y are also kept in m_iX and m_iY for OnKeyUp.
            m_pLastPoint = m_pDisplayTransformation.ToMapPoint(X, Y)

            ' snap the current mouse point
            bResult = m_pSnapEnvironment.SnapPoint(m_pLastPoint)
            ' invalidate the latest mouse point 
            m_editor.InvertAgent(m_pLastPoint, 0)

            ' While a sketch is open, its trailing edge follows the snapped point.
            If Not m_pFeedback Is Nothing Then
                pPoint = Me.m_pLastPoint
                m_pFeedback.MoveTo(pPoint)
            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443))
        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

    ''' <summary>
    ''' Called after a repaint. Redraws the snap agent and the open sketch onto hDC, then refreshes
    ''' the cached view and screen display.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        ' This function will be called when someone wants you to draw anything 
        ' on your tool.  You must be watchful here to only refresh what you need 
        ' to if possible, but sometimes a total refresh is just fine. 
        ' The hDC corresponds to the type you requested by calling InitDC 
        ' in the constructor.  Adjust the object framework values to take into 
        ' account any pan or zoom operations automatically. 

        Dim pApplication As IApplication
        Dim pDoc As IMxDocument
        pApplication = AppContext.MxApplication
        pDoc = pApplication.Document

        Try
            m_editor.InvertAgent(m_pLastPoint, hDC)

            If m_pFeedback Is Nothing = False Then
                ' Need to refresh the rubber band. The hDC
                ' may or may not be the screen DC, depending
                ' on the export type selected in the ArcView user 
                ' environment dialog.
                m_pFeedback.Refresh(hDC)
            End If

            m_pActiveView = CType(pDoc.FocusMap, IActiveView)
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
        Catch ex As Exception
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
        End Try
    End Sub
#End Region

#End Region
    ''' <summary>
    ''' A double-click ends the sketch and applies it.
    ''' </summary>
    Public Overrides Sub OnDblClick()
        ET_ReshapeFromSketch()
    End Sub

    Private Sub ET_ReshapeFromSketch()


        Dim bReshaped As Boolean
        Dim lSelection As Integer
        Dim pVal As Short
        Dim bOpStarted As Boolean = False

        Dim pEditor As IEditor
        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing

        Dim pFeatureLayer As IFeatureLayer, pFeatureClass As IFeatureClass
        Dim pEditLayer As IEditLayers, pGeoDataset As IGeoDataset

        Dim pSpatialReference As ISpatialReference
        Dim srLayer As String = StringTable.GetString(2122)

        Try
            Dim eB As Boolean
            pEditor = EditorAccess.GetEditor()
            eB = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            ' The priority is read at reshape time, so a change made with the A key applies to the
            ' next reshape.
            pVal = SettingsAccess.Settings.Reshape_Priority

            Dim pApplication As IApplication = AppContext.MxApplication
            pDoc = CType(pApplication.Document, IMxDocument)
            pMap = pDoc.FocusMap
            pEditLayer = CType(pEditor, IEditLayers)
            pFeatureLayer = pEditLayer.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = CType(pFeatureLayer, IGeoDataset)
            pSpatialReference = pGeoDataset.SpatialReference

            If Not m_pFeedback Is Nothing Then
                Dim polygon As IPolygon

                ' Get the current sketch
                polygon = m_pFeedback.Stop

                ' A Nothing result ends without any edit.
                If polygon Is Nothing Then
                    Exit Sub
                End If

                Dim pEnvelope As IInvalidArea

                ' Collects the sketched area so it can be redrawn once the edit is done.
                pEnvelope = New InvalidArea

                pEnvelope.Add(polygon)

                ' The sketch is in map coordinates. Giving it the map's spatial reference first
                ' lets Project convert it into the layer's reference.
                polygon.SpatialReference = pMap.SpatialReference
                polygon.Project(pSpatialReference)

                Dim newPoint As IPoint
                ' The sketch's first vertex decides which feature gets reshaped.
                newPoint = polygon.FromPoint

                lSelection = LayerUtilities.ET_GetFeatureCountByGeometry(newPoint, pFeatureClass, pSpatialReference, StringTable.GetString(266))

                ' Exactly one feature must be hit. For none or several, a message is shown and the
                ' method exits before any edit operation starts.
                If lSelection < 1 Then
                    MsgBox(StringTable.GetString(93988))
                    Exit Sub
                ElseIf lSelection > 1 Then
                    MsgBox(StringTable.GetString(93865))
                    Exit Sub
                End If

                ' Wrapping the reshape in an edit operation makes it a single undoable step, named
                ' by the string passed to StopOperation.
                pEditor.StartOperation()
                bOpStarted = True
                bReshaped = PolygonBuilder.ET_ReshapeLayerPoly(pFeatureLayer, polygon, pVal, pEnvelope, newPoint, AppContext.MxApplication)
                pEditor.StopOperation(StringTable.GetString(94158))
                bOpStarted = False
                TableWindowHelper.ET_RefreshTable(pFeatureLayer)


                ' refresh the area.
                pEnvelope.Display = pEditor.Display
                pEnvelope.Invalidate(esriScreenCache.esriAllScreenCaches)


            End If
        Catch ex As Exception
            If bOpStarted Then pEditor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(2158))
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            pEditLayer = Nothing
            pFeatureLayer = Nothing
            pGeoDataset = Nothing
            pSpatialReference = Nothing
            pFeatureClass = Nothing
            ' Cleared in Finally, so the next click always starts a new sketch, even after an
            ' early exit or an error.
            m_pFeedback = Nothing
        End Try

    End Sub

End Class
End Namespace
