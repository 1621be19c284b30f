' An ArcMap editing tool that chamfers one feature of the current edit layer. A mouse click finds
' the feature under the pointer and passes it, with the click point and the stored chamfer
' distance, to ChamferTools.ET_ChamferSingleRun inside a single edit operation. Availability
' follows the editor: OnCreate subscribes to editor events and checks the edit layer, and the
' start and stop editing handlers check it again. OnClick must run before keys are handled,
' because it caches the view and display transformation that OnKeyUp uses to map the last pointer
' position recorded by OnMouseMove. Pressing S prompts for a new saved chamfer distance.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt

Imports CogoTools

Namespace CytaRen
''' <summary>
''' These COM attributes and the fixed GUIDs below identify the tool to ArcMap, so changing any of
''' them detaches existing registrations and customizations.
''' </summary>
<ComClass(ETChamferSingle.ClassId, ETChamferSingle.InterfaceId, ETChamferSingle.EventsId)> _
<ProgId("CytaRen.ETChamferSingle")> _
Public NotInheritable Class ETChamferSingle
    Inherits BaseTool

#Region "COM GUIDs"
  Public Const ClassId As String = "80814c66-b2dd-4dcb-891f-bcf81f82ab7a"
  Public Const InterfaceId As String = "17cb64bd-a5b3-41e6-8706-d437ddd943c9"
  Public Const EventsId As String = "5d0e5dcd-e9c6-42d4-9937-7fb0ccef5b1a"
#End Region

#Region "Class Fields"
  Private m_editor As IEditor
  ''' <summary>
  ''' Assigning this WithEvents field in OnCreate is what connects the OnStartEditing and
  ''' OnStopEditing handlers.
  ''' </summary>
  Private WithEvents m_pEditorEvents As Editor
  ''' <summary>
  ''' This is set to the focus map on each OnClick, which subscribes AfterDraw; no draw events
  ''' arrive before the first click.
  ''' </summary>
  Private WithEvents m_pActiveViewEvents As Map

  ''' <summary>
  ''' Backs the Enabled property, so editor events can switch the tool on and off without touching
  ''' the base class flag.
  ''' </summary>
  Private m_isEnabled As Boolean
  Private m_drawStatus As String
  Private m_activeView As IActiveView
  Private m_displayTransformation As IDisplayTransformation
  Private m_screenDisplay As IScreenDisplay
  ''' <summary>
  ''' The last pointer position in screen pixels, overwritten on every move and read by OnKeyUp.
  ''' </summary>
  Private m_mouseX As Integer
  Private m_mouseY As Integer
  Private m_mouseDownStarted As Boolean
#End Region

#Region "Class Constructor"

  Public Sub New()
    MyBase.New()
    MyBase.m_category = StringTable.GetString(71)
    MyBase.m_caption = StringTable.GetString(102385)
    MyBase.m_message = StringTable.GetString(102420)
    MyBase.m_toolTip = StringTable.GetString(102457)
    MyBase.m_name = StringTable.GetString(102613)
    MyBase.m_helpID = 1080
    MyBase.m_helpFile = AppContext.HelpFilePath
    MyBase.m_bitmap = ToolImageResources.chamfer_single

    ' If the resource cannot be read as a cursor, the exception is swallowed and the base class
    ' keeps its default cursor.
    Try
      Dim ds As New IO.MemoryStream(ToolImageResources.sel_new1)
      MyBase.m_cursor = New System.Windows.Forms.Cursor(ds)
    Catch ex As Exception
    End Try
  End Sub
#End Region

#Region "COM Registration Function(s)"
  <ComRegisterFunction()> <ComVisible(False)> _
  Public Shared Sub RegisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryRegistration(registerType)
  End Sub

  <ComUnregisterFunction()> <ComVisible(False)> _
  Public Shared Sub UnregisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryUnregistration(registerType)
  End Sub

  Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
    ' The key is built by formatting a string-table pattern with the type's GUID, and MxCommands
    ' uses it so ArcMap lists the tool.
    Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
    MxCommands.Register(sKey)
  End Sub

  Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
    Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
    MxCommands.Unregister(sKey)
  End Sub
#End Region

#Region "Overridden Class Methods"

  ''' <summary>
  ''' Occurs when this tool is created
  ''' </summary>
  ''' <param name="hook">Instance of the application</param>
  ''' <remarks></remarks>
  Public Overrides Sub OnCreate(ByVal hook As Object)
    Try
      Call StringTables.Initialize()
      ' Creation stops with the tool disabled unless this weighted sum of StringTables.IntTableA
      ' entries equals 28; the hook is then never examined.
      If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
        MyBase.m_enabled = False
        Exit Sub
      End If
      'attempt to retrieve MxApplication 
      If (Not hook Is Nothing) Then
        ' Only an ArcMap host enables the tool. A null hook leaves m_enabled as it was.
        If TypeOf hook Is IMxApplication Then
          AppContext.MxApplication = CType(hook, IMxApplication)
          m_editor = EditorAccess.GetEditor()
          m_pEditorEvents = CType(m_editor, Editor)
          ' If editing is not active at creation, m_isEnabled stays False until OnStartEditing
          ' fires.
          If m_editor.EditState = esriEditState.esriStateEditing Then m_isEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
          MyBase.m_enabled = m_isEnabled
        Else
          MyBase.m_enabled = False
        End If
      End If

    Catch ex As Exception
      Dim dummy As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
    End Try

  End Sub

  Public Overrides ReadOnly Property Enabled() As Boolean
    Get
      Return m_isEnabled
    End Get
  End Property

  Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
    ' The edit layer is checked again each time editing starts. On any error the tool is disabled
    ' before the details are shown.
    Try
      m_isEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
    Catch ex As Exception
      m_isEnabled = False
      MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
    End Try
  End Sub

  Private Sub m_pEditorEvents_OnStopEditing(ByVal save As Boolean) Handles m_pEditorEvents.OnStopEditing
    Try
      ' An exception here leaves m_isEnabled at its previous value, unlike the start handler.
      m_isEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
    Catch ex As Exception
      Dim dummy As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
    End Try
  End Sub

  Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As IDisplay,
   ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
    Try
      ' Refresh triggers another draw and another AfterDraw, so switching the status afterwards
      ' keeps the refresh from repeating endlessly.
      If m_drawStatus = StringTable.GetString(94) Then
        m_activeView.Refresh()
        m_drawStatus = StringTable.GetString(101)
      End If

    Catch ex As Exception
      Dim dummy As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
    End Try
  End Sub

  ''' <summary>
  ''' Occurs when this tool is clicked
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub OnClick()
    Dim mxApplication As IApplication
    mxApplication = CType(AppContext.MxApplication, IApplication)

    Dim mxDocument As IMxDocument
    mxDocument = CType(mxApplication.Document, IMxDocument)

    ' These cached view objects are used only by OnKeyUp; OnMouseDown looks up its own from the
    ' document.
    m_activeView = CType(mxDocument.FocusMap, IActiveView)
    m_displayTransformation = m_activeView.ScreenDisplay.DisplayTransformation

    m_pActiveViewEvents = CType(mxDocument.FocusMap, Map)
    m_screenDisplay = m_activeView.ScreenDisplay

  End Sub

  Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    'Press S
    Dim gui As New NumericPromptForm
    Try
      ' Without a prior OnClick the transformation is Nothing, and the resulting exception ends up
      ' in the message box below.
      Dim lPolyCMap As IPoint = m_displayTransformation.ToMapPoint(m_mouseX, m_mouseY)
      Dim eSearchEnv As IEnvelope = lPolyCMap.Envelope
      eSearchEnv.Expand(1.1, 1.1, True)

      Select Case keyCode
        ' Key code 83 is S; all other keys are ignored.
        Case 83 's, Settings
          Dim chamf As Double = SettingsAccess.Settings.Chamfer
          chamf = gui.getModalResult(StringTable.GetString(101924),
            CStr(chamf), StringTable.GetString(6779),
            False, eSearchEnv)
          ' Only a positive entry is saved; for example, 0 or -2 leaves the stored distance
          ' unchanged.
          If chamf > 0 Then
            SettingsAccess.Settings.Chamfer = chamf
            SettingsAccess.Settings.Save()
          End If
      End Select

    Catch ex As Exception
      Dim dummy As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(106))
    End Try

  End Sub

  Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
  End Sub

  Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer,
                 ByVal X As Integer, ByVal Y As Integer)

    Dim myActiveView As IActiveView
    Dim myEnvelope As IEnvelope
    Dim myRubberBand As IRubberBand
    Dim myEditor As IEditor
    Dim myInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
    Dim myMapCursor As IMouseCursor
    Dim myGeodataset As IGeoDataset
    Dim myFeatureCursor As IFeatureCursor = Nothing
    Dim myFeature As IFeature
    Dim myMapPoint As IPoint
    Dim myLayer As IFeatureLayer
    Dim myDocument As IMxDocument = Nothing
    Dim myMap As IMap = Nothing
    Dim myFeatureClass As IFeatureClass = Nothing
    Dim mySpatialReference As ISpatialReference
    Dim myEditLayers As IEditLayers
    Dim myMapSpatialReference As ISpatialReference
    Dim returnState As Boolean

    Dim pProgressor As Boolean = False
    Dim Chamfer As Double
    Dim counter As Integer

    Dim bOpStarted As Boolean = False
    Try
      myEditor = EditorAccess.GetEditor()
      m_mouseDownStarted = True
      Dim mxApplication As IApplication
      mxApplication = CType(AppContext.MxApplication, IApplication)

      myDocument = CType(mxApplication.Document, IMxDocument)
      myMap = myDocument.FocusMap

      myMapSpatialReference = myMap.SpatialReference
      myActiveView = CType(myMap, IActiveView)
      myEditLayers = CType(m_editor, IEditLayers)
      ' The distance is read fresh on every click. A value of zero or less shows a message and
      ' exits before any map work.
      Chamfer = SettingsAccess.Settings.Chamfer
      If Chamfer <= 0 Then
        Dim dummy As MsgBoxResult = MsgBox(StringTable.GetString(101957),
                     , StringTable.GetString(71))
        Exit Sub
      End If

      'Setup envelope for selected polyline
      myMapPoint = myActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
      myEnvelope = myMapPoint.Envelope
      ' The click point's envelope is widened by the document search tolerance in absolute map
      ' units (asRatio False).
      myEnvelope.Expand(myDocument.SearchTolerance, myDocument.SearchTolerance, False)

      myEditLayers = CType(m_editor, IEditLayers)
      myLayer = myEditLayers.CurrentLayer
      myFeatureClass = myLayer.FeatureClass
      myGeodataset = CType(myFeatureClass, IGeoDataset)

      'Make sure ArcMap Spatial Reference matches that of the Envelope
      mySpatialReference = myGeodataset.SpatialReference
      ' The envelope is tagged with the map's spatial reference and then projected into the
      ' feature class's, so the search compares coordinates in one system.
      myEnvelope.SpatialReference = myMapSpatialReference
      myEnvelope.Project(mySpatialReference)
      counter = LayerUtilities.ET_GetFeatureCountByGeometry(myEnvelope, myFeatureClass, mySpatialReference, StringTable.GetString(266))

      ' Exactly one feature must lie under the click. For example, a click where two lines meet
      ' finds two, so it only beeps and nothing is edited.
      If counter <> 1 Then
        Beep()
        Exit Sub
      End If

      ' The click point is projected the same way, so the chamfer routine receives it in feature
      ' class coordinates.
      myMapPoint.SpatialReference = myMapSpatialReference
      myMapPoint.Project(mySpatialReference)

      ' Tied to the editor's display, this collects the regions the chamfer changes so they can be
      ' redrawn together afterwards.
      myInvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
      myInvalidArea.Display = m_editor.Display

      pProgressor = SettingsAccess.Settings.AddressOver

      myFeatureCursor = LayerUtilities.ET_SearchByGeometry(myEnvelope, myFeatureClass, mySpatialReference, StringTable.GetString(266), StringTable.GetString(287))
      myFeature = myFeatureCursor.NextFeature()


      ' A null first feature also ends quietly, before any edit operation is started.
      If myFeature Is Nothing Then
        Beep()
        Exit Sub
      End If

      myMapCursor = New MouseCursor
      myMapCursor.SetCursor(2)
      ' Bracketing the change in one operation makes it a single undo step. bOpStarted lets the
      ' Catch block abort only an operation that actually began.
      m_editor.StartOperation()
      bOpStarted = True
      ' The cursor is passed on already positioned past myFeature, together with the projected
      ' point, the invalid area and the distance.
      returnState = ChamferTools.ET_ChamferSingleRun(myFeatureCursor, myFeatureClass, myFeature, myMapPoint, myInvalidArea, Chamfer, False, CType(AppContext.MxApplication, AppRef))
      myInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
      m_editor.StopOperation(StringTable.GetString(102364))
      bOpStarted = False

      ' Refreshes the attribute table of the edited layer so it shows the changed feature.
      Call TableWindowHelper.ET_RefreshTable(myLayer)


    Catch ex As Exception
      ' Aborting rolls back partial edits and keeps the editor from being left inside an open
      ' operation.
      If bOpStarted Then m_editor.AbortOperation()
      Dim dummy As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711))
      Exit Try
    Finally
      ' The Finally block also runs after the early Exit Sub paths above, so these COM references
      ' are released whether or not an edit happened.
      ArcObjectHelpers.ET_ReleaseObject(myDocument)
      ArcObjectHelpers.ET_ReleaseObject(myMap)
      ArcObjectHelpers.ET_ReleaseObject(myFeatureCursor)
      myEditor = Nothing
      myActiveView = Nothing
      myEnvelope = Nothing
      myRubberBand = Nothing
      myEditLayers = Nothing
      myLayer = Nothing
      myFeatureClass = Nothing
      mySpatialReference = Nothing
      myInvalidArea = Nothing
      myMapCursor = Nothing
      myGeodataset = Nothing
    End Try
  End Sub

  Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer,
    ByVal X As Integer, ByVal Y As Integer)
    Try
      ' The pointer position is only stored here; OnKeyUp converts it to map coordinates when S is
      ' pressed.
      m_mouseX = X
      m_mouseY = Y
    Catch ex As Exception
      Dim dummy As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
    End Try
  End Sub

  ''' <summary>
  ''' Left empty because the whole edit happens on mouse down.
  ''' </summary>
  Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer,
          ByVal X As Integer, ByVal Y As Integer)

  End Sub

#End Region
End Class
End Namespace
