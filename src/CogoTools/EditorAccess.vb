Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
    ''' <summary>
    ''' The ArcMap editor and the edits the move and copy tools make through it.
    ''' </summary>
    Friend Module EditorAccess

        ''' <summary>Undo names of the edit operations below.</summary>
        Private Const MoveOperationName As String = "Move Shapes"
        Private Const CopyOperationName As String = "Copy Shapes"

        ''' <summary>
        ''' The ArcMap Editor extension of the application the commands were created in
        ''' (AppContext.MxApplication, or HookApplication where only that one is set). Nothing when
        ''' there is no application or it has no editor.
        ''' </summary>
        Friend Function GetEditor() As IEditor
            Dim pApp As IApplication = TryCast(AppContext.MxApplication, IApplication)
            If pApp Is Nothing Then pApp = TryCast(AppContext.HookApplication, IApplication)
            If pApp Is Nothing Then Return Nothing
            Dim pUID As New UID
            pUID.Value = "esriEditor.Editor"
            Return TryCast(pApp.FindExtensionByCLSID(pUID), IEditor)
        End Function

        ''' <summary>
        ''' Moves the selected features of the editor's current layer by the vector from pStart to
        ''' pEnd (map points, as OnMouseMove gives them), as one edit operation. A drag from (100, 200)
        ''' to (130, 190) moves them by (30, -10) in the map's units; the vector is projected into the
        ''' layer's spatial reference first. True when the features were moved; False, with nothing
        ''' changed, when there is no edit session, no current layer, no selection, or an error.
        ''' </summary>
        Friend Function MoveShapes(ByVal pStart As IPoint, ByVal pEnd As IPoint, ByVal pMap As IMap) As Boolean
            Return ShiftSelectedShapes(pStart, pEnd, pMap, False)
        End Function

        ''' <summary>
        ''' Like MoveShapes, but the selected features stay where they are: each one is copied, with
        ''' its attributes, into a new feature of the same layer, and the copy is moved.
        ''' </summary>
        Friend Function CopySelectedShapes(ByVal pStart As IPoint, ByVal pEnd As IPoint, ByVal pMap As IMap) As Boolean
            Return ShiftSelectedShapes(pStart, pEnd, pMap, True)
        End Function

        Private Function ShiftSelectedShapes(ByVal pStart As IPoint, ByVal pEnd As IPoint, ByVal pMap As IMap, ByVal bCopy As Boolean) As Boolean
            If pStart Is Nothing OrElse pEnd Is Nothing Then Return False
            Dim pEditor As IEditor = GetEditor()
            If pEditor Is Nothing Then Return False
            If pEditor.EditState <> esriEditState.esriStateEditing Then Return False
            Dim pLayer As IFeatureLayer = CType(pEditor, IEditLayers).CurrentLayer
            If pLayer Is Nothing Then Return False
            Dim pFeatureClass As IFeatureClass = pLayer.FeatureClass
            If pFeatureClass Is Nothing Then Return False

            Dim pFeatures As List(Of IFeature) = SelectedFeatures(pLayer)
            If pFeatures.Count = 0 Then Return False

            Dim pMapSRef As ISpatialReference = Nothing
            If pMap IsNot Nothing Then pMapSRef = pMap.SpatialReference
            Dim pLayerSRef As ISpatialReference = CType(pFeatureClass, IGeoDataset).SpatialReference
            Dim pFrom As IPoint = InLayerUnits(pStart, pMapSRef, pLayerSRef)
            Dim pTo As IPoint = InLayerUnits(pEnd, pMapSRef, pLayerSRef)
            Dim dX As Double = pTo.X - pFrom.X
            Dim dY As Double = pTo.Y - pFrom.Y

            Dim bStarted As Boolean = False
            Try
                pEditor.StartOperation()
                bStarted = True
                For Each pFeature As IFeature In pFeatures
                    Dim pShape As IGeometry = pFeature.ShapeCopy
                    If pShape Is Nothing OrElse pShape.IsEmpty Then Continue For
                    CType(pShape, ITransform2D).Move(dX, dY)
                    If bCopy Then
                        Dim pNew As IFeature = pFeatureClass.CreateFeature()
                        CopyAttributes(pFeature, pNew)
                        pNew.Shape = pShape
                        pNew.Store()
                    Else
                        pFeature.Shape = pShape
                        pFeature.Store()
                    End If
                Next
                pEditor.StopOperation(If(bCopy, CopyOperationName, MoveOperationName))
                bStarted = False
            Catch
                If bStarted Then pEditor.AbortOperation()
                Return False
            End Try

            If pMap IsNot Nothing Then CType(pMap, IActiveView).Refresh()
            Return True
        End Function

        ''' <summary>The features selected in the layer, read before any of them is changed.</summary>
        Private Function SelectedFeatures(ByVal pLayer As IFeatureLayer) As List(Of IFeature)
            Dim pList As New List(Of IFeature)
            Dim pSelection As IFeatureSelection = TryCast(pLayer, IFeatureSelection)
            If pSelection Is Nothing OrElse pSelection.SelectionSet Is Nothing Then Return pList
            If pSelection.SelectionSet.Count = 0 Then Return pList
            Dim pCursor As ICursor = Nothing
            pSelection.SelectionSet.Search(Nothing, False, pCursor)
            Dim pFeatureCursor As IFeatureCursor = CType(pCursor, IFeatureCursor)
            Try
                Dim pFeature As IFeature = pFeatureCursor.NextFeature
                Do Until pFeature Is Nothing
                    pList.Add(pFeature)
                    pFeature = pFeatureCursor.NextFeature
                Loop
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try
            Return pList
        End Function

        ''' <summary>A copy of the map point in the layer's spatial reference.</summary>
        Private Function InLayerUnits(ByVal pPoint As IPoint, ByVal pMapSRef As ISpatialReference, ByVal pLayerSRef As ISpatialReference) As IPoint
            Dim pCopy As IPoint = New ESRI.ArcGIS.Geometry.Point
            pCopy.PutCoords(pPoint.X, pPoint.Y)
            Dim pFromSRef As ISpatialReference = If(pPoint.SpatialReference, pMapSRef)
            If pFromSRef IsNot Nothing AndAlso pLayerSRef IsNot Nothing AndAlso pFromSRef IsNot pLayerSRef Then
                pCopy.SpatialReference = pFromSRef
                pCopy.Project(pLayerSRef)
            End If
            Return pCopy
        End Function

        ''' <summary>
        ''' Copies every editable attribute of pSource into pTarget; the object ID and the shape are
        ''' left to the new feature.
        ''' </summary>
        Private Sub CopyAttributes(ByVal pSource As IFeature, ByVal pTarget As IFeature)
            Dim pFields As IFields = pSource.Fields
            For i As Integer = 0 To pFields.FieldCount - 1
                Dim pField As IField = pFields.Field(i)
                If Not pField.Editable Then Continue For
                If pField.Type = esriFieldType.esriFieldTypeOID OrElse pField.Type = esriFieldType.esriFieldTypeGeometry Then Continue For
                Dim iTarget As Integer = pTarget.Fields.FindField(pField.Name)
                If iTarget < 0 Then Continue For
                pTarget.Value(iTarget) = pSource.Value(i)
            Next
        End Sub

    End Module
End Namespace
