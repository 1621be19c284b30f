' Implements an ArcMap editor command that opens GridSizeDialog for the single feature returned
' from the current edit layer. The command's enabled state lives in bNonZero, which is recomputed
' only when the editor starts or stops editing, so it stays False until the first such event.
' OnClick places the dialog over the top-left of the map extent and makes the ArcMap window its
' owner. It requires exactly one feature and pre-fills the row and column offsets from the height
' and width of that feature's shape. The dialog is shown modally and disposed in Finally.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports CogoTools

Namespace CytaRen
<ComClass(ETRectangularArray.ClassId, ETRectangularArray.InterfaceId, ETRectangularArray.EventsId), _
ProgId("CytaRen.ETRectangularArray")> _
Public NotInheritable Class ETRectangularArray

    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

    Public Const ClassId As String = "364b7652-e7a1-4bde-9845-79267848c15e"
    Public Const InterfaceId As String = "d968d7fe-20bd-42d2-9af3-9c01075e2add"
    Public Const EventsId As String = "0f06eaf4-cd65-431f-8262-0472da7d10c6"

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = System.String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = System.String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    ''' <summary>
    ''' Editor reference obtained in OnCreate. Its events drive bNonZero, and OnClick reads its
    ''' current edit layer through IEditLayers.
    ''' </summary>
    Private m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

    ''' <summary>
    ''' Cached enabled state returned by Enabled. It is written only by the start-editing and
    ''' stop-editing handlers.
    ''' </summary>
    Private bNonZero As Boolean

    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(103837)
        MyBase.m_message = StringTable.GetString(103837)
        MyBase.m_toolTip = StringTable.GetString(103886)
        MyBase.m_name = StringTable.GetString(104212)
        MyBase.m_helpID = 1060
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.array_rectangular
        MyBase.m_checked = False
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' Same weighted-sum check against 28 as the other tools. On mismatch the command is
            ' disabled and the editor events are never attached.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    ' The editor events are hooked here, so nothing updates bNonZero when OnCreate
                    ' exits early.
                    m_pEditor = EditorAccess.getEditor()
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                    Me.m_enabled = bNonZero
                Else
                    Me.m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cached flag rather than querying the editor on each poll.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return bNonZero
        End Get
    End Property

    ''' <summary>
    ''' Runs when editing starts. Validates the edit layer against table string 64, and on any error
    ''' forces the command off.
    ''' </summary>
    Private Sub updateEnable() Handles m_pEditorEvents.OnStartEditing
        Try
            bNonZero = LayerUtilities.IsValidEditLayer(StringTable.GetString(64))
        Catch ex As Exception
            bNonZero = False
            MsgBox(StringTable.GetString(339) _
                   & CStr(Err.Number) _
                   & StringTable.GetString(352) _
                   & Err.Description _
                   & StringTable.GetString(357) _
                   & Err.Source _
                   & StringTable.GetString(4492))
        End Try
    End Sub

    ''' <summary>
    ''' Runs when editing stops with the same check. On error it only reports, so bNonZero keeps
    ''' whatever value it had before.
    ''' </summary>
    Private Sub UpdateEnabledState() Handles m_pEditorEvents.OnStopEditing
        Try
            bNonZero = LayerUtilities.IsValidEditLayer(StringTable.GetString(64))
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) _
                   & CStr(Err.Number) _
                   & StringTable.GetString(352) _
                   & Err.Description _
                   & StringTable.GetString(357) _
                   & Err.Source _
                   & StringTable.GetString(4575))
        End Try
    End Sub


    ''' <summary>
    ''' Flow: position the dialog, fetch the current edit layer's cursor, require exactly one
    ''' feature with a non-empty shape, pre-fill the offsets, then show the dialog modally.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim g_X1 As Integer, g_Y1 As Integer, g_nTypeInfo As Integer, g_nReturnCount As Integer, g_nSearchArraySize As Integer

        Dim g_App As ESRI.ArcGIS.Framework.IApplication
        Dim g_pActiveView As IActiveView
        Dim pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim g_pMap As IMap
        Dim pMouseCursor As IMouseCursor
        Dim g_pEditorLayers As ESRI.ArcGIS.Editor.IEditLayers
        Dim _rect As IEnvelope

        pDoc = Nothing
        g_pMap = Nothing
        g_pEditorLayers = Nothing

        Dim g_pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim g_pFeature As IFeature
        Dim gSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        'Cashed Feature Layer
        Dim g_pFeatLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        'Cashed Feature Class
        Dim g_pFeatCls As ESRI.ArcGIS.Geodatabase.IFeatureClass
        'Cashed Spatial Reference Object from Feature Class
        Dim pGeoDset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim gActiveSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim g_pFeatCur As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        g_pFeatCur = Nothing
        Dim Dialog1 As GridSizeDialog = Nothing

        Try
            Dialog1 = New GridSizeDialog

            g_App = AppContext.MxApplication
            pDoc = g_App.Document
            g_pMap = pDoc.FocusMap
            gSpatialReference = g_pMap.SpatialReference

            g_pMap = pDoc.FocusMap
            g_pActiveView = g_pMap
            _rect = g_pActiveView.Extent

            Dim g_SelsaLio As New SelsaLioAtClick

            Dim g_hWnd As Integer
            g_hWnd = g_App.hWnd
            Dim nResult As Long
            ' Setting GWL_HWNDPARENT to the ArcMap window handle makes that window the dialog's
            ' owner, which keeps the dialog above it.
            nResult = AppContext.SetWindowLong(Dialog1.Handle.ToInt32, AppContext.GWL_HWNDPARENT, g_hWnd)


            If Not _rect Is Nothing Then
                ' The dialog is moved only when the map extent exists and the upper-left corner
                ' resolves to a screen position. Otherwise it keeps its default location.
                If g_SelsaLio.TryGetScreenPosition(_rect.UpperLeft(), g_X1, g_Y1, CInt(g_nTypeInfo), CInt(g_nReturnCount)) Then

                    Dialog1.Left = g_X1
                    Dialog1.Top = g_Y1
                End If
            End If

            g_pEditorLayers = m_pEditor
            g_pFeatLayer = g_pEditorLayers.CurrentLayer
            g_pFeatCls = g_pFeatLayer.FeatureClass
            pGeoDset = g_pFeatCls
            gActiveSpatialReference = pGeoDset.SpatialReference
            ' The cursor is built from the current edit layer using table string 287.
            ' g_nSearchArraySize is passed into the call and checked right after it.
            g_pFeatCur = LayerUtilities.ET_GetFeatureCursorFromLayer(g_nSearchArraySize, g_pFeatLayer, StringTable.GetString(287))

            If g_pFeatCur Is Nothing Then
                MsgBox(StringTable.GetString(36958))
                Exit Sub
            ElseIf g_nSearchArraySize <> 1 Then
                MsgBox(StringTable.GetString(36958))

                Exit Sub
            End If

            g_pFeature = g_pFeatCur.NextFeature()
            ' A feature whose shape is Nothing is refused before ShapeCopy is touched.
            If g_pFeature.Shape Is Nothing Then
                MsgBox(StringTable.GetString(37092))

                Exit Sub
            End If

            Dim pPolyline As IGeometry
            ' ShapeCopy returns a clone, so reading its envelope leaves the stored feature
            ' untouched. An empty clone is refused with the same message as a missing shape.
            pPolyline = g_pFeature.ShapeCopy
            If pPolyline.IsEmpty Then
                MsgBox(StringTable.GetString(37092))

                Exit Sub
            End If

            ' Points leave the dialog's offset fields at their defaults. Every other geometry type
            ' pre-fills them from its envelope.
            Select Case pPolyline.GeometryType
                Case esriGeometryType.esriGeometryPoint
                Case Else
                    Dim pEnv As IEnvelope
                    pEnv = pPolyline.Envelope


                    ' Example: a line whose envelope is 30 wide and 12 tall sets the row offset to
                    ' "12" and the column offset to "30". ToString formats these with the current
                    ' culture.
                    Dialog1.TxtRowOffset.Text = pEnv.Height.ToString
                    Dialog1.TxtColOffset.Text = pEnv.Width.ToString

            End Select
            ' ShowDialog is modal, so this method waits here until the user closes the dialog.
            Dialog1.ShowDialog()

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) _
                   & CStr(Err.Number) _
                   & StringTable.GetString(352) _
                   & Err.Description _
                   & StringTable.GetString(357) _
                   & Err.Source _
                   & StringTable.GetString(4275))

        Finally
            ' Runs on every exit path. It releases the document, map and cursor, then disposes the
            ' dialog once it is closed or was never shown.
            Dim objRelease As Object = pDoc
            ArcObjectHelpers.ET_ReleaseObject(objRelease)
            objRelease = g_pMap
            ArcObjectHelpers.ET_ReleaseObject(objRelease)
            objRelease = g_pFeatCur
            ArcObjectHelpers.ET_ReleaseObject(objRelease)
            g_pFeatLayer = Nothing
            g_pInvalidArea = Nothing
            pMouseCursor = Nothing
            g_pFeatCls = Nothing
            pGeoDset = Nothing
            _rect = Nothing
            If Not Dialog1 Is Nothing Then
                Dialog1.Dispose()
            End If
        End Try

    End Sub

End Class
End Namespace
