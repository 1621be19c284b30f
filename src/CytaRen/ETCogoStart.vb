' Provides the ArcMap command that opens the coordinate-geometry form, one CogoForm kept in
' AppContext.ExtensionHost and shared with the editing tools that fill it. A click creates the
' form on first use, hands it the application display and current map document, and shows it.
' Editor events keep the enabled flag in step with the edit session and close and clear the shared
' form whenever editing starts or stops, so each session gets a new form on the next click.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports System.Runtime.InteropServices
Imports CogoTools

Namespace CytaRen
 <ComClass(ETCogoStart.ClassId, ETCogoStart.InterfaceId, ETCogoStart.EventsId), _
 ProgId("CytaRen.ETCogoStart")> _
Public NotInheritable Class ETCogoStart
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "6bed7b2a-a9f7-4155-9d50-0c60433c5577"
    Public Const InterfaceId As String = "dc0ca284-8f94-4504-9c6c-5f395999ab9d"
    Public Const EventsId As String = "01c8ca6d-7a4e-46d0-9546-3b0d1c0e1458"
#End Region

#Region "Private Member Variables"
    ''' <summary>
    ''' Editor from OnCreate, cast in OnClick to IEditLayers to reach the current edit layer.
    ''' </summary>
    Dim m_editor As IEditor
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Returned by Enabled; False until an edit session starts and the layer check passes, and
    ''' cleared again when editing stops or the check throws.
    ''' </summary>
    Dim m_blnEnable As Boolean
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' This function exists to suppress an ArcGIS warning dialog:
        ' "To use this command it must be installed as part of the ... group"
        ' This dialog will appear the first time an extension-based command
        ' is called from a group for which IItem::Group has not been set to TRUE.

        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Same key pattern as the other tool: string-table entry 1 formatted with this class's
        ' GUID, added to or removed from the ArcMap commands category.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()

        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(5868)
        MyBase.m_message = StringTable.GetString(5895)
        MyBase.m_toolTip = StringTable.GetString(5895)
        MyBase.m_name = StringTable.GetString(5946)
        MyBase.m_checked = False
        MyBase.m_helpID = 1043
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.cogoStart_2 'Bitmap must 16x16 with a 24-bit color 

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            StringTables.Initialize()
            ' Same integer-table check as the set-start tool: if the weighted sum is not 28 the
            ' command is disabled before any editor wiring.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then

                MyBase.m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = hook
                    m_editor = EditorAccess.GetEditor()
                    ' Storing the editor in the WithEvents field connects the editing handlers;
                    ' m_enabled is copied from m_blnEnable, which is still False at this point.
                    Me.m_pEditorEvents = m_editor
                    MyBase.m_enabled = m_blnEnable
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , StringTable.GetString(71))
        End Try


    End Sub

    ''' <summary>
    ''' ArcMap reads this rather than the base flag, so the button follows m_blnEnable.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_blnEnable
        End Get
    End Property

    ''' <summary>
    ''' A new edit session rechecks the layers and closes any form left from before, so the next
    ''' click builds a fresh CogoForm; a failure disables the command.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing

        Try

            m_blnEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
            If Not AppContext.ExtensionHost Is Nothing Then
                AppContext.ExtensionHost.Close()
                AppContext.ExtensionHost = Nothing
            End If

        Catch ex As Exception
            m_blnEnable = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try

    End Sub

    ''' <summary>
    ''' Same check and form reset as OnStartEditing, but a thrown check leaves the flag unchanged.
    ''' </summary>
    Private Sub RefreshEnabledState()

        Try

            m_blnEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
            If Not AppContext.ExtensionHost Is Nothing Then
                AppContext.ExtensionHost.Close()
                AppContext.ExtensionHost = Nothing
            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try
    End Sub

    ''' <summary>
    ''' Stopping editing disables the command without a layer check and closes the shared form, so
    ''' no form outlives its edit session.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing

        Try

            m_blnEnable = False
            If Not AppContext.ExtensionHost Is Nothing Then
                AppContext.ExtensionHost.Close()
                AppContext.ExtensionHost = Nothing
            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try

    End Sub

    ''' <summary>
    ''' Reads the current edit layer before touching the form; with no current layer the
    ''' FeatureClass access throws, the error is reported and no form is shown.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers = Nothing
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pSR As ISpatialReference
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pMouseCursor As IMouseCursor
        Dim pMxDoc As IMxDocument = Nothing
        Dim pInvalidArea As IInvalidArea

        Try

            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pEditLayers = CType(m_editor, ESRI.ArcGIS.Editor.IEditLayers) 'Dynamic Cast
            pLayer = pEditLayers.CurrentLayer
            pFeatureClass = pLayer.FeatureClass
            pGeoDataset = CType(pFeatureClass, IGeoDataset) 'Dynamic Cast
            pSR = pGeoDataset.SpatialReference

            ' A form is created only when none is held, so repeated clicks reuse and re-show the
            ' same instance with its display and document reassigned.
            If AppContext.ExtensionHost Is Nothing Then
                AppContext.ExtensionHost = New CogoForm
            End If
            With AppContext.ExtensionHost
                .AppDisplay = AppContext.MxApplication.Display
                .MxDocument = pMxDoc
                .Show()
            End With

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(5289))
        Finally
            pMxDoc = Nothing
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            pEditLayers = Nothing
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pLayer = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pFeatureClass = Nothing
            pGeoDataset = Nothing
            pSR = Nothing
        End Try

    End Sub

End Class
End Namespace
