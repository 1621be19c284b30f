' Adds vertices to features of the current edit layer that fall inside a dragged rectangle, by
' calling PolylineOperations.ET_Densify in its "Density_by_Angle" mode with two tolerances.
' OnCreate hooks the application and the editor events and decides whether the tool is enabled.
' OnClick caches the focus map's view and display transformation, and OnMouseMove records the
' pointer position so that OnKeyUp can ask for tolerances when S is pressed. OnMouseDown tracks
' the rectangle, selects the intersecting features and densifies them inside one undoable edit
' operation. Both prompts read and save the tolerances in SettingsAccess.Settings (DenATol1,
' DenATol2).
Option Explicit On
#Region "Imports statements"
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Carto.Extension
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Imports ETGTCommonApp
Imports CogoTools

Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal

Imports System.ComponentModel



#End Region

Namespace CytaRen
<ComClass(ETDensifyByAngle.ClassId, ETDensifyByAngle.InterfaceId, ETDensifyByAngle.EventsId)> _
<System.Runtime.InteropServices.ProgId("CytaRen.ETDensifyByAngle")> _
Public NotInheritable Class ETDensifyByAngle : Inherits BaseTool

#Region "Class ETUserControl GUID"
    ''' <summary>
    ''' ComClass exposes the class under these fixed COM identifiers, so changing any of them makes
    ''' it a different COM class from the one already registered.
    ''' </summary>
    Public Const ClassId As String = "fed48064-d69e-4e91-8fe3-d54edb3e1c6a"
    Public Const InterfaceId As String = "de568321-653f-49e2-a496-9c86d32d650c"
    Public Const EventsId As String = "91358f17-f4c6-4225-b221-5d33259ffd08"
#End Region

#Region "Class ETUserControl Members"
    ''' <summary>
    ''' Editor captured in OnCreate. OnMouseDown declares a local of the same name, so clearing that
    ''' local in its Finally block leaves this field untouched.
    ''' </summary>
    Dim pEditor As IEditor

    ''' <summary>
    ''' Assigning the editor here wires OnCurrentLayerChanged, so the enabled state follows the
    ''' user's choice of target layer.
    ''' </summary>
    Dim WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned only in OnClick, so AfterDraw can fire only after OnClick has also set mActiveView,
    ''' which that handler uses.
    ''' </summary>
    Dim WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' Backing value for the Enabled property, which ArcMap polls. m_enabled is only written in
    ''' OnCreate.
    ''' </summary>
    Dim mBlnEnabled As Boolean
    Dim mStrLayerName As String

    Dim mActiveView As IActiveView
    Dim mDisplayTransformation As IDisplayTransformation
    Dim mScreenDisplay As IScreenDisplay

    ''' <summary>
    ''' Last pointer position in screen pixels, written by OnMouseMove and converted to map units in
    ''' OnKeyUp.
    ''' </summary>
    Dim mCurrentX As Integer
    Dim mCurrentY As Integer

    ''' <summary>
    ''' True only while the rubber band rectangle is being tracked in OnMouseDown.
    ''' </summary>
    Dim mBlnEdit As Boolean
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

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Fills the GUID into the ArcMap command category key, so ArcMap lists the tool among its
        ' commands after COM registration.
        Dim sKey As String = String.Format(gcs_ComCatIdMxCommand, registerType.GUID)
        MxCommands.Register(sKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(gcs_ComCatIdMxCommand, registerType.GUID)
        MxCommands.Unregister(sKey)

    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        m_category = gc_CommandMenuName_GE
        m_caption = "Densify by Angle"
        m_message = "Add vertices to feature based on angle tolerance"
        m_toolTip = "Interpolate Z-Values based on XY neighbors"
        m_name = "Denify By Angle"
        m_helpID = 1010
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.densify_angle7

        ' A cursor that fails to load is ignored, so the tool is still built and keeps the default
        ' cursor.
        Try
            Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            'Check validity
            StringTables.Initialize()
            ' If the weighted sum of these four table entries is not the expected total, the tool
            ' stays disabled and no hooks are set up.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            ' A missing hook leaves m_enabled at its prior value, whereas a hook that is not an
            ' ArcMap application disables the tool explicitly.
            If hook Is Nothing Then Exit Sub

            If TryCast(hook, IMxApplication) Is Nothing Then
                m_enabled = False
                Exit Sub
            End If

            AppContext.MxApplication = CType(hook, IMxApplication)

            pEditor = EditorAccess.GetEditor()
            m_pEditorEvents = pEditor
            ' The tool is enabled only while an edit session is running and the current layer
            ' passes IsValidEditLayer. Otherwise mBlnEnabled keeps its default of False.
            If pEditor.EditState = esriEditState.esriStateEditing Then
                mBlnEnabled = LayerUtilities.IsValidEditLayer(Const_edit_layername)
            End If
            m_enabled = mBlnEnabled
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, gc_CommandMenuName_GE)
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return mBlnEnabled
        End Get
    End Property

    Private Sub m_pEditorEvents_OnCurrentLayerChanged() Handles m_pEditorEvents.OnCurrentLayerChanged
        Try
            ' An exception here disables the tool, so a layer that cannot be checked is never
            ' edited.
            mBlnEnabled = LayerUtilities.IsValidEditLayer(Const_edit_layername)
        Catch ex As Exception
            mBlnEnabled = False
            MsgBox("Nr " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbLf & "Error within: OnCurrentLayerChanged", MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Rechecks the current edit layer the same way as the layer-changed handler, but leaves
    ''' mBlnEnabled unchanged when the check throws.
    ''' </summary>
    Private Sub UpdateEditableState()
        Dim errMsg As MsgBoxResult

        Try
            mBlnEnabled = LayerUtilities.IsValidEditLayer(Const_edit_layername)
        Catch ex As Exception
            errMsg = MsgBox("Nr " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbLf & "Error within: UpdateEditableState", MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub m_pMapEvents_AfterDraw(display As IDisplay, phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Dim errMsg As MsgBoxResult

        Try

            'Aktualisiert die Karte
            If mStrLayerName = "Create" Then
                mActiveView.Refresh()
                mStrLayerName = ""
            End If

        Catch ex As Exception
            errMsg = MsgBox("Nr " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbLf & "Error within: AfterDraw", MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Public Overrides Sub OnClick()
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument

        pApp = AppContext.MxApplication
        pMxDoc = pApp.Document
        ' The focus map is cast to IActiveView, and its transformation and screen display are kept
        ' for the key and draw handlers.
        mActiveView = pMxDoc.FocusMap

        mDisplayTransformation = mActiveView.ScreenDisplay.DisplayTransformation

        m_pActiveViewEvents = pMxDoc.FocusMap
        mScreenDisplay = mActiveView.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Dim errMsg As MsgBoxResult

        ' Depends on OnClick having set mDisplayTransformation. Without it, the call below throws
        ' and the Catch block reports the error.
        Try
            'set the key
            Dim pPoint As IPoint
            Dim pEnv As IEnvelope

            'Set Transform
            pPoint = mDisplayTransformation.ToMapPoint(mCurrentX, mCurrentY)
            ' A point's envelope has zero size. The expanded envelope is passed to the dialog
            ' together with the tolerances.
            pEnv = pPoint.Envelope
            pEnv.Expand(1.1, 1.1, True)

            'Tolerance settings
            If keyCode = System.Windows.Forms.Keys.S Then
                'erster Input Dialog 
                Dim NumInput As New InputDialog2
                Dim dTol1, dTol2 As Double
                Dim sResult As String

                'Deafult tolerance values
                dTol1 = SettingsAccess.Settings.DenATol1
                dTol2 = SettingsAccess.Settings.DenATol2

                sResult = NumInput.getModalResult("Please enter tolerances
(Tolerance 1 / Tolerance 2)
Densify", dTol1, dTol2, "", "", "", "", , , pEnv)

                'Convert tolerances
                If IsNumeric(Split(sResult, "/")(0)) Then
                    dTol1 = CDbl(Split(sResult, "/")(0))
                Else
                    'Error message
                    errMsg = MsgBox("Given tolerance is not a double number!", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                If IsNumeric(Split(sResult, "/")(1)) Then
                    dTol2 = CDbl(Split(sResult, "/")(1))
                Else
                    'Error message
                    errMsg = MsgBox("Given tolerance is not a double number!", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                'Check tolerance
                If dTol1 <= 0 Or dTol2 < 0 Then
                    'Error message
                    errMsg = MsgBox("Tolerances must be positive number!", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                'Save Settings
                SettingsAccess.Settings.DenATol1 = dTol1
                SettingsAccess.Settings.DenATol2 = dTol2
                SettingsAccess.Settings.Save()

            End If
        Catch ex As Exception
            errMsg = MsgBox(Err.Description & vbLf, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Left empty because tolerance entry is handled on key release in OnKeyUp.
    ''' </summary>
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim errMsg As MsgBoxResult
        Dim blnOk As Boolean
        Dim ref As Integer
        Dim pActiveView As IActiveView
        Dim pEditlayers As IEditLayers
        Dim pEditor As ESRI.ArcGIS.Editor.IEditor
        Dim rEnv As IEnvelope 'Envelope geometry
        Dim pFeatCls As IFeatureClass 'Input selectability
        Dim FeatColl As IFeatureCursor = Nothing
        Dim pFLayer As IFeatureLayer 'Input selectability
        Dim pGeoDataset As IGeoDataset
        Dim pRef As ISpatialReference
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim cursor As IMouseCursor
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim ivap As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pRubberBand As IRubberBand

        Dim bOpStarted As Boolean = False
        Try

            pEditor = EditorAccess.GetEditor()
            mBlnEdit = True

            Dim bPolygonDensify As Boolean
            Dim bParameters As Boolean
            ' Validates the current edit session through the helper; the result itself is not used
            ' further.
            Dim bEditing As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            Dim ptx As Double
            Dim pty As Double
            Dim pApp As IApplication

            'Initialize
            pApp = AppContext.MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap

            Dim pMapRef As ISpatialReference = pMap.SpatialReference
            pActiveView = pMap
            pEditlayers = pEditor

            pRubberBand = New RubberEnvelope
            ' Blocks until the user finishes dragging and returns the rectangle in map
            ' coordinates. Nothing returned means nothing is done.
            rEnv = pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing)

            mBlnEdit = False

            If rEnv Is Nothing Then Exit Sub

            pFLayer = pEditlayers.CurrentLayer
            pFeatCls = pFLayer.FeatureClass

            ptx = SettingsAccess.Settings.DenATol1
            pty = SettingsAccess.Settings.DenATol2

            'Tolerance settings
            bParameters = SettingsAccess.Settings.GenParEach

            ' With GenParEach set, the tolerances are asked for on every drag, parsed and checked
            ' as in OnKeyUp. Otherwise the saved values are used as they are.
            If bParameters Then
                'erster Input Dialog 
                Dim NumInput As New InputDialog2
                Dim sResult As String

                sResult = NumInput.getModalResult("Please enter tolerances
(Tolerance 1 / Tolerance 2)
Densify", ptx, pty, "", "", "", "", , , rEnv)

                'Convert tolerances
                If IsNumeric(Split(sResult, "/")(0)) Then
                    ptx = CDbl(Split(sResult, "/")(0))
                Else
                    'Error message
                    errMsg = MsgBox("Given tolerance is not a double number!", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                If IsNumeric(Split(sResult, "/")(1)) Then
                    pty = CDbl(Split(sResult, "/")(1))
                Else
                    'Error message
                    errMsg = MsgBox("Given tolerance is not a double number!", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                'Check tolerance
                If ptx <= 0 Or pty < 0 Then
                    'Error message
                    MsgBox("Tolerances must be positive number!", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                'Save Settings
                SettingsAccess.Settings.DenATol1 = ptx
                SettingsAccess.Settings.DenATol2 = pty
                SettingsAccess.Settings.Save()

            End If

            pGeoDataset = pFeatCls
            pRef = pGeoDataset.SpatialReference

            ' The rectangle is tagged with the map's spatial reference before it is projected into
            ' the feature class's reference, so that the search uses the data's own coordinates.
            rEnv.SpatialReference = pMapRef
            rEnv.Project(pRef)

            ' Counts the matching features first, so an empty rectangle exits before any edit
            ' operation is started. The count is also passed to ET_Densify.
            ref = LayerUtilities.ET_GetFeatureCountByGeometry(rEnv, pFeatCls, pRef, "Project")

            If ref <= 0 Then
                Exit Sub
            End If

            ivap = New InvalidArea
            ivap.Display = pEditor.Display

            ' Shift equal to 1, meaning Shift held without Ctrl or Alt, sets the polygon flag.
            If Shift = 1 Then
                bPolygonDensify = True
            Else
                bPolygonDensify = False
            End If

            'Clip see also Grid-Workarea
            FeatColl = LayerUtilities.ET_SearchByGeometry(rEnv, pFeatCls, pRef, "Project", "LayerAndAttributes")

            'Doit
            pEditor.StartOperation()
            bOpStarted = True
            cursor = New MouseCursor
            cursor.SetCursor(2) ' waiting cursor

            blnOk = PolylineOperations.ET_Densify(FeatColl, "Density_by_Angle", ptx, pty, pRef, pMapRef, ref, ivap, AppContext.MxApplication)

            ' Redraws every screen cache covered by the invalid area, which ET_Densify receives
            ' and can extend.
            ivap.Invalidate(esriScreenCache.esriAllScreenCaches)

            pEditor.StopOperation(m_caption)
            bOpStarted = False

            ' Refreshes any open attribute table of the layer so that it shows the edited
            ' features.
            TableWindowHelper.ET_RefreshTable(pFLayer)

            Exit Sub

        Catch ex As Exception
            If bOpStarted Then pEditor.AbortOperation()
            errMsg = MsgBox("Nr " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbLf & "Error within: OnMouseDown", MsgBoxStyle.OkOnly)
        Finally
            'Clean up
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(FeatColl)
            pEditor = Nothing
            pActiveView = Nothing
            rEnv = Nothing
            pRubberBand = Nothing
            pEditlayers = Nothing
            pFLayer = Nothing
            pFeatCls = Nothing
            pRef = Nothing
            ivap = Nothing
            cursor = Nothing
            pGeoDataset = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Only stores the pointer position; OnKeyUp reads it later.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        'Mover
        Dim errMsg As MsgBoxResult

        Try

            mCurrentX = X
            mCurrentY = Y

        Catch ex As Exception
            errMsg = MsgBox("Nr " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbLf & "Error within: OnMouseMove", MsgBoxStyle.OkOnly)

        End Try

    End Sub

    ''' <summary>
    ''' Left empty because the whole drag is handled inside OnMouseDown by TrackNew.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
End Namespace
