' Registers an ArcMap tool that draws bounding-rectangle graphics for features picked by dragging
' a box over the map. The tool works on the layer named in the session's layer selector and passes
' the session's field selector text on to the graphics generator. It is enabled only while that
' layer exists and passes a geometry check. OnClick caches the focus map's display objects and
' subscribes to its AfterDraw event. Each mouse press then tracks a rubber envelope, projects it,
' counts and searches the features inside it, and hands the cursor to the generator.
Imports System.Runtime.InteropServices
Imports System.IO
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.EditorExt

Imports ETGTCommonApp
Imports CogoTools

Namespace CytaRen

<ComClass(ETBoundingRectangleGraphics.ClassId, ETBoundingRectangleGraphics.InterfaceId, ETBoundingRectangleGraphics.EventsId), _
  ProgId("CytaRen.ETBoundingRectangleGraphics")> _
Public NotInheritable Class ETBoundingRectangleGraphics
  Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
  ''' <summary>
  ''' These three GUIDs tie the COM class, interface and events to the ComClass attribute, so
  ''' changing any of them changes the registered identity of the tool.
  ''' </summary>
  Public Const ClassId As String = "c6463637-a621-4c56-9e26-f68229fe8c04"
  Public Const InterfaceId As String = "44b30ec2-d01b-4ad5-bf05-eec531f345d4"
  Public Const EventsId As String = "2b3cfc56-fc4f-4650-9822-50414ded1587"
#End Region

#Region "COM Registration Function(s)"
  <ComRegisterFunction(), ComVisibleAttribute(False)> _
  Public Shared Sub RegisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryRegistration(registerType)
  End Sub
  <ComUnregisterFunction(), ComVisibleAttribute(False)> _
  Public Shared Sub UnregisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryUnregistration(registerType)
  End Sub

  ''' <summary>
  ''' Formats a string-table pattern with the type's GUID to build the key added to the MxCommands
  ''' category; unregistration below must build the identical key to remove it.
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
  ''' <summary>
  ''' Written by Enabled on each evaluation; OnCreate copies whatever value it last held into
  ''' m_enabled, which is False before Enabled has run.
  ''' </summary>
  Private bHasSelectedFeatures As Boolean
  Private bFlag As String
  Private pActiveView As IActiveView
  ''' <summary>
  ''' Declared WithEvents so that assigning a map in OnClick subscribes AfterDraw, and assigning a
  ''' different map moves the subscription.
  ''' </summary>
  Private WithEvents m_pActiveViewEvents As Map
  Private pDispTran As ESRI.ArcGIS.Display.IDisplayTransformation
  Private pScreenDisp As ESRI.ArcGIS.Display.IScreenDisplay
  Private cX As Integer
  Private cY As Integer
  Private Is_dashing_HT As Boolean

  Public Sub New()

    MyBase.m_category = StringTable.GetString(71)
    MyBase.m_caption = StringTable.GetString(6392)
    MyBase.m_message = StringTable.GetString(6473)
    MyBase.m_toolTip = StringTable.GetString(6473)
    MyBase.m_name = StringTable.GetString(6693)
    MyBase.m_helpID = 1056

    MyBase.m_helpFile = AppContext.HelpFilePath  'your native language chm file
    MyBase.m_bitmap = ToolImageResources.b_rect_g1


    ' If the cursor resource cannot be read, the error is swallowed and the tool keeps the base
    ' class cursor.
    Try
      Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
      m_cursor = New System.Windows.Forms.Cursor(ms)
    Catch ex As Exception
    End Try

  End Sub

  'Overriden Class Methods

  Public Overrides Sub OnCreate(ByVal hook As Object)
    Try
      StringTables.Initialize()
      ' Unless this weighted sum of integer-table entries equals 28, the tool stays disabled and
      ' OnCreate returns before looking at the hook.
      If StringTables.IntTableA(2) + StringTables.IntTableA(5) * 2 + StringTables.IntTableA(8) * 2 + StringTables.IntTableA(9) <> 28 Then
        MyBase.m_enabled = False
        Exit Sub
      End If

      If Not hook Is Nothing Then

        If TypeOf hook Is IMxApplication Then
          AppContext.MxApplication = CType(hook, IMxApplication)
          ' Only an IMxApplication hook is stored; a Nothing hook leaves m_enabled unchanged.
          MyBase.m_enabled = bHasSelectedFeatures
        Else
          MyBase.m_enabled = False
        End If
      End If

    Catch ex As Exception
      MsgBox(Err.Description, , StringTable.GetString(71))
    End Try
  End Sub


  Public Overrides ReadOnly Property Enabled() As Boolean
    Get

      ' An empty or blank layer selector disables the tool without any layer lookup.
      If Len(Trim(AppContext.AppSession.LayerSelector.Text)) > 0 Then
        Dim plds As IFeatureLayer = LayerUtilities.GetFeatureLayerByName(Trim(AppContext.AppSession.LayerSelector.Text))
        If plds Is Nothing Then
          bHasSelectedFeatures = False
          ' Exit Property leaves the Get with Boolean's default, so a layer name that resolves to
          ' no layer also reports False.
          Exit Property
        End If
        bHasSelectedFeatures = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(4483), plds)

      Else
        bHasSelectedFeatures = False
      End If
      Return bHasSelectedFeatures

    End Get
  End Property

  Private Sub m_pActiveViewEvents_AfterDraw(ByVal pDisp As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
    Try
      ' Refreshes the view once when bFlag equals the first string-table value, then sets bFlag to
      ' another value so later draws skip the refresh until bFlag is set again.
      If bFlag = StringTable.GetString(94) Then
        pActiveView.Refresh()
        bFlag = StringTable.GetString(101)
      End If
    Catch ex As Exception
      MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
    End Try

  End Sub

  Public Overrides Sub OnClick()
    Dim pApplication As ESRI.ArcGIS.Framework.IApplication
    Dim pMxDoc As IMxDocument
    pApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
    pMxDoc = CType(pApplication.Document, IMxDocument)

    pActiveView = pMxDoc.FocusMap

    pDispTran = pActiveView.ScreenDisplay.DisplayTransformation
    ' Assigning the focus map here is what hooks AfterDraw; until OnClick runs, no draw events
    ' reach this tool.
    m_pActiveViewEvents = pMxDoc.FocusMap
    pScreenDisp = pActiveView.ScreenDisplay

  End Sub

  Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    Try
      Dim in_str As String

      ' Other keys are ignored, and any exception from showing help is swallowed.
      Select Case keyCode
        Case 113 ' F2
          in_str = StringTable.GetString(5969)
          AppContext.ET_ShowHelp(0, in_str)

      End Select

    Catch ex As Exception

    End Try
  End Sub

  Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

  End Sub

  Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    Dim pMxApplication As ESRI.ArcGIS.Framework.IApplication
    Dim pMxDoc As IMxDocument = Nothing
    Dim in_map As ESRI.ArcGIS.Carto.IMap = Nothing
    Dim bDrawn As Boolean
    Dim sf_fld As String
    ' This local pActiveView hides the field of the same name, so the view cached by OnClick is
    ' not used or changed here.
    Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
    Dim pRubberEnv As ESRI.ArcGIS.Display.IRubberBand
    Dim pFLayer As IFeatureLayer
    Dim pFC As IFeatureClass
    Dim feat_cur As IFeatureCursor = Nothing
    Dim pGeoDataset As IGeoDataset
    Dim pSpRef As ESRI.ArcGIS.Geometry.ISpatialReference
    Dim env_mod As IEnvelope
    Dim fld_idx As Integer
    Dim qm_res As MsgBoxResult
    Dim inv_area As IInvalidArea
    Dim pMouseCursorReset As IMouseCursor

    Try
      pRubberEnv = New ESRI.ArcGIS.Display.RubberEnvelope
      Is_dashing_HT = True

      pMxApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
      pMxDoc = pMxApplication.Document
      in_map = pMxDoc.FocusMap
      pActiveView = in_map

      Dim tr_area As IArea
      Dim lyr_name As String = Trim(AppContext.AppSession.LayerSelector.Text)
      sf_fld = AppContext.AppSession.FieldSelector.Text
      pFLayer = LayerUtilities.GetFeatureLayerByName(lyr_name)
      If pFLayer Is Nothing Then
        Exit Sub
      End If

      pFC = pFLayer.FeatureClass
      If pFC Is Nothing Then
        Exit Sub
      End If


      pGeoDataset = pFC

      pSpRef = pGeoDataset.SpatialReference

      ' TrackNew blocks while the user drags, and it returns Nothing when nothing is tracked,
      ' which ends the click without a search.
      env_mod = pRubberEnv.TrackNew(pActiveView.ScreenDisplay, Nothing)

      If env_mod Is Nothing Then
        Exit Sub
      End If

      ' The envelope is given the map's spatial reference first so that Project knows its source
      ' and can convert it into the feature class's reference.
      env_mod.SpatialReference = in_map.SpatialReference
      env_mod.Project(pSpRef)

      ' fld_idx receives the number of features matched by the envelope; zero or a negative value
      ' ends the click before a cursor is opened.
      fld_idx = LayerUtilities.ET_GetFeatureCountByGeometry(env_mod, pFC, pSpRef, StringTable.GetString(266))

      If fld_idx <= 0 Then
        Exit Sub
      End If

      tr_area = env_mod

      feat_cur = LayerUtilities.ET_SearchByGeometry(env_mod, pFC, pSpRef, StringTable.GetString(266), StringTable.GetString(474))

      pMouseCursorReset = New MouseCursor
      pMouseCursorReset.SetCursor(2)

      ' The feature count found above is passed along with the cursor and field name, so the count
      ' and the search must use the same envelope and string-table argument.
      bDrawn = GraphicsGenerators.ET_BoundingRectangleGraphics(feat_cur, sf_fld, fld_idx, CType(AppContext.MxApplication, AppRef))

    Catch ex As Exception
      ' Any failure in the steps above is reported with the error's number, description and source
      ' between string-table texts.
      qm_res = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
    Finally
      ' Runs on every exit path, including the early Exit Subs, so the document, map and feature
      ' cursor COM references are released even when no graphics were drawn.
      ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
      ArcObjectHelpers.ET_ReleaseObject(in_map)
      ArcObjectHelpers.ET_ReleaseObject(feat_cur)
      pActiveView = Nothing
      env_mod = Nothing
      pRubberEnv = Nothing
      pFLayer = Nothing
      pFC = Nothing
      pSpRef = Nothing
      inv_area = Nothing
      pMouseCursorReset = Nothing
      pGeoDataset = Nothing

    End Try

  End Sub

  Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    Try
      Dim qm_res As MsgBoxResult

      ' Only the latest pointer position is recorded; moving the mouse triggers no drawing.
      cX = X
      cY = Y

    Catch ex As Exception
      Dim qm_res As MsgBoxResult
      qm_res = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
    End Try
  End Sub

  ''' <summary>
  ''' Every action happens in OnMouseDown because TrackNew handles the drag itself, so the release
  ''' needs no handling.
  ''' </summary>
  Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

  End Sub

End Class
End Namespace
