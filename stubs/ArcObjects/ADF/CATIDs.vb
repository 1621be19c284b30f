' Part of the stand-in for ArcObjects (ESRI.ArcGIS.ADF.CATIDs): a plain stand-in for the component
' category registrars, written for this project. It is not ESRI's code. Register/Unregister record the
' registry keys in a shared list instead of writing the registry.
Option Strict Off

Imports System.Collections.Generic

Namespace ESRI.ArcGIS.ADF.CATIDs

    ''' <summary>The shared record of category registrations: (category, key) pairs still registered.</summary>
    Public NotInheritable Class CategoryRegistry
        Private Shared ReadOnly s_entries As New List(Of KeyValuePair(Of String, String))

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Entries As IList(Of KeyValuePair(Of String, String))
            Get
                SyncLock s_entries
                    Return s_entries.ToArray()
                End SyncLock
            End Get
        End Property

        Friend Shared Sub Register(category As String, regKey As String)
            SyncLock s_entries
                Dim e As New KeyValuePair(Of String, String)(category, regKey)
                If Not s_entries.Contains(e) Then s_entries.Add(e)
            End SyncLock
        End Sub

        Friend Shared Sub Unregister(category As String, regKey As String)
            SyncLock s_entries
                s_entries.Remove(New KeyValuePair(Of String, String)(category, regKey))
            End SyncLock
        End Sub

        Public Shared Function IsRegistered(category As String, regKey As String) As Boolean
            SyncLock s_entries
                Return s_entries.Contains(New KeyValuePair(Of String, String)(category, regKey))
            End SyncLock
        End Function

        Public Shared Sub Clear()
            SyncLock s_entries
                s_entries.Clear()
            End SyncLock
        End Sub
    End Class

    Public NotInheritable Class MxCommands
        Private Sub New()
        End Sub

        Public Shared Sub Register(regKey As String)
            CategoryRegistry.Register("MxCommands", regKey)
        End Sub

        Public Shared Sub Unregister(regKey As String)
            CategoryRegistry.Unregister("MxCommands", regKey)
        End Sub
    End Class

    Public NotInheritable Class MxCommandBars
        Private Sub New()
        End Sub

        Public Shared Sub Register(regKey As String)
            CategoryRegistry.Register("MxCommandBars", regKey)
        End Sub

        Public Shared Sub Unregister(regKey As String)
            CategoryRegistry.Unregister("MxCommandBars", regKey)
        End Sub
    End Class

    ''' <summary>Spelled as the project's code spells it.</summary>
    Public NotInheritable Class MxTools
        Private Sub New()
        End Sub

        Public Shared Sub Register(regKey As String)
            CategoryRegistry.Register("MxTools", regKey)
        End Sub

        Public Shared Sub Unregister(regKey As String)
            CategoryRegistry.Unregister("MxTools", regKey)
        End Sub
    End Class

    ''' <summary>Spelled as the project's code spells it.</summary>
    Public NotInheritable Class MxExtensions
        Private Sub New()
        End Sub

        Public Shared Sub Register(regKey As String)
            CategoryRegistry.Register("MxExtensions", regKey)
        End Sub

        Public Shared Sub Unregister(regKey As String)
            CategoryRegistry.Unregister("MxExtensions", regKey)
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.ADF
End Namespace
