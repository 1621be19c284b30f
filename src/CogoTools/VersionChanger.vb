' Moves the focus map's layers from one version of a versioned geodatabase to another and tells
' the map what changed. ET_ChangeVersionByName finds the target version by name and passes it to
' ET_ChangeVersion. That method refreshes the version, clears the selection and fires the map's
' version-change event, then re-points either the one given layer or every layer. Each replaced
' table is recorded as an old/new pair in one shared collection, which ET_FireChangeDataset
' replays as change events before the view and contents are redrawn.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Namespace CogoTools
Partial Module VersionChanger

#Region "新版本修改"

    ''' <summary>
    ''' If any of the three checks fails, a message is shown and the method returns before anything
    ''' on the map changes.
    ''' </summary>
    Public Sub ET_ChangeVersionByName(ByVal pMxDoc As IMxDocument, ByVal pWorkspace As IFeatureWorkspace, ByVal sVersionName As String, ByVal pLayer As ILayer)
        Try
            ' Or evaluates every operand, and Len gives 0 for a Nothing string, so a missing name
            ' is rejected the same way as an empty one.
            If pMxDoc Is Nothing Or pWorkspace Is Nothing Or Len(sVersionName) = 0 Then
                MsgBox(StringTable.GetString(70431), MsgBoxStyle.OkOnly)
                Return
            End If
            Dim pVersionedWorkspace As IVersionedWorkspace
            pVersionedWorkspace = TryCast(pWorkspace, IVersionedWorkspace)
            If pVersionedWorkspace Is Nothing Then
                MsgBox(StringTable.GetString(70518), MsgBoxStyle.OkOnly)
                Return
            End If

            Dim pVersion As IVersion
            pVersion = pVersionedWorkspace.FindVersion(sVersionName)
            If pVersion Is Nothing Then
                MsgBox(StringTable.GetString(70619) & sVersionName, MsgBoxStyle.OkOnly)
                Return
            End If
            Dim pFeatWorksp As IFeatureWorkspace
            ' The version object also serves as a feature workspace, and it becomes the new
            ' workspace that tables are reopened from; the original workspace is passed along as
            ' the old one.
            pFeatWorksp = CType(pVersion, IFeatureWorkspace)
            Call ET_ChangeVersion(pMxDoc, pWorkspace, pFeatWorksp, pLayer)
        Catch
            MsgBox(StringTable.GetString(70670) & Err.Description, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Public Sub ET_ChangeVersion(ByVal pMxDoc As IMxDocument, ByVal pWorkspace As IFeatureWorkspace, ByVal pNewWorkspace As IFeatureWorkspace, ByVal pLayer As ILayer)
        Try
            ' A read-only workspace only produces a warning; the switch still goes ahead.
            If IsReadOnly(pWorkspace) Then
                MsgBox(StringTable.GetString(70719))
            End If

            Dim pCollectionTableVersionChanges As ICollectionTableVersionChanges
            ' The layer methods fill this single collection through
            ' ICollectionTableVersionChanges, and ET_FireChangeDataset reads it back as an
            ' enumeration.
            pCollectionTableVersionChanges = New EnumTableVersionChanges
            Dim pVersion As IVersion
            pVersion = pNewWorkspace

            pVersion.RefreshVersion()
            Dim pMouseCursor As IMouseCursor
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)
            Dim pMap As IMap
            pMap = pMxDoc.FocusMap

            pMap.ClearSelection()
            Dim pMapAdmin2 As IMapAdmin2
            pMapAdmin2 = pMap

            ' The old workspace is cast to IVersion here, so it must be a version too; the map is
            ' told of the switch before any layer is changed.
            pMapAdmin2.FireChangeVersion(CType(pWorkspace, IVersion), pVersion)
            If Not pLayer Is Nothing Then
                Call ET_ChangeLayerVersion(pMap, pWorkspace, pNewWorkspace, pCollectionTableVersionChanges, pLayer)

            Else
                Call ET_ChangeLayersVersionMulti(pMap, pWorkspace, pNewWorkspace, pCollectionTableVersionChanges)

            End If

            ' Change events are fired only after all chosen layers are re-pointed, and the pairs
            ' are cleared once they have been announced.
            ET_FireChangeDataset(pMapAdmin2, pCollectionTableVersionChanges)
            pCollectionTableVersionChanges.RemoveAll()
            Dim pActiveView As IActiveView
            pActiveView = pMap
            pActiveView.Refresh()
            pMxDoc.UpdateContents()
        Catch
            MsgBox(StringTable.GetString(70836) & Err.Description, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Public Sub ET_ChangeLayersVersionMulti(ByVal pMap As IMap, ByVal pOldWorkspace As IFeatureWorkspace, ByVal pNewWorkspace As IFeatureWorkspace, ByVal pCollectionTableVersionChanges As ICollectionTableVersionChanges)
        Try
            Dim pMapAdmin2 As IMapAdmin2
            pMapAdmin2 = pMap
            Dim pEnumLayer As IEnumLayer
            ' There is no type filter and the search is recursive, so layers nested in group
            ' layers are visited too; the loop ends when Next returns Nothing.
            pEnumLayer = pMap.Layers(Nothing, True)
            If pEnumLayer Is Nothing Then Exit Sub
            Dim pLayer As ILayer
            pLayer = pEnumLayer.Next

            While Not pLayer Is Nothing
                ' A layer can pass both type tests, so its display table is handled first and then
                ' its feature class.
                If TypeOf pLayer Is IDisplayTable Then
                    Dim pDisplayTable As IDisplayTable
                    pDisplayTable = pLayer
                    Dim pDataset As IDataset
                    pDataset = pDisplayTable.DisplayTable
                    Call ET_ChangeRelQueryTable(pDataset, pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)
                End If
                If TypeOf pLayer Is IFeatureLayer Then
                    Dim pFeatureLayer As IFeatureLayer
                    pFeatureLayer = pLayer
                    Dim pDataset As IDataset
                    pDataset = pFeatureLayer.FeatureClass
                    If Not pDataset Is Nothing Then
                        Call ET_ChangeRelQueryTable(pDataset, pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)
                        Dim pFeatClass As IFeatureClass
                        Dim pworksp As IWorkspace
                        pworksp = pDataset.Workspace
                        ' Is compares object references, so a class is swapped only if it was
                        ' opened from the very workspace object passed as the old one; data from
                        ' any other workspace is left alone.
                        If pworksp Is pOldWorkspace Then
                            ' A table of the same name is opened in the new version, and the
                            ' implicit cast to IFeatureClass requires it to be a feature class.
                            pFeatClass = pNewWorkspace.OpenTable(pDataset.Name)

                            If pFeatClass Is Nothing Then
                            Else
                                pFeatureLayer.FeatureClass = pFeatClass
                                pCollectionTableVersionChanges.Add(pDataset, pFeatClass)
                            End If

                        End If
                    End If
                End If
                pLayer = pEnumLayer.Next
            End While
        Catch
            ' One failing layer ends the walk, so the layers after it keep their old source; the
            ' pairs already recorded are still fired by the caller.
            MsgBox(StringTable.GetString(70873) & Err.Description)
        End Try
    End Sub

    Public Sub ET_FireChangeDataset(ByVal pMapAdmin2 As IMapAdmin2, ByVal pEnumTableVersionChanges As IEnumTableVersionChanges)
        Dim pOldTable As ITable = Nothing
        Dim pNewTable As ITable = Nothing
        Try

            ' Next fills both ByRef tables and leaves them Nothing at the end, which stops the
            ' loop; any error also ends it, with no message.
            pEnumTableVersionChanges.Reset()
            pEnumTableVersionChanges.Next(pOldTable, pNewTable)
            Do While pOldTable IsNot Nothing And pNewTable IsNot Nothing
                ' Feature classes get the feature-class event, and every other table gets the
                ' table event.
                If TypeOf pOldTable Is IFeatureClass Then
                    pMapAdmin2.FireChangeFeatureClass(pOldTable, pNewTable)
                Else
                    pMapAdmin2.FireChangeTable(pOldTable, pNewTable)
                End If
                pEnumTableVersionChanges.Next(pOldTable, pNewTable)
            Loop
        Catch
        End Try
    End Sub

    Public Sub ET_ChangeRelQueryTable(ByVal pDataset As IDataset, ByVal pOldWorkspace As IFeatureWorkspace, ByVal pNewWorkspace As IFeatureWorkspace, ByVal pCollectionTableVersionChanges As ICollectionTableVersionChanges)
        Try
            ' Only datasets that manage a relationship query table are handled. VersionChanged
            ' receives both workspaces and the shared collection so that the table can switch its
            ' own sources.
            If TypeOf pDataset Is IRelQueryTableManage Then
                Dim pRelQueryTableManage As IRelQueryTableManage
                pRelQueryTableManage = pDataset
                pRelQueryTableManage.VersionChanged(pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)

                ' The table is listed as its own replacement, so a change event is still fired for
                ' it even though the layer keeps the same object.
                pCollectionTableVersionChanges.Add(pDataset, pDataset)
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' This is the single-layer form of ET_ChangeLayersVersionMulti. Here a missing feature class
    ''' or opened table ends the method, where the multi-layer version simply moves on to the next
    ''' layer.
    ''' </summary>
    Public Sub ET_ChangeLayerVersion(ByVal pMap As IMap, ByVal pOldWorkspace As IFeatureWorkspace, ByVal pNewWorkspace As IFeatureWorkspace, ByVal pCollectionTableVersionChanges As ICollectionTableVersionChanges, ByVal pLayer As ILayer)
        Try
            Dim pMapAdmin2 As IMapAdmin2
            pMapAdmin2 = pMap
            If TypeOf pLayer Is IDisplayTable Then
                Dim pDisplayTable As IDisplayTable
                pDisplayTable = pLayer
                Dim pDataset As IDataset
                pDataset = pDisplayTable.DisplayTable
                Call ET_ChangeRelQueryTable(pDataset, pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)
            End If
            If TypeOf pLayer Is IFeatureLayer Then
                Dim pFeatureLayer As IFeatureLayer
                pFeatureLayer = pLayer
                Dim pDataset As IDataset
                pDataset = pFeatureLayer.FeatureClass
                If pDataset Is Nothing Then Exit Sub

                Call ET_ChangeRelQueryTable(pDataset, pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)
                Dim pFeatClass As IFeatureClass
                Dim pworksp As IWorkspace
                pworksp = pDataset.Workspace
                If pworksp Is pOldWorkspace Then
                    pFeatClass = pNewWorkspace.OpenTable(pDataset.Name)

                    If pFeatClass Is Nothing Then
                        Exit Sub
                    End If
                    pFeatureLayer.FeatureClass = pFeatClass
                    pCollectionTableVersionChanges.Add(pDataset, pFeatClass)


                End If
            End If
        Catch
            MsgBox(StringTable.GetString(70932) & Err.Description, MsgBoxStyle.OkOnly)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' True when the workspace's data cannot be written: the file or folder it is stored in is
    ''' marked read-only. A workspace with no path on disk, as one held in memory or behind a
    ''' database connection that gives none, counts as writable.
    ''' </summary>
    Private Function IsReadOnly(ByVal pWorkspace As IFeatureWorkspace) As Boolean
        Try
            Dim pWorksp As IWorkspace = TryCast(pWorkspace, IWorkspace)
            If pWorksp Is Nothing Then Return False
            Dim sPath As String = pWorksp.PathName
            If String.IsNullOrEmpty(sPath) Then Return False
            ' Example: attributes ReadOnly Or Archive (1 Or 32 = 33) masked with ReadOnly (1) give
            ' 1, so the file counts as read-only; Archive alone gives 0. A folder is tested the
            ' same way below.
            If IO.File.Exists(sPath) Then Return (IO.File.GetAttributes(sPath) And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly
            If IO.Directory.Exists(sPath) Then Return (New IO.DirectoryInfo(sPath).Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly
            Return False
        Catch
            ' Any failure while reading the path or its attributes counts as writable, so the
            ' caller shows no warning.
            Return False
        End Try
    End Function
End Module
End Namespace
