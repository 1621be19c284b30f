' Provides an ArcMap command that rebuilds part of a named command bar when clicked: it removes
' six commands identified by table-string UIDs, reinserts one of them at a menu's position and
' makes it the current tool. OnCreate gates the command with a fixed sum test and stores the
' application hook in shared AppContext, which OnClick then reads. The registration functions add
' the class to ArcMap's commands category during COM registration. Errors in OnClick are shown in
' a message box rather than propagated.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.CatalogUI
Imports CogoTools

Namespace CytaRen
<ComClass(generalize.ClassId, generalize.InterfaceId, generalize.EventsId), ProgId("CytaRen.generalize")> _
Public NotInheritable Class generalize
  Inherits BaseCommand

#Region "COM GUIDs"
  Public Const ClassId As String = "8641b474-9adc-4c51-a31c-daa684080bf9"
  Public Const InterfaceId As String = "1dbac461-7093-4cdb-a44b-661601b92385"
  Public Const EventsId As String = "35d239fe-43d4-4602-b722-fc2cee67f465"
#End Region

#Region "COMRegistration Function(s)"
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub RegisterFunction(ByVal registerType As Type)
    ArcGISCategoryRegistration(registerType)
  End Sub

  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub UnregisterFunction(ByVal registerType As Type)
    ArcGISCategoryUnregistration(registerType)
  End Sub

  Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
    Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
    MxCommands.Register(regKey)
  End Sub

  Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
    Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
    MxCommands.Unregister(regKey)
  End Sub
#End Region

  Public Sub New()
    MyBase.new()
    MyBase.m_category = StringTable.GetString(71)
    MyBase.m_caption = StringTable.GetString(27401)
    MyBase.m_message = StringTable.GetString(29251)
    MyBase.m_toolTip = StringTable.GetString(29251)
    MyBase.m_name = StringTable.GetString(29644)  'unique id, non-localizable (e.g. "MyCategory_MyCommand")
    MyBase.m_helpID = 1010
    m_checked = False
    MyBase.m_bitmap = ToolImageResources.generalize7
  End Sub

  Public Overrides Sub OnCreate(ByVal hook As Object)

    StringTables.Initialize()
    ' Weights entries 5 and 8 by two and adds entries 2 and 9; unless the sum is exactly 28 the
    ' command is disabled and the hook is never stored.
    Dim checkValue As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)

    If checkValue <> 28 Then
      m_enabled = False
      Return
    End If

    ' With no hook the enabled state is left as it was and AppContext keeps its previous value.
    If hook Is Nothing Then
      Return
    End If

    ' Stored in shared AppContext so OnClick can reach the application and its document.
    AppContext.MxApplication = DirectCast(hook, IMxApplication)

    If (TypeOf hook Is IMxApplication) Then
      m_enabled = True
    Else
      m_enabled = False
    End If

  End Sub

  Public Overrides Sub OnClick()
    Dim Y As Long
    Dim pUID As New ESRI.ArcGIS.esriSystem.UID

    Try

      Dim cmdBarItem As ESRI.ArcGIS.Framework.ICommandItem
      Dim mxDoc As IDocument
      Dim pComApp As IApplication
      Dim pCommandBar As ICommandBar
      Dim pGenbarCommand As ICommandItem
      Dim pGenbarCommandBar As ICommandBar
      Dim idxGenbar As Long
      Dim pPosCommand As ICommandItem
      Dim pUIDGenBarMenu As UID
      Dim pUIDGenLine As UID
      Dim pUIDGenPoly As UID
      Dim pUIDGenPoint As UID
      Dim pUIDGnrCopyGdb As UID
      Dim pUIDGnrScaleFeats As UID
      Dim pUIDGnrSpecFeats As UID

      pComApp = AppContext.MxApplication
      mxDoc = pComApp.Document
      ' The target bar is looked up by a table-string name; if it isn't found the click does
      ' nothing.
      pCommandBar = mxDoc.CommandBars.Find(StringTable.GetString(28834), False, False)
      If pCommandBar Is Nothing Then
        Exit Sub
      End If

      pUIDGenBarMenu = New ESRI.ArcGIS.esriSystem.UID
      pUIDGenBarMenu.Value = StringTable.GetString(28865)
      pUIDGenLine = New ESRI.ArcGIS.esriSystem.UID
      pUIDGenLine.Value = StringTable.GetString(28908)
      pUIDGenPoly = New ESRI.ArcGIS.esriSystem.UID
      pUIDGenPoly.Value = StringTable.GetString(28961)
      pUIDGenPoint = New ESRI.ArcGIS.esriSystem.UID
      pUIDGenPoint.Value = StringTable.GetString(29008)
      pUIDGnrCopyGdb = New ESRI.ArcGIS.esriSystem.UID
      pUIDGnrCopyGdb.Value = StringTable.GetString(29069)
      pUIDGnrScaleFeats = New ESRI.ArcGIS.esriSystem.UID
      pUIDGnrScaleFeats.Value = StringTable.GetString(29126)
      pUIDGnrSpecFeats = New ESRI.ArcGIS.esriSystem.UID
      pUIDGnrSpecFeats.Value = StringTable.GetString(29185)

      '---DELETE ----
      pGenbarCommand = pCommandBar.Find(pUIDGenLine, False)
      ' Each Find/Delete pair removes a command only if it is on the bar, so repeated clicks leave
      ' no duplicates; the pUIDGenLine command removed here is added back below.
      If (Not (pGenbarCommand Is Nothing)) Then pGenbarCommand.Delete()
      pGenbarCommand = pCommandBar.Find(pUIDGenPoly, False)
      If (Not (pGenbarCommand Is Nothing)) Then pGenbarCommand.Delete()
      pGenbarCommand = pCommandBar.Find(pUIDGenPoint, False)
      If (Not (pGenbarCommand Is Nothing)) Then pGenbarCommand.Delete()
      pGenbarCommand = pCommandBar.Find(pUIDGnrCopyGdb, False)
      If (Not (pGenbarCommand Is Nothing)) Then pGenbarCommand.Delete()
      pGenbarCommand = pCommandBar.Find(pUIDGnrScaleFeats, False)
      If (Not (pGenbarCommand Is Nothing)) Then pGenbarCommand.Delete()
      pGenbarCommand = pCommandBar.Find(pUIDGnrSpecFeats, False)
      If (Not (pGenbarCommand Is Nothing)) Then pGenbarCommand.Delete()
      ' Redraws the bar after the deletions and before the insert.
      CType(pCommandBar, ICommandItem).Refresh()
      '------CREATE------
      pGenbarCommandBar = TryCast(pCommandBar.Find(pUIDGenBarMenu, False), ICommandBar)

      ' The menu's current position becomes the insertion index for the pUIDGenLine command.
      pPosCommand = pCommandBar.Find(pUIDGenBarMenu, False)
      idxGenbar = pPosCommand.Index
      pCommandBar.Add(pUIDGenLine, idxGenbar)
      ' Looked up again by UID to get the item just added; if it can't be found, the remaining
      ' steps are skipped.
      cmdBarItem = pCommandBar.Find(pUIDGenLine, False)
      If (cmdBarItem Is Nothing) Then
        Exit Sub
      End If
      ' Group starts a new group on the bar at this item, and setting CurrentTool then makes it
      ' the active tool.
      cmdBarItem.Group = True
      pComApp.CurrentTool = cmdBarItem
      CType(pCommandBar, ICommandItem).Refresh()

    Catch ex As Exception
      ' Shows Err.Description joined to a table string and Y, then returns without rethrowing.
      Dim msg As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(29244) & Y)
      Exit Sub
    End Try

  End Sub

End Class
End Namespace
