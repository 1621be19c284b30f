Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Display
Imports System.Runtime.InteropServices
Imports CogoTools

Namespace CytaRen
<ComClass(ETSplitVertex.ClassId, ETSplitVertex.InterfaceId, ETSplitVertex.EventsId), _
 ProgId("CytaRen.ETSplitVertex")> _
Public NotInheritable Class ETSplitVertex
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs define the COM class, interface and events. Changing them produces a different
    ''' COM class, so registrations made under the old IDs no longer resolve to this tool.
    ''' </summary>
    Public Const ClassId As String = "ebd4a48f-4056-46e1-88b8-07f946c77937"
    Public Const InterfaceId As String = "b4b4653a-54c3-4f50-93a3-9d88a379793a"
    Public Const EventsId As String = "6d50daf3-f9db-42f8-a57a-bdf3a919c4dc"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The same key string is built for register and unregister, so unregistration removes
        ' exactly what registration added.
        Dim regKey As String = String.Format(et_Resources.ET_RENSTR, registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(et_Resources.ET_RENSTR, registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region
#Region "Private Variables"


    Dim pEditor As IEditor = Nothing

    WithEvents m_pEditorEvents As Editor
    WithEvents m_pActiveViewEvents As Map

    Dim m_ToolState As Boolean
    Dim m_CurrentTool As String
    Dim m_pActiveView As IActiveView
    Dim m_pDisplayTrans As IDisplayTransformation
    Dim m_pScreenDisplay As IScreenDisplay
    Dim m_lCurMouseX As Integer
    Dim m_lCurMouseY As Integer
    Dim m_bMouseMoving As Boolean

#End Region
    Public Sub New()
        MyBase.New()


        ' * The ID Property provides the COM Component Category that the ArcGIS
        '           implementation is registered in when using the ESRI Component Category
        '           Registrar utility
        ' * The Message Property provides the string that will be displayed
        '           on the status bar when the Mouse hovers over the command in ArcGIS
        '           Desktop.
        ' * The ToolTip Property provides the string that will be provided on 
        '           the command's tooltip.
        ' * The Name Property provides a unique identifier string for the command.
        '           This property should uniquely identify your command with respect
        '           to all other commands available in ArcGIS Desktop.
        ' * The HelpFile and HelpID properties provide a mechanism for integrating
        '           your command with the ArcGIS Desktop Help system.  The HelpFile
        '           property specifies the filename of the help file containing the 
        '           help topic for your command.  The HelpID specifies the specific 
        '           topic ID within the HelpFile that is relevant to your command.
        ' * The Bitmap Property provides the image that encapsulates the visual
        '           appearance of the command in the form of an icon or a bitmap.

        MyBase.m_category = et_Resources.ET_GEOTOOLS
        MyBase.m_caption = et_Resources.ET_SPLITVERTICES_CAP
        MyBase.m_message = et_Resources.ET_SPLITVERTICES_MES
        MyBase.m_toolTip = et_Resources.ET_SPLITVERTICES_TIP

        MyBase.m_name = et_Resources.ET_SPLITVERTICES_NAME


        MyBase.m_helpID = 1009
        MyBase.m_helpFile = AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.split_vertex

        ' If the cursor resource cannot be loaded, the tool keeps the default cursor instead of
        ' failing construction.
        Try
            'Also set the cursor when you create the class

            Dim s As New System.IO.MemoryStream(ToolImageResources.sel_new1)  '.cur
            MyBase.m_cursor = New System.Windows.Forms.Cursor(s)

        Catch ex As Exception
            ' Just ignore the cursor assignment
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            StringTables.Initialize()

            ' This value is checked before the hook is stored. When it does not sum to 28,
            ' OnCreate returns with no application or editor captured.
            Dim iCode As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)

            If iCode <> 28 Then MyBase.m_enabled = False : Exit Sub

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)

                    pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(pEditor, Editor)

                    ' The edit status is checked only while an edit session is running. Otherwise
                    ' m_ToolState keeps its current value, which starts as False.
                    Select Case pEditor.EditState
                        Case esriEditState.esriStateEditing
                            m_ToolState = LayerUtilities.IsValidEditLayer(et_Resources.ET_SPLITVERTICES)
                    End Select
                    MyBase.m_enabled = m_ToolState
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch
            MsgBox(Err.Description, vbOKOnly, et_Resources.ET_GEOTOOLS)
        End Try
    End Sub

    ''' <summary>
    ''' The framework reads this property, not m_enabled, so the m_enabled assignments in OnCreate
    ''' do not change what is reported here.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_ToolState
        End Get
    End Property

    ''' <summary>
    ''' Enablement is recomputed on every editor selection change, and when editing starts or
    ''' stops. Any failure disables the tool.
    ''' </summary>
    Private Sub m_pEditorEvents_OnSelectionChanged() Handles m_pEditorEvents.OnSelectionChanged, m_pEditorEvents.OnStartEditing, m_pEditorEvents.OnStopEditing
        'Update the enable state of the command
        Try
            m_ToolState = LayerUtilities.IsValidEditLayer(et_Resources.ET_SPLITVERTICES)
        Catch
            m_ToolState = False

            MsgBox("Error number: " & Err.Number & ". Error description: " & Err.Description & _
                       ". Error source: " & Err.Source & ". Error in part [public_sub_m_pEditorEvents_OnSelectionChanged].", vbOKOnly)
        End Try
    End Sub

    Private Sub ET_ActiveViewEvents_ContentsChanged()
        Try
            m_ToolState = LayerUtilities.IsValidEditLayer(et_Resources.ET_SPLITVERTICES)

        Catch
            MsgBox("Error number: " & Err.Number & ". Error description: " & Err.Description & _
                       ". Error source: " & Err.Source & ". Error in part [ET_ActiveViewEvents_ContentsChanged].", vbOKOnly)
        End Try

    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            Select Case m_CurrentTool
                Case et_Resources.ET_REFRESH
                    m_pActiveView.Refresh()
                    m_CurrentTool = et_Resources.ET_PENDING

            End Select

        Catch
            MsgBox("Error number: " & Err.Number & ". Error description: " & Err.Description & _
                       ". Error source: " & Err.Source & ". Unable to display a Search Tip.", vbOKOnly)
        End Try
    End Sub


    ''' <summary>
    ''' These cached objects are what OnKeyUp and OnMouseMove rely on. Until the tool is clicked
    ''' they are Nothing, and key handling ends in the Catch.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim mxApp As IApplication = AppContext.MxApplication
        Dim pDoc As IMxDocument = CType(mxApp.Document, IMxDocument)
        m_pActiveView = pDoc.FocusMap
        m_pDisplayTrans = m_pActiveView.ScreenDisplay.DisplayTransformation
        ' Assigning the WithEvents field subscribes to the focus map's events. Assigning it again
        ' swaps the subscription to the new map.
        m_pActiveViewEvents = CType(pDoc.FocusMap, Map)
        m_pScreenDisplay = m_pActiveView.ScreenDisplay

    End Sub

    ''' <summary>
    ''' Returning True marks the right-click as handled, so the default context menu is not shown.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim frmPrompt As New NumericPromptForm
        Dim MouseLoc As ESRI.ArcGIS.Geometry.IPoint
        Dim pEnv As IEnvelope

        Try
            ' Locate the mouse cursor in the map
            MouseLoc = m_pDisplayTrans.ToMapPoint(m_lCurMouseX, m_lCurMouseY)

            pEnv = MouseLoc.Envelope
            pEnv.Expand(1.1, 1.1, True)


            ' 83 is the key code for S.
            If keyCode = 83 Then

                Dim dAngle As Double = ArcObjectHelpers.ComputeExtentTolerance(pEnv)

            End If

        Catch
            MsgBox(Err.Description & ".")
        End Try

    End Sub


    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pDoc As IMxDocument = Nothing
        Dim pApp As IApplication
        Dim pFActiveView As IActiveView
        Dim pFEdLayers As IEditLayers
        Dim pFEditor As IEditor
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pFeatCursor As IFeatureCursor = Nothing
        Dim lValue As Integer
        Dim pEnv As IEnvelope
        Dim pGeoDataset As IGeoDataset
        Dim pTargetSpatRef As ISpatialReference
        Dim pFActiveMap As IMap = Nothing
        Dim pCursor As IMouseCursor

        Dim dSearchTol As Double
        Dim bAddressOver As Boolean
        Dim vSplitReturn As Boolean
        Dim pInvalidAreaFeedback As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Dim bOpStarted As Boolean = False
        Try
            'Set a reference to the current editor
            pFEditor = EditorAccess.GetEditor()

            ' The editor's edit layers provide the target layer below, so a feature layer must be
            ' current in the edit session.
            m_bMouseMoving = True
            'Set a reference to the current map document
            pApp = AppContext.MxApplication

            pDoc = pApp.Document
            pFActiveMap = pDoc.FocusMap

            'get the spatial reference for the map
            Dim pTargetMapSR As ISpatialReference
            pTargetMapSR = pFActiveMap.SpatialReference

            pFActiveView = pFActiveMap

            'get the editor layers
            pFEdLayers = pEditor

            dSearchTol = SettingsAccess.Settings.Fuzzy

            ' A Fuzzy setting of zero or less means no user value, so the tolerance falls back to
            ' a computed one.
            If dSearchTol <= 0 Then
                dSearchTol = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFEdLayers.CurrentLayer.FeatureClass)
            End If

            Dim pPoint As IPoint
            pPoint = pFActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            pEnv = pPoint.Envelope
            pEnv.Expand(pDoc.SearchTolerance, pDoc.SearchTolerance, False)


            'reset the reference to the editor layers
            pFEdLayers = pEditor

            'check which is the target layer

            pFeatureLayer = pFEdLayers.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = pFeatureClass
            pTargetSpatRef = pGeoDataset.SpatialReference

            ' Project needs a known source reference. The envelope is built in map coordinates and
            ' then moved into the layer's coordinates, where the count query runs.
            pEnv.SpatialReference = pTargetMapSR
            'Convert pixels to map units
            dSearchTol = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pPoint, dSearchTol, pTargetSpatRef, pTargetMapSR)

            'project the envelope to the spatial reference of the target layer
            pEnv.Project(pTargetSpatRef)
            lValue = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatureClass, pTargetSpatRef, et_Config.SplitError3)

            ' Exactly one feature must be hit. Zero or several features abort with a beep before
            ' any edit operation starts, so nothing is left to undo.
            If lValue <> 1 Then
                Beep()
                Exit Sub
            End If

            ' The point is projected the same way as the envelope, so the split location and the
            ' search area share the layer's coordinates.
            pPoint.SpatialReference = pTargetMapSR
            pPoint.Project(pTargetSpatRef)

            pInvalidAreaFeedback = New InvalidArea
            pInvalidAreaFeedback.Display = pEditor.Display
            bAddressOver = SettingsAccess.Settings.AddressOver
            ' Edits made between StartOperation and StopOperation form a single undoable
            ' operation, named by the string passed to StopOperation.
            pEditor.StartOperation()
            bOpStarted = True
            pFeatCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatureClass, pTargetSpatRef, et_Config.SplitError3, vbNullString)

            pCursor = New MouseCursor
            pCursor.SetCursor(2)

            ' dSearchTol is already in map units at this point, converted from pixels above.
            vSplitReturn = PolylineSplitter.ET_SplitInPoint2(pFeatureLayer, pFeatCursor, pPoint, pInvalidAreaFeedback, et_Resources.SPLIT_LINE_AT_VERTEX, dSearchTol, pTargetSpatRef, pTargetMapSR, Nothing, AppContext.MxApplication, bAddressOver, 0)

            ' -2 is esriAllScreenCaches, so every screen cache is redrawn over the area the split
            ' touched.
            pInvalidAreaFeedback.Invalidate(-2)

            pEditor.StopOperation(et_Resources.ET_SPLITVERTICES_STOP)
            bOpStarted = False

            ' The split changes feature rows, so an open attribute table for the layer is
            ' refreshed.
            TableWindowHelper.ET_RefreshTable(pFeatureLayer)

        Catch
            If bOpStarted Then pEditor.AbortOperation()
            MsgBox("Error number: " & Err.Number & ". Error description: " & Err.Description & _
                       ". Error source: " & Err.Source & ". Error in part [public_sub_oncancel].", vbOKOnly)
        Finally
            ' This Finally block also runs after the early Exit Sub, so the COM references are
            ' released on every path. On that path pFeatCursor is still Nothing.
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
            ArcObjectHelpers.ET_ReleaseObject(pFActiveMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)

        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            ' Key events carry no coordinates, so the last mouse position is kept for OnKeyUp.
            m_lCurMouseX = X
            m_lCurMouseY = Y

        Catch ex As Exception
            MsgBox("Error number: " & Err.Number & ". Error description: " & Err.Description & _
                       ". Error source: " & Err.Source & ". Error in part [public_sub_onmousemove].", vbOKOnly)
        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
End Namespace
