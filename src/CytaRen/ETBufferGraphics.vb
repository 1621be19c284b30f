' Implements an ArcMap tool that draws buffer graphics around features picked with a dragged
' rectangle. OnCreate hooks the application, and Enabled allows the tool only while the layer
' named in the session's "to" combo exists. OnClick captures the focus map's view objects,
' subscribes to its redraw events and asks for the buffer radius. OnMouseDown tracks the
' rectangle, finds the features in that layer and passes them, the radius and the "without" combo
' text to GraphicsGenerators.ET_BufferGraphics. OnMouseMove stores the pointer position, and
' OnKeyUp uses it together with the display transformation captured by OnClick, so OnClick has to
' run before the S key is used.
Option Explicit On
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports CogoTools

Namespace CytaRen
''' <summary>
''' COM identity and ProgId make the tool creatable by ArcMap; changing the GUIDs below breaks saved
''' customizations that reference it.
''' </summary>
<ComClass(ETBufferGraphics.ClassId, ETBufferGraphics.InterfaceId, ETBufferGraphics.EventsId), _
 ProgId("CytaRen.ETBufferGraphics")> _
Public NotInheritable Class ETBufferGraphics
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "4c4641b2-7a78-4fd1-a4f8-58fe75f7c0b8"
    Public Const InterfaceId As String = "9a750a28-967d-4134-99da-92210877e745"
    Public Const EventsId As String = "84c13205-edb9-4768-9b94-f7516859682d"
#End Region

    ''' <summary>
    ''' Cached result of the last Enabled query, copied into m_enabled by OnCreate.
    ''' </summary>
    Dim ET_Boolean_ToolState As Boolean
    ''' <summary>
    ''' Checked by the AfterDraw handler; "BGC" triggers one refresh, after which the value is
    ''' replaced so the refresh does not repeat.
    ''' </summary>
    Dim ET_String_Command As String

    Dim pActiveView As IActiveView
    ''' <summary>
    ''' Declared WithEvents so that assigning the focus map in OnClick subscribes DrawBufferCircle
    ''' to its AfterDraw event; each click rebinds the subscription to the current focus map.
    ''' </summary>
    Dim WithEvents m_pActiveViewEvents As Map

    Dim pDisplayTrans As IDisplayTransformation
    Dim pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer X in screen pixels, written by OnMouseMove; together with the Y field below it
    ''' lets OnKeyUp locate the pointer in map coordinates.
    ''' </summary>
    Dim ET_Integer_RadiusInPixels As Integer
    Private ET_Integer_RadiusInScreenPixels As Integer

    Dim ET_Boolean_BufferGraphicsBool As Boolean
    ''' <summary>
    ''' Buffer radius kept between prompts and offered as each prompt's default; it starts at 0, so
    ''' the first prompt shows "0".
    ''' </summary>
    Dim ET_Double_Radius As Double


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

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces produce literal braces, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{guid}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71) 'localizable text
        m_caption = StringTable.GetString(6849) 'localizable text
        m_message = StringTable.GetString(6880)
        m_toolTip = StringTable.GetString(6880)
        m_name = StringTable.GetString(7040) 'unique id
        m_helpID = 1056
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.buffer_g

        ' Cursor loading sits in its own Try so that a bad resource leaves the default cursor
        ' instead of failing construction.
        Try
            Dim bytCursor As Byte()
            bytCursor = ToolImageResources.Select_Rect_ET
            ' Convert byte array to stream:
            Dim InputStream As System.IO.Stream = New System.IO.MemoryStream(bytCursor)
            ' The Cursor constructor reads the cursor data from the memory stream built from the
            ' resource bytes.
            m_cursor = New System.Windows.Forms.Cursor(InputStream)

        Catch ex As System.Exception
        End Try

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try
            'disable if the extension is not licensed
            StringTables.Initialize()
            ' The tool stays disabled unless this weighted sum of four table entries equals 28;
            ' the early exit also skips storing the application hook.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            ' With a null hook m_enabled is left unchanged.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    'get the hook to the app
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    ' Seeds m_enabled with the last cached Enabled result; ArcMap later queries
                    ' the overridden Enabled property itself.
                    m_enabled = ET_Boolean_ToolState
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As System.Exception
            MsgBox(Err.Description, , StringTable.GetString(71))
        End Try


    End Sub

    ''' <summary>
    ''' True only when the "to" combo holds non-blank text naming a layer that LayerUtilities finds
    ''' and that passes FeatureClassHasGeometry for string-table entry 64; blank text or a missing
    ''' layer gives False, and Return Nothing converts to False for a Boolean.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim pFeatLayer As IFeatureLayer
            If Len(Trim(AppContext.AppSession.cmb_to.Text)) > 0 Then
                pFeatLayer = LayerUtilities.GetFeatureLayerByName(Trim(AppContext.AppSession.cmb_to.Text))
                If pFeatLayer Is Nothing Then
                    ET_Boolean_ToolState = False
                    Return Nothing
                End If
                ET_Boolean_ToolState = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(64), pFeatLayer)
            Else
                ET_Boolean_ToolState = False
            End If

            Return ET_Boolean_ToolState
        End Get
    End Property

    ''' <summary>
    ''' Runs after every draw of the subscribed map; the Refresh call causes another draw, so the
    ''' command is reset immediately to keep it from refreshing again.
    ''' </summary>
    Private Sub DrawBufferCircle(ByVal hDC As ESRI.ArcGIS.Display.IDisplay, ByVal ET_ViewDrawPhase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try

            If ET_String_Command = "BGC" Then
                pActiveView.Refresh()
                ET_String_Command = StringTable.GetString(101)
            End If

        Catch ex As Exception
            MsgBox("AN ERROR has occurred!" & vbCrLf & _
                "Error Number : " & Err.Number & "     " & vbCrLf & _
                "Description    : " & Err.Description & "     " & vbCrLf & _
                "Source   : " & Err.Source & StringTable.GetString(4644), , Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Must run before the tool's key handling, because it sets pActiveView, pDisplayTrans and
    ''' pScreenDisplay, which OnKeyUp relies on.
    ''' </summary>
    Public Overrides Sub OnClick()


        Dim AppHk As IApplication

        Dim ETTBFrm As NumericPromptForm

        AppHk = CType(AppContext.MxApplication, IApplication)
        Dim pMxDoc As IMxDocument
        pMxDoc = CType(AppHk.Document, IMxDocument)
        pActiveView = CType(pMxDoc.FocusMap, IActiveView)
        pDisplayTrans = pActiveView.ScreenDisplay.DisplayTransformation
        'set the event sink
        m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
        pScreenDisplay = pActiveView.ScreenDisplay
        ETTBFrm = New NumericPromptForm

        Dim ET_Double_Radius As Double
        Dim ET_Rect_Extent As IEnvelope
        ET_Rect_Extent = pActiveView.Extent
        ' The local radius shadows the field; Me.ET_Double_Radius supplies the current value as
        ' the prompt's default, and the view extent is passed to the form.
        ET_Double_Radius = ETTBFrm.getModalResult("Radius der Bufferzone:", CStr(Me.ET_Double_Radius), "Radius der BufferZone", False, ET_Rect_Extent)

        ' Only a positive entry replaces the stored radius; entering -5 while it holds 10 shows
        ' the warning and leaves 10.
        If ET_Double_Radius > 0 Then
            Me.ET_Double_Radius = ET_Double_Radius
        Else
            MsgBox("Der Radius muß größer als Null sein!", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Try

            Dim pHitPoint As IPoint
            Dim pEnv As IEnvelope

            ' Converts the last pointer pixel stored by OnMouseMove into a map point; its envelope
            ' is handed to the radius prompt.
            pHitPoint = pDisplayTrans.ToMapPoint(ET_Integer_RadiusInPixels, ET_Integer_RadiusInScreenPixels)
            pEnv = pHitPoint.Envelope
            pEnv.Expand(1.1, 1.1, True)

            Dim ETTBFrm As NumericPromptForm
            Dim ET_Double_Radius As Double
            ' Keys other than the two handled cases are ignored.
            Select Case keyCode
                Case 83 'S
                    ETTBFrm = New NumericPromptForm
                    ET_Double_Radius = ETTBFrm.getModalResult("Radius der Bufferzone:", CStr(Me.ET_Double_Radius), "Radius der BufferZone", False, pEnv)

                    If ET_Double_Radius > 0 Then
                        Me.ET_Double_Radius = ET_Double_Radius
                    Else
                        MsgBox("Der Radius muß größer als Null sein!", MsgBoxStyle.OkOnly)
                        ' Leaves the previous radius in place after a non-positive entry.
                        Exit Select
                    End If
                Case 113 'F2
                    AppContext.ET_ShowHelp(0, StringTable.GetString(5969))
            End Select


        Catch ex As Exception
            Dim res_box As Microsoft.VisualBasic.MsgBoxResult
            res_box = MsgBox(Err.Description & " ", MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' Drags a rubber rectangle, projects it into the "to" layer's spatial reference, counts and
    ''' fetches the matching features, then builds buffer graphics with the stored radius.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim boll_Selected As Boolean
        Dim i_Count As Integer 'total number of polygons

        Dim pMxDoc As IMxDocument = Nothing
        Dim pActiveView As IActiveView
        Dim pEnv As IEnvelope
        Dim pFeatCur As IFeatureCursor = Nothing
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim Temp_SpatialRef As ISpatialReference
        Dim pMap As IMap = Nothing
        Dim pmxc As IMouseCursor
        Dim pInvArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pRubberE As IRubberBand
        Try
            pRubberE = New RubberEnvelope

            With pRubberE

                Dim pArea As IArea

                ET_Boolean_BufferGraphicsBool = True
                Dim AppHk As IApplication
                AppHk = CType(AppContext.MxApplication, IApplication)

                pMxDoc = CType(AppHk.Document, IMxDocument)

                pMap = pMxDoc.FocusMap
                pActiveView = CType(pMap, IActiveView)


                Dim str_Layer_Name_1 As String
                Dim str_Layer_Name_2 As String
                str_Layer_Name_1 = Trim(AppContext.AppSession.cmb_to.Text)
                ' Unlike the "to" layer name, this text is passed on untrimmed.
                str_Layer_Name_2 = AppContext.AppSession.cmb_without.Text
                pFeatLayer = LayerUtilities.GetFeatureLayerByName(str_Layer_Name_1)

                If pFeatLayer Is Nothing Then
                    Exit Sub
                End If
                pFeatClass = pFeatLayer.FeatureClass
                If (pFeatClass Is Nothing) Then
                    Exit Sub
                End If
                pGeoDataset = CType(pFeatClass, IGeoDataset)
                Temp_SpatialRef = pGeoDataset.SpatialReference

                'convert to map coordinate 
                pEnv = CType(.TrackNew(pActiveView.ScreenDisplay, Nothing), IEnvelope)
                ' A Nothing envelope from TrackNew ends the click with nothing drawn.
                If pEnv Is Nothing Then Exit Sub
                ' The envelope is tagged with the map's spatial reference and then projected into
                ' the feature class's, so the search runs in the data's own coordinates.
                pEnv.SpatialReference = pMap.SpatialReference
                pEnv.Project(Temp_SpatialRef)

                i_Count = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatClass, Temp_SpatialRef, StringTable.GetString(266))

                ' A zero or negative count exits before any cursor is opened or graphics are
                ' built.
                If i_Count <= 0 Then Exit Sub

                pArea = CType(pEnv, IArea)
                pFeatCur = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatClass, Temp_SpatialRef, StringTable.GetString(266), StringTable.GetString(474))

                pmxc = New MouseCursor
                pmxc.SetCursor(2)

                boll_Selected = GraphicsGenerators.ET_BufferGraphics(pFeatCur, str_Layer_Name_2, i_Count, ET_Double_Radius, CType(AppContext.MxApplication, AppRef))

                ' Exit Sub inside Try still runs the Finally block.
                Exit Sub
            End With

        Catch ex As Exception
            MsgBox("AN ERROR has occurred!" & vbCrLf & _
            "Error Number : " & Err.Number & "     " & vbCrLf & _
            "Description    : " & Err.Description & "     " & vbCrLf & _
            "Source   : " & Err.Source & "     ", , Nothing)
        Finally
            ' The Finally block runs on every path, including the early exits, releasing the COM
            ' references to the document, map and cursor and dropping the remaining locals.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCur)
            pActiveView = Nothing
            pEnv = Nothing
            pRubberE = Nothing
            pFeatLayer = Nothing
            pFeatClass = Nothing
            Temp_SpatialRef = Nothing
            pInvArea = Nothing
            pmxc = Nothing
            pGeoDataset = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Only records the pointer position; nothing is drawn while moving.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ET_Integer_RadiusInPixels = X
            ET_Integer_RadiusInScreenPixels = Y

        Catch ex As Exception
            Dim Msgbox_Result As MsgBoxResult
            Msgbox_Result = MsgBox("AN ERROR has occurred!" & vbCrLf & _
                "Error Number : " & Err.Number & "     " & vbCrLf & _
                "Description    : " & Err.Description & "     " & vbCrLf & _
                "Source   : " & Err.Source & "     ", , Nothing)

        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
End Class
End Namespace
