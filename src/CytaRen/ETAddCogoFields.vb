' Adds the COGO attribute fields to a feature layer the user picks, as an ArcMap command. OnCreate
' and the Enabled property both gate the command on a weighted sum of four entries from
' StringTables.IntTableA. Enabled also turns the command off while an edit session is open.
' OnClick asks for a layer name through ComboPromptWithFlagsForm, resolves it with LayerUtilities,
' and passes the layer to CogoFunctions.ET_AddCogoFields together with the linear and angular
' precision from the settings. It reports failure or success in a message box. The shared
' registration methods add the class to the ArcMap command category when the assembly is
' COM-registered, and remove it when unregistered.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports CogoTools

Namespace CytaRen
<ComClass(ETAddCogoFields.ClassId, ETAddCogoFields.InterfaceId, ETAddCogoFields.EventsId), ProgId("CytaRen.ETAddCogoFields")> Public NotInheritable Class ETAddCogoFields
    Inherits BaseCommand

#Region "GUIDs"
    Public Const ClassId As String = "5b5789b6-c537-4420-a004-12fee8c59411"
    Public Const InterfaceId As String = "d553c3a1-bab1-482b-ae30-05cc8faac672"
    Public Const EventsId As String = "c29d8235-c47d-4240-badd-de97e426dd4f"
#End Region
#Region "Private Data"
    Private m_editor As IEditor
    ''' <summary>
    ''' Declared WithEvents, so assigning the editor in OnCreate attaches the start and stop editing
    ''' handlers below.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Copied into m_enabled when OnCreate receives an ArcMap application hook.
    ''' </summary>
    Private m_commandEnabled As Boolean
#End Region

    ''' <summary>
    ''' Category, caption, message, name and tooltip all come from StringTable by number, and entry
    ''' 4347 serves as both the message and the tooltip.
    ''' </summary>
    Public Sub New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(4316)
        m_message = StringTable.GetString(4347)
        m_toolTip = StringTable.GetString(4347)
        m_name = StringTable.GetString(4452)
        m_helpID = 1045
        m_helpFile = AppContext.HelpFilePath
        m_checked = False
        m_bitmap = ToolImageResources.cogofields_1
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
        ' The key is the format string at StringTable entry 1 with the class GUID substituted.
        ' Unregistration builds the identical key, so both calls address the same entry.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            Dim chk As Integer
            ' The table must be initialized before IntTableA is read. Entries 5 and 8 count twice.
            ' If each of the four entries held 3, the sum would be 2*3+3+3+2*3 = 18, which is not
            ' 28, so the command is disabled and the hook is never stored.
            StringTables.Initialize()
            chk = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If chk <> 28 Then
                m_enabled = False
                m_commandEnabled = False
                Exit Sub
            End If

            ' A Nothing hook leaves m_enabled unchanged, and any hook other than IMxApplication
            ' disables the command. The application is stored in AppContext so OnClick can reach
            ' the document later.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_editor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_editor, Editor)
                    m_enabled = m_commandEnabled
                Else
                    m_enabled = False
                End If
            End If


        Catch ex As Exception
            ' Any setup exception is shown with the current Err description under the category
            ' caption and is otherwise swallowed.
            Dim msgResult As MsgBoxResult = MsgBox(Err.Description, , StringTable.GetString(71))
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Try

                Dim chk As Integer
                StringTables.Initialize()
                chk = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
                If chk <> 28 Then
                    ' Assigning to the property name sets the value that Exit Property returns.
                    Enabled = False
                    Exit Property
                End If

                Dim ed As IEditor
                ' If no editor comes back, reading EditState throws and the Catch returns False.
                ' Otherwise the command is enabled in every edit state except active editing.
                ed = EditorAccess.GetEditor()
                Select Case ed.EditState
                    Case esriEditState.esriStateEditing
                        Enabled = False
                    Case Else
                        Enabled = True
                End Select
            Catch
                Return False
            End Try

        End Get
    End Property

    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
    End Sub

    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
    End Sub

    Public Overrides Sub OnClick()
        Dim cmd As ComboPromptWithFlagsForm
        Dim mxdoc As IMxDocument = Nothing
        Dim map As IMap = Nothing
        Dim flayerName As String
        Dim a1 As IEnvelope
        Dim pFeatLayer As IFeatureLayer
        Dim pEditLayers As IEditLayers = Nothing
        Dim lp As Integer
        Dim la As Integer


        Try
            Dim app As IApplication

            app = CType(AppContext.MxApplication, IApplication)
            mxdoc = CType(app.Document, IMxDocument)
            map = mxdoc.FocusMap

            Dim sRef As ISpatialReference
            sRef = map.SpatialReference
            a1 = mxdoc.ActiveView.Extent

            cmd = New ComboPromptWithFlagsForm
            ' The modal prompt returns a layer name string. An empty result ends the command
            ' without any message.
            flayerName = cmd.getModalResult(StringTable.GetString(3974), StringTable.GetString(4005), String.Empty, a1, StringTable.GetString(4030), False, True)


            If Len(flayerName) = 0 Then Exit Sub
            pFeatLayer = LayerUtilities.getFeatureLayerByname(flayerName)

            ' A name that matches no feature layer shows message 4039 and stops.
            If pFeatLayer Is Nothing Then
                Dim missingResult As MsgBoxResult = MsgBox(StringTable.GetString(4039), , Nothing)
                Exit Sub
            End If

            ' The precision values from the saved settings are passed straight through.
            ' ET_AddCogoFields reports success as a Boolean, and False shows message 4183 and
            ' stops.
            lp = SettingsAccess.Settings.cogoLinPrec
            la = SettingsAccess.Settings.cogoAngPrec
            Dim gstat As Boolean
            gstat = CogoFunctions.ET_AddCogoFields(pFeatLayer, lp, la)
            If Not gstat Then
                Dim failedResult As MsgBoxResult = MsgBox(StringTable.GetString(4183), , Nothing)
                Exit Sub
            End If


            ' The success message appends the layer's name to StringTable entry 4232.
            Dim doneResult As MsgBoxResult = MsgBox(StringTable.GetString(4232) & pFeatLayer.Name, , Nothing)

        Catch
            ' The error text joins the Err number, description and source, each after its own
            ' string-table label, and ends with entry 4275.
            Dim errorResult As MsgBoxResult = MsgBox((StringTable.GetString(339) & Err.Number) + (StringTable.GetString(352) & Err.Description) + (StringTable.GetString(357) & Err.Source) & StringTable.GetString(4275), , Nothing)
        Finally
            ' Finally runs on every exit, including the early Exit Sub returns, and releases the
            ' document and map COM references.
            ArcObjectHelpers.ET_ReleaseObject(mxdoc)
            ArcObjectHelpers.ET_ReleaseObject(map)
            a1 = Nothing
        End Try
    End Sub
End Class
End Namespace
