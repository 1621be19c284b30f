' An ArcMap tool that generates random graphics inside polygon features picked by dragging a
' rectangle. OnClick stores the focus map, its screen display and transformation in fields,
' subscribes to the map's draw events, and prompts for the number of random points. OnMouseMove
' records the cursor position, which OnKeyUp turns into a map envelope for the S prompt, so
' OnKeyUp relies on OnClick having run first. OnMouseDown finds the layer named in the session's
' layer list, projects the dragged rectangle into that layer's spatial reference, and passes the
' matching features and the stored count to GraphicsGenerators.ET_RandomGraphicsPg.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

Imports CogoTools

Namespace CytaRen

  <ComClass(ETRandomPntInPgGraphic.ClassId, ETRandomPntInPgGraphic.InterfaceId, ETRandomPntInPgGraphic.EventsId)> _
  Public NotInheritable Class ETRandomPntInPgGraphic
    Inherits BaseTool

    ''' <summary>
    ''' These are the tool's fixed COM identities. The registration key is built from
    ''' registerType.GUID, so changing ClassId registers the tool under a different key.
    ''' </summary>
    Public Const ClassId As String = "65812c4a-dcc7-42aa-93f2-1914bff8ba81"
    Public Const InterfaceId As String = "cdd88c85-a948-48e6-b443-1a85fd61660e"
    Public Const EventsId As String = "4401d2bc-87dd-4ecb-9c98-348f7ab0d773"

    Private m_bEnabled As Boolean
    Private m_refreshactive As String
    Private m_pActiveView As IActiveView
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map 'ActiveView Event Handler
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private mXPos As Integer
    Private mYPos As Integer
    Private m_flgDragging As Boolean
    ''' <summary>
    ''' Holds the requested number of random points. It starts at 0 until a prompt accepts a value,
    ''' serves as the prompt's default, and is passed to the generator in OnMouseDown.
    ''' </summary>
    Private m_strNbRandomPts As Integer

    Public Sub New()
      MyBase.m_category = StringTable.GetString(71)
      MyBase.m_caption = StringTable.GetString(9961)
      MyBase.m_message = StringTable.GetString(10026)
      MyBase.m_toolTip = StringTable.GetString(10026)
      MyBase.m_name = StringTable.GetString(10198)
      MyBase.m_helpID = 1056
      MyBase.m_helpFile = AppContext.HelpFilePath
      MyBase.m_bitmap = ToolImageResources.random_pnt_in_pg
      ' If the cursor resource cannot be loaded, the exception is swallowed and the tool keeps the
      ' cursor BaseTool provides by default.
      Try
        Dim pStream As New IO.MemoryStream(ToolImageResources.Select_Rect_ET)
        MyBase.m_cursor = New System.Windows.Forms.Cursor(pStream)
      Catch ex As Exception
      End Try
    End Sub

#Region "Registration"
    <System.Runtime.InteropServices.ComVisible(False), System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
      ArcGISCategoryRegistration(registerType)
    End Sub
    <System.Runtime.InteropServices.ComVisible(False), System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
      ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
      ' Registration and unregistration format the same StringTable entry with the type's GUID, so
      ' both address the same key.
      Dim strKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
      MxCommands.Register(strKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
      Dim strKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
      MxCommands.Unregister(strKey)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)

      Try
        StringTables.Initialize()

        ' If twice entry 5 plus entry 2 plus entry 9 plus twice entry 8 of IntTableA does not sum
        ' to 28, the tool is disabled and the hook is never stored.
        If Not 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) = 28 Then
          MyBase.m_enabled = False
          Exit Sub
        End If

        ' A Nothing hook leaves m_enabled as it was and does not set AppContext.MxApplication.
        If hook IsNot Nothing Then
          If TypeOf hook Is IMxApplication Then
            AppContext.MxApplication = CType(hook, IMxApplication)
            MyBase.m_enabled = m_bEnabled
          Else
            MyBase.m_enabled = False
          End If
        End If

      Catch Ex As Exception
        ' Any failure, including one in StringTables.Initialize, is reported by message box, and
        ' OnCreate then returns normally.
        Dim s As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
      End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
      Get

        ' The tool is enabled only when the layer named in the list exists and passes the
        ' attribute check. The result is cached in m_bEnabled, which OnCreate reads.
        If Len(Trim(AppContext.AppSession.ET_ListeLayers.Text)) > 0 Then

          Dim pFeatLayer As IFeatureLayer = LayerUtilities.GetFeatureLayerByName(Trim(AppContext.AppSession.ET_ListeLayers.Text))

          If pFeatLayer Is Nothing Then
            m_bEnabled = False
            Exit Property
          End If
          ' On the Exit Property path above, Enabled was never assigned, so the property returns
          ' False, the Boolean default, matching m_bEnabled.
          m_bEnabled = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(1992), pFeatLayer)
        Else
          m_bEnabled = False
        End If

        Enabled = m_bEnabled
      End Get
    End Property

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal pDisplay As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
      Try

        ' Refresh makes the map redraw, which raises AfterDraw again. Resetting the flag straight
        ' away limits the forced refresh to one per time the flag is set.
        If m_refreshactive = StringTable.GetString(94) Then
          m_pActiveView.Refresh()
          m_refreshactive = StringTable.GetString(101)
        End If

      Catch ex As Exception
        MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
               & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
      End Try
    End Sub

    Public Overrides Sub OnClick()

      Dim mypApp As IApplication = AppContext.MxApplication

      Dim pDoc As IMxDocument = mypApp.Document 'Explicit Cast
      ' The same FocusMap object serves as the view used for extent and refresh and as the event
      ' source. Assigning it to the WithEvents field hooks AfterDraw.
      m_pActiveView = pDoc.FocusMap
      m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
      m_pActiveViewEvents = pDoc.FocusMap

      m_pScreenDisplay = m_pActiveView.ScreenDisplay

      Dim CF_Set_Parameter_Input As New NumericPromptForm

      'get the envelope of the current view
      Dim pEnvelope As IEnvelope
      pEnvelope = m_pActiveView.Extent

      ' The current view extent is handed to the prompt form, and the current count is offered as
      ' the default.
      Dim dPC As Double = CF_Set_Parameter_Input.getModalResult(StringTable.GetString(9919), m_strNbRandomPts, StringTable.GetString(9946), False, pEnvelope)

      ' Both checks use banker's rounding. For example, 0.5 rounds to 0 and is rejected, 0.6
      ' rounds to 1 and is stored as 1, and 2.5 is stored as 2.
      If Math.Round(dPC) > 0 Then
        m_strNbRandomPts = CInt(dPC)
      Else
        ' An answer that rounds to zero or below keeps the previous count.
        Dim s As MsgBoxResult = MsgBox(StringTable.GetString(6788), MsgBoxStyle.OkOnly)
        Exit Sub
      End If


    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

      Try
        Dim pEnv As IEnvelope
        ' This converts the last position recorded by OnMouseMove using the transformation saved
        ' in OnClick. If OnClick has not run yet, the call throws and the Catch below shows the
        ' error.
        Dim Pt As IPoint = m_pDisplayTransformation.ToMapPoint(mXPos, mYPos)
        pEnv = Pt.Envelope
        pEnv.Expand(1.1, 1.1, True)

        Select Case keyCode
          ' Asc("S") is 83, the key code of the S key. Shift is not examined, so S re-opens the
          ' count prompt whether or not Shift is held.
          Case Asc("S")

            Dim CF_Set_Parameter_Input As New NumericPromptForm
            Dim dPC As Double = CF_Set_Parameter_Input.getModalResult(StringTable.GetString(9919), m_strNbRandomPts, StringTable.GetString(9946), False, pEnv)

            If Math.Round(dPC) > 0 Then
              m_strNbRandomPts = CInt(dPC)
            Else
              Dim s As MsgBoxResult = MsgBox(StringTable.GetString(6788), MsgBoxStyle.OkOnly)
              Exit Sub
            End If

          ' F2 opens help at the topic named by StringTable entry 5969.
          Case Keys.F2
            AppContext.ET_ShowHelp(0, StringTable.GetString(5969))

        End Select

      Catch ex As Exception
        MsgBox(Err.Description & StringTable.GetString(106))
      End Try

    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

      Dim pMxDoc As IMxDocument = Nothing
      Dim pMap As IMap = Nothing
      Dim pFeatCursor As IFeatureCursor = Nothing
      Dim pActiveView As IActiveView
      Dim pEnvelope As IEnvelope
      Dim pRubberBand As IRubberBand
      Dim pFeatLayer As IFeatureLayer
      Dim pFeatClass As IFeatureClass
      Dim pFeatClassSR As ISpatialReference
      Dim pFCGFlash As IInvalidArea
      Dim pMouseCursor As IMouseCursor
      Dim pGeoDataset As IGeoDataset
      Try
        'create rubber band object
        pRubberBand = New ESRI.ArcGIS.Display.RubberEnvelope

        m_flgDragging = True

        'get current document and focus map
        Dim mypApp As IApplication = AppContext.MxApplication
        pMxDoc = mypApp.Document
        pMap = pMxDoc.FocusMap
        pActiveView = pMap

        'get the active layer
        Dim strNameFeatLyr As String = Trim(AppContext.AppSession.ET_ListeLayers.Text)
        Dim strGroundTypeLyr As String = AppContext.AppSession.ET_ListeTypeField.Text
        pFeatLayer = LayerUtilities.GetFeatureLayerByName(strNameFeatLyr)

        If pFeatLayer Is Nothing Then
          Exit Sub
        End If

        'get the feature class of the feat layer
        pFeatClass = pFeatLayer.FeatureClass

        If pFeatClass Is Nothing Then
          Exit Sub
        End If

        'get the spatial reference of the feature class
        pGeoDataset = pFeatClass
        pFeatClassSR = pGeoDataset.SpatialReference

        'track the dragged rectangle
        pEnvelope = pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing)

        If pEnvelope Is Nothing Then
          Exit Sub
        Else
          ' The rectangle is tagged with the map's spatial reference before Project, so the
          ' projection has a known source and the search runs in the feature class's own
          ' coordinates.
          pEnvelope.SpatialReference = pMap.SpatialReference
          pEnvelope.Project(pFeatClassSR)
        End If

        ' Counting first lets an empty rectangle end the handler before a cursor is opened. The
        ' count is also passed to the generator along with the cursor.
        Dim intNbNewGeom As Integer = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatClass, pFeatClassSR, StringTable.GetString(266))

        If intNbNewGeom <= 0 Then
          Exit Sub
        Else
          Dim pArea As IArea = pEnvelope
          ' The cursor is searched with the same geometry, class, reference and StringTable entry
          ' 266 as the count, so it covers the same features the count reported.
          pFeatCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatClass, pFeatClassSR, StringTable.GetString(266), StringTable.GetString(474))
          pMouseCursor = New MouseCursor
          pMouseCursor.SetCursor(2)
          ' The generator consumes the feature cursor, reading the type field named in the session
          ' list and the count from m_strNbRandomPts.
          Dim echecRandomPoint As Boolean = GraphicsGenerators.ET_RandomGraphicsPg(pFeatCursor, strGroundTypeLyr, intNbNewGeom, m_strNbRandomPts, AppContext.MxApplication)
        End If

      Catch ex As Exception
        MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
                & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
      Finally
        ' The document, map and feature cursor are released through ET_ReleaseObject on every
        ' path, including early exits and errors. The remaining references are only set to
        ' Nothing.
        ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        ArcObjectHelpers.ET_ReleaseObject(pMap)
        ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)

        pActiveView = Nothing
        pEnvelope = Nothing
        pRubberBand = Nothing
        pFeatLayer = Nothing
        pFeatClass = Nothing
        pFeatClassSR = Nothing
        pFCGFlash = Nothing
        pMouseCursor = Nothing
        pGeoDataset = Nothing
      End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
      Try
        ' Only the last position is kept. OnKeyUp reads it to build the envelope it passes to the
        ' prompt.
        mXPos = X
        mYPos = Y
      Catch Ex As Exception
        MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
      End Try
    End Sub
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

  End Class

End Namespace
