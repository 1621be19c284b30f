Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Namespace CogoTools
    Module LayerUtilities

        ''' <summary>
        ''' The new layer takes the feature class's alias name. The whole view is then refreshed,
        ''' not just the new layer's area.
        ''' </summary>
        Public Sub ET_AddLayerToMap(ByVal pFeatureClass As IFeatureClass, ByVal pMap As IMap)
            Try
                Dim pActiveView As IActiveView = CType(pMap, IActiveView)
                Dim pFeatureLayer As IFeatureLayer = New FeatureLayerClass
                pFeatureLayer.FeatureClass = pFeatureClass
                pFeatureLayer.Name = pFeatureLayer.FeatureClass.AliasName
                pMap.AddLayer(pFeatureLayer)
                pActiveView.Refresh()
            Catch ex As Exception
                MsgBox(StringTable.avy(69490) & ex.Message, MsgBoxStyle.OkOnly)
            End Try
        End Sub

        ''' <summary>
        ''' Reads Z and M support from the geometry definition of the shape field. If any step
        ''' fails, both come back False, so False can also mean the lookup failed.
        ''' </summary>
        Public Sub ET_LayerHasZM(ByVal pFLayer As IFeatureLayer, ByRef bZ As Boolean, ByRef bM As Boolean)
            Dim lIndex As Integer
            Dim pFeatureClass As IFeatureClass
            Dim pField As IField
            Dim pFields As IFields
            Dim pGeometryDef As IGeometryDef
            Try
                pFeatureClass = pFLayer.FeatureClass
                Dim sShapeFieldName As String = pFeatureClass.ShapeFieldName
                pFields = pFeatureClass.Fields
                lIndex = pFields.FindField(sShapeFieldName)
                pField = pFields.Field(lIndex)
                pGeometryDef = pField.GeometryDef
                If pGeometryDef.HasZ Then
                    bZ = True
                Else
                    bZ = False
                End If
                If pGeometryDef.HasM Then
                    bM = True
                Else
                    bM = False
                End If
            Catch ex As Exception
                bZ = False
                bM = False
                pGeometryDef = Nothing
                pFeatureClass = Nothing
                pFields = Nothing
                pField = Nothing
            Finally
            End Try
        End Sub
    End Module
End Namespace
