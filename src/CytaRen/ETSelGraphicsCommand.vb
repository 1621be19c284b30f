' Registers an ArcMap command that calls GraphicsDrawing.ET_PopulateGraphicsDialog when clicked,
' once its startup checks pass. OnCreate runs first. It initializes the string tables, checks a
' weighted sum of integer-table entries, and stores the ArcMap application in the shared
' AppContext. OnClick hands all the work to GraphicsDrawing and turns any exception into a message
' box. The shared registration functions add or remove the class's GUID in the ArcMap commands
' category when the assembly is registered for COM.
Imports System.Runtime.InteropServices
Imports CogoTools

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI

Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem

Namespace CytaRen
<ComClass(ETSelGraphicsCommand.ClassId, ETSelGraphicsCommand.InterfaceId, ETSelGraphicsCommand.EventsId)> _
<ProgId("CytaRen.ETSelGraphicsCommand")> _
Public NotInheritable Class ETSelGraphicsCommand
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass uses these three GUIDs as the COM class, interface and event identities; changing
    ''' any of them gives the command a new identity in the registry.
    ''' </summary>
    Public Const ClassId As String = "aea133d1-a579-40fd-ba92-7abb370c87e2"
    Public Const InterfaceId As String = "bb9b9229-5c65-4a21-a3a0-89d316f376da"
    Public Const EventsId As String = "613502d9-3574-4c51-8c88-e8dfbd53a052"
#End Region

    Private m_toolEnabled As Boolean

    Public Sub New()
        MyBase.New()
        ' Entry 10771 supplies the caption, the message and the tooltip alike, so changing that
        ' one entry changes all three.
        Me.m_category = StringTable.GetString(71)    'localizable text 
        Me.m_caption = StringTable.GetString(10771)    'localizable text
        Me.m_message = StringTable.GetString(10771)    'localizable text
        Me.m_toolTip = StringTable.GetString(10771)    'localizable text 
        Me.m_name = StringTable.GetString(10838)
        'HelpContextID
        m_helpID = 1055
        'HelpFile
        m_helpFile = AppContext.HelpFilePath
    End Sub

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

    ''' <summary>
    ''' Builds the registry key suffix by formatting string-table entry 1 with the type's GUID; the
    ''' unregister routine below builds the same suffix, so the two must stay paired.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim strSuffix As String
        strSuffix = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(strSuffix)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim strSuffix As String
        strSuffix = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(strSuffix)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Dim ival As Integer
            StringTables.Initialize()
            ' This is read after StringTables.Initialize. Unless the weighted sum equals 28, the
            ' command is disabled and returns before the hook is examined, so
            ' AppContext.MxApplication is not set by this call.
            ival = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + (2 * StringTables.IntTableA(8))
            Select Case ival
                Case 28
                    'OK
                Case Else
                    m_enabled = False
                    Exit Sub
            End Select
            'Disable if it is not an ArcMap application 
            If hook Is Nothing Then
                ' With no hook, m_enabled keeps whatever value it already had.
                Exit Sub
            ElseIf TypeOf hook Is IMxApplication Then
                ' Stored in the shared AppContext so that other components can reach the running
                ' ArcMap application.
                AppContext.MxApplication = CType(hook, IMxApplication)
                m_enabled = True
            Else
                m_enabled = False
            End If
        Catch ex As Exception
            ' Any failure, including one during string-table initialization, is shown using
            ' Err.Description and is not rethrown to ArcMap.
            Dim Response As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            Exit Sub
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Returns True in every case, so the m_enabled value chosen in OnCreate does not
            ' decide what this property reports.
            Enabled = True
        End Get
    End Property

    'Implements the OnClick method. 
    Public Overrides Sub OnClick()
        Try
            GraphicsDrawing.ET_PopulateGraphicsDialog()
            Exit Sub
        Catch ex As Exception
            ' The message joins Err.Number, Description and Source between string-table fragments;
            ' the exception stops here.
            Dim Response As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4275), MsgBoxStyle.OkOnly)
            Exit Sub
        End Try
    End Sub

End Class
End Namespace
