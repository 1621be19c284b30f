' Holds the ArcMap document and application handed to it. When its run panel is clicked, it opens
' the settings dialog on the tab remembered in the settings and captions the dialog's two buttons
' according to that tab.
Imports ESRI.ArcGIS.ArcMapUI
Imports CogoTools

Namespace CytaRen
Public Class frmETGTCommand
    Private pApplication As ESRI.ArcGIS.Framework.IApplication
    Private pMDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Public WriteOnly Property Doc() As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Set(ByVal value As ESRI.ArcGIS.ArcMapUI.IMxDocument)
            pMDoc = value
        End Set
    End Property
    Public WriteOnly Property Application() As ESRI.ArcGIS.Framework.IApplication
        Set(ByVal value As ESRI.ArcGIS.Framework.IApplication)
            pApplication = value
        End Set
    End Property

    Private Sub RunPanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunPanel.Click

        Try
            Using frmETGTCommandRes As New SettingsForm
            frmETGTCommandRes.TabSettings.SelectedIndex = SettingsAccess.Settings.CurTab
            ' Tab index 4 gets its own pair of button captions, and every other tab shares the
            ' second pair.
            If SettingsAccess.Settings.CurTab = 4 Then
                'comando SELECT BY GRID MAPSHEET
                frmETGTCommandRes.CmdDefaults.Text = StringTable.GetString(124338)
                frmETGTCommandRes.CmdApply.Text = StringTable.GetString(124377)
            Else
                'altri comandi 
                frmETGTCommandRes.CmdDefaults.Text = StringTable.GetString(123844)
                frmETGTCommandRes.CmdApply.Text = StringTable.GetString(123810)
            End If
            Dim rFCM As System.Windows.Forms.DialogResult
            ' The Using block disposes the modal dialog once ShowDialog returns. Any error while
            ' opening it is shown in a message box.
            rFCM = frmETGTCommandRes.ShowDialog()
            End Using
        Catch ex As Exception
            'Standard Error Message for ArcGIS Defense
            Dim y = MsgBox(Err.Description)
        End Try
    End Sub

End Class
End Namespace
