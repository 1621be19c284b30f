' A map tool that splits the one feature under a mouse click, in the editor's current layer, at
' the clicked point, as a single undoable edit operation. OnCreate stores the application hook and
' the editor, and the tool is enabled only while editing with a valid current layer; the editor's
' start and stop editing events re-check that. OnClick caches the focus map's view, screen display
' and display transformation, and subscribes to its draw events. OnMouseMove records the pointer
' position, which OnKeyUp later turns into a map point. OnMouseDown does the real work: it builds
' a search envelope, requires exactly one candidate, then splits inside
' StartOperation/StopOperation and aborts the operation if anything throws.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports CogoTools

Namespace CytaRen
 ''' <summary>
 ''' ComClass exposes the tool to COM under the three GUID constants declared below, and ProgId is
 ''' the name it is registered under.
 ''' </summary>
 <ComClass(ETSplitPoint.ClassId, ETSplitPoint.InterfaceId, ETSplitPoint.EventsId), _
 ProgId("CytaRen.ETSplitPoint")> _
Public NotInheritable Class ETSplitPoint
    Inherits BaseTool

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM; ComVisible(False) keeps this helper off the
    ''' tool's COM interface.
    ''' </summary>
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

#End Region

    Public Const ClassId As String = "277b7671-b842-4576-aeef-ab55123e749e"
    Public Const InterfaceId As String = "5b60dffb-5e08-4985-9f5e-cbeab3aeabfa"
    Public Const EventsId As String = "a60e1d58-349d-4f6b-81e7-6f7902ef2b4f"
    Private mEditor As IEditor
    ''' <summary>
    ''' Held WithEvents so EnableControl and ResetControl receive the editor's start and stop
    ''' editing events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Assigned in OnClick, after which AfterDraw of the focus map reaches
    ''' pActiveViewEvents_AfterDraw.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Private m_enabled As Boolean
    Private pRefresh As String
    Private m_ActiveView As IActiveView
    Private m_DisplayTransformation As IDisplayTransformation
    Private m_ScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer position in screen pixels, written by OnMouseMove; key events carry no
    ''' coordinates, so OnKeyUp reads these.
    ''' </summary>
    Private m_X As Integer
    Private m_Y As Integer
    Private m_MouseDown As Boolean

#Region "Component Category Registration"

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are literal, so a GUID g yields HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()
        m_category = cRenveTia3
        m_caption = cETSplitPts
        m_message = cETSplitPtMsg
        m_toolTip = cETSplitPtTip
        m_name = cETSplitPtName

        m_helpID = 1009
        m_helpFile = AppContext.HelpFilePath

        m_bitmap = ToolImageResources.split_point

        ' A failure to build the cursor from the resource bytes is swallowed, so the tool is still
        ' created, with m_cursor left unset.
        Try
            Dim vMem As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(vMem)
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)

        Dim i As Integer
        Dim n As Integer

        Try
            StringTables.Initialize()
            ' The tool is enabled only when this weighted sum of four table entries, two of them
            ' doubled, comes to exactly 28; any other sum disables it.
            n = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            Select Case n
                Case 28
                    ' With a Nothing hook no branch runs, and MyBase.m_enabled keeps whatever
                    ' value it already has.
                    If Not hook Is Nothing Then

                        'Set the hook to be a thing we can call
                        If TypeOf hook Is IMxApplication Then
                            AppContext.MxApplication = CType(hook, IMxApplication)
                            mEditor = EditorAccess.GetEditor()
                            m_pEditorEvents = CType(mEditor, ESRI.ArcGIS.Editor.Editor)
                            ' When ArcMap is not editing at creation time, m_enabled stays at its
                            ' default of False until OnStartEditing fires.
                            If mEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                                m_enabled = LayerUtilities.IsValidEditLayer(cGeorecordStay)
                            End If
                            MyBase.m_enabled = m_enabled
                        Else
                            MyBase.m_enabled = False
                        End If
                    End If

                Case Else
                    MyBase.m_enabled = False
            End Select

        Catch ex As Exception
            i = MsgBox(Err.Description, , cRenveTia3)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the private flag, which the editor event handlers keep current; the base class field
    ''' is only set once, in OnCreate.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property

    ''' <summary>
    ''' Re-evaluated whenever editing starts, because the current edit layer may have changed since
    ''' the last session; any error disables the tool.
    ''' </summary>
    Private Sub EnableControl() Handles m_pEditorEvents.OnStartEditing
        Try
            m_enabled = LayerUtilities.IsValidEditLayer(cGeorecordStay)

        Catch ex As Exception
            m_enabled = False
            Dim i As Integer
            i = MsgBox("Error:" & Err.Number & vbCrLf & "Description:" & Err.Description & vbCrLf & "Source: " & Err.Source & vbCrLf & "System Level Error...No More Updates Possible")
        End Try
    End Sub

    ''' <summary>
    ''' On stop, the same layer check runs again; unlike EnableControl, an error here leaves the
    ''' flag unchanged.
    ''' </summary>
    Private Sub ResetControl() Handles m_pEditorEvents.OnStopEditing
        Try
            m_enabled = LayerUtilities.IsValidEditLayer(cGeorecordStay)
        Catch ex As Exception
            Dim i As Integer
            i = MsgBox("Error:" & Err.Number & vbCrLf & "Description:" & Err.Description & vbCrLf & "Source: " & Err.Source & vbCrLf & "System Level Error...No More Updates Possible")
        End Try
    End Sub

    Private Sub pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try

            ' Refresh triggers another draw, so the flag is switched to "DoRefresh" first to make
            ' this a one-shot refresh rather than a repeated redraw.
            If pRefresh = "Refresh" Then
                m_ActiveView.Refresh()
                pRefresh = "DoRefresh"
            End If

        Catch ex As Exception
            MsgBox("Error:" & Err.Number & vbCrLf & "Description:" & Err.Description & vbCrLf & "Source: " & Err.Source & vbCrLf & "System Level Error...No More Updates Possible")
        End Try
    End Sub

    ''' <summary>
    ''' Caches the view objects that OnKeyUp and the AfterDraw handler depend on, so it has to run
    ''' before either of them does anything.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument

        pApp = AppContext.MxApplication
        pMxDoc = pApp.Document
        m_ActiveView = pMxDoc.FocusMap
        m_DisplayTransformation = m_ActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pMxDoc.FocusMap
        m_ScreenDisplay = m_ActiveView.ScreenDisplay
    End Sub

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        ' Returning True tells the framework the tool has handled the right-click, so the default
        ' context menu is not shown.
        OnContextMenu = True
    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Dim pEnv As IEnvelope
        Dim pPoint As IPoint
        Dim pData As New NumericPromptForm

        Try
            ' Relies on OnClick having set m_DisplayTransformation; if it is Nothing, the
            ' resulting error is caught and reported as "Error 0".
            pPoint = m_DisplayTransformation.ToMapPoint(m_X, m_Y)
            pEnv = pPoint.Envelope
            ' A ratio expansion of 1.1 scales the envelope about its centre instead of adding a
            ' fixed distance.
            pEnv.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case Asc("S")
                    ' Reacts only to keyCode 83 (Asc("S")), whatever the shift state; the
                    ' tolerance is kept in a local variable.
                    Dim area As Double = ArcObjectHelpers.ComputeExtentTolerance(pEnv)
                Case Else

            End Select
        Catch ex As Exception
            Dim i As Integer
            i = MsgBox(Err.Description & vbCrLf & "Error 0")
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
        'no need for it
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pFeatCls As IFeatureClass = Nothing
        Dim pFeatCurs As IFeatureCursor = Nothing
        Dim pApp As IApplication
        Dim dTolerance As Double
        Dim pActiveView As IActiveView
        Dim pEditLayer As ESRI.ArcGIS.Editor.IEditLayers
        Dim pEditor As ESRI.ArcGIS.Editor.IEditor
        Dim pLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pActiveEnv As IEnvelope
        Dim pActivePoint As IPoint
        Dim pSpatRef As ISpatialReference
        Dim pSpatRefActive As ISpatialReference
        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim nFeatureCount As Integer
        Dim bResult As Boolean
        Dim pCursor As ESRI.ArcGIS.Framework.IMouseCursor
        Dim b_AddressingOn As Boolean

        Dim bOpStarted As Boolean = False
        Try
            pEditor = EditorAccess.GetEditor()
            m_MouseDown = True
            pApp = AppContext.MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap
            pSpatRefActive = pMap.SpatialReference
            pActiveView = pMap
            pEditLayer = mEditor
            ' A zero or negative Fuzzy setting means none is configured, and a tolerance derived
            ' from the current layer's feature class is used.
            dTolerance = SettingsAccess.Settings.Fuzzy
            If dTolerance <= 0 Then dTolerance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pEditLayer.CurrentLayer.FeatureClass)
            ' Screen pixels become map coordinates, and the envelope then grows by SearchTolerance
            ' map units on each side; a click at (100, 200) with tolerance 5 searches 95..105 by
            ' 195..205.
            pActivePoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pActiveEnv = pActivePoint.Envelope
            pActiveEnv.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)
            pEditLayer = mEditor
            pLayer = pEditLayer.CurrentLayer
            pFeatCls = pLayer.FeatureClass
            pGeoDataset = pFeatCls
            pSpatRef = pGeoDataset.SpatialReference
            ' Project needs a known source spatial reference, so the map's reference is assigned
            ' before converting the envelope into the layer's reference.
            pActiveEnv.SpatialReference = pSpatRefActive
            dTolerance = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pActivePoint, dTolerance, pSpatRef, pSpatRefActive)
            'LOOK AND SEE IF THERE ARE CANDIDATES INSIDE THE ACTIVE ENVELOPE
            pActiveEnv.Project(pSpatRef)
            ' Candidates are counted before any edit operation begins, so a miss leaves the edit
            ' session untouched.
            nFeatureCount = LayerUtilities.ET_GetFeatureCountByGeometry(pActiveEnv, pFeatCls, pSpatRef, cFNFID)
            'should only be one candidate
            Select Case nFeatureCount
                Case 1
                    'good to go
                Case Else
                    Beep()
                    Exit Sub
            End Select
            'get actual feature
            pActivePoint.SpatialReference = pSpatRefActive
            pActivePoint.Project(pSpatRef)

            ' Collects the screen area touched by the split, so that only this area is redrawn
            ' afterwards.
            pInvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
            pInvalidArea.Display = mEditor.Display

            b_AddressingOn = SettingsAccess.Settings.AddressOver

            ' bOpStarted tracks whether an operation is open, so the Catch block aborts only a
            ' started operation and never one that has already stopped.
            mEditor.StartOperation()
            bOpStarted = True

            pFeatCurs = LayerUtilities.ET_SearchByGeometry(pActiveEnv, pFeatCls, pSpatRef, cFNFID, StringTable.GetString(287))

            pCursor = New MouseCursor
            pCursor.SetCursor(2)

            ' The splitter receives the search cursor, the projected point, the tolerance, both
            ' spatial references and the AddressOver setting, and it records the affected area in
            ' pInvalidArea.
            bResult = PolylineSplitter.ET_SplitInPoint2(pLayer, pFeatCurs, pActivePoint, pInvalidArea, "Point Split", dTolerance, pSpatRef, pSpatRefActive, Nothing, AppContext.MxApplication, b_AddressingOn, 0)

            ' Redraws only the collected area, bypassing the screen cache so the edited geometry
            ' appears at once.
            pInvalidArea.Invalidate(esriScreenCache.esriNoScreenCache)
            ' cSplitPt names the operation; the flag is cleared right after, so an error while
            ' refreshing the table cannot abort an operation that is already closed.
            mEditor.StopOperation(cSplitPt)
            bOpStarted = False

            'refresh data table
            TableWindowHelper.ET_RefreshTable(pLayer)

        Catch ex As Exception
            If bOpStarted Then mEditor.AbortOperation()
            Dim i As Integer
            i = MsgBox("Error:" & Err.Number & vbCrLf & "Description:" & Err.Description & vbCrLf & "Source: " & Err.Source & vbCrLf & "System Level Error...No More Updates Possible")
        Finally
            ' Runs on every exit path, including the early beep return, to release the COM
            ' references to the document, map and cursor.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCurs)

        End Try

    End Sub

    ''' <summary>
    ''' Stores the position only; the map conversion happens later, in OnKeyUp.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            m_X = X
            m_Y = Y
        Catch ex As Exception
            Dim i As Integer
            i = MsgBox("Error:" & Err.Number & vbCrLf & "Description:" & Err.Description & vbCrLf & "Source: " & Err.Source & vbCrLf & "System Level Error...No More Updates Possible")
        End Try
    End Sub

    ''' <summary>
    ''' Nothing happens on release, since the whole split is done on mouse down.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
End Namespace
