' Implements an ArcMap command that asks the user for a graphic name in a modal prompt and passes
' it to GraphicsDrawing.ChangeGraphicName. OnCreate must run first: it initializes the string
' tables, runs the check on them, and stores the hooked application in AppContext.MxApplication,
' which OnClick then reads. The shared registration functions add the class to ArcMap's MxCommands
' category when the assembly is registered for COM.
Imports CogoTools

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices

Namespace CytaRen
''' <summary>
''' The three GUID constants and the ProgId give the class its COM identity, so ArcMap can create it
''' by name.
''' </summary>
<ComClass(ETRenameGraphicsCommand.ClassId, ETRenameGraphicsCommand.InterfaceId, ETRenameGraphicsCommand.EventsId), ProgId("CytaRen.ETRenameGraphicsCommand")> _
Public NotInheritable Class ETRenameGraphicsCommand
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "7172b338-9c4b-4c78-a611-671764e0859a"
    Public Const InterfaceId As String = "759d9f73-d996-4f4a-a033-d520909d2d91"
    Public Const EventsId As String = "91fe4c01-0faf-4029-a185-71aa5341a3f2"
#End Region
    Private m_blnCommandEnabled As Boolean

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
        ' All display text comes from StringTable lookups, so wording changes belong in the table
        ' rather than here.
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(10649)
        m_message = StringTable.GetString(10649)
        m_toolTip = StringTable.GetString(10649)
        m_name = StringTable.GetString(10724)
        m_helpID = 1053
        m_helpFile = AppContext.HelpFilePath
    End Sub

    ''' <summary>
    ''' Runs during COM registration of the assembly, so the command shows up among ArcMap commands
    ''' without manual setup.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Overloads Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Overloads Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The category key is built by formatting the class GUID into a template from StringTable
        ' entry 1. Unregistration builds the same key, so the two must stay in step.
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' Check for Valid License
            StringTables.Initialize()
            ' When this weighted sum of four table entries differs from 28, the command is
            ' disabled and returns before the application reference is stored.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                ' If the license is not valid do not enable command
                Me.m_enabled = False
                Exit Sub
            End If

            ' A null hook leaves m_enabled as it was.
            If (hook Is Nothing = False) Then
                If TypeOf hook Is IMxApplication Then
                    ' Get reference to application
                    AppContext.MxApplication = hook
                    Me.m_enabled = True

                Else
                    Me.m_enabled = False
                End If
            End If

        Catch ex As Exception
            ' Setup failures are reported in a message box rather than thrown back to ArcMap.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' The reported enabled state does not depend on m_enabled or on any edit session.
            Return True
        End Get

    End Property

    Public Overrides Sub OnClick()
        Dim ret As Boolean
        Dim pInput As New ModalInputForm
        Dim pActiveView As IActiveView
        Dim pEnvelope As IEnvelope
        Dim pPoint As IPoint
        Dim pDoc As IMxDocument = Nothing

        Try
            Dim oldName As String
            Dim app As IApplication = AppContext.MxApplication
            pDoc = app.Document

            pActiveView = CType(pDoc.FocusMap, IActiveView)
            pEnvelope = pActiveView.Extent
            pPoint = pEnvelope.UpperLeft
            ' A point's Envelope has zero area, so the prompt is anchored at the upper-left corner
            ' of the focus map's visible extent.
            pEnvelope = pPoint.Envelope

            oldName = pInput.getModalResult(StringTable.GetString(10531), StringTable.GetString(10548), StringTable.GetString(10551), False, pEnvelope)
            ' Empty or whitespace-only input cancels without attempting a rename.
            If Len(Trim(oldName)) = 0 Then Exit Sub

            ret = GraphicsDrawing.ChangeGraphicName(oldName)

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(10560))
        Finally
            ' Finally also runs after the early Exit Sub, so the document reference is released on
            ' every path.
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
            pActiveView = Nothing
            pEnvelope = Nothing
            pPoint = Nothing
            pEnvelope = Nothing
        End Try


    End Sub

End Class
End Namespace
