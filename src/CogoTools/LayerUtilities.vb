Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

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
                MsgBox(StringTable.GetString(69490) & ex.Message, MsgBoxStyle.OkOnly)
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

        ''' <summary>
        ''' The ArcObjects UID of the feature layer interface, the filter IMap.Layers takes to list
        ''' feature layers only.
        ''' </summary>
        Private Const FeatureLayerUID As String = "{40A9E885-5533-11d0-98BE-00805F7CED21}"

        ''' <summary>
        ''' True when the edit session is on and the editor's current target layer is an editable
        ''' feature layer of one of the geometry kinds named in sKinds. With bNeedsSelection the layer
        ''' must also hold selected features, with bVisibleOnly it must be visible. Tools set their
        ''' Enabled state from this.
        ''' </summary>
        ''' <param name="sKinds">
        ''' A list of geometry type names (esriGeometryPolygon, esriGeometryPolyline, ...) in any
        ''' separator. A list that names no geometry type, as an empty one, allows every kind.
        ''' </param>
        Friend Function IsValidEditLayer(ByVal sKinds As String, Optional ByVal bNeedsSelection As Boolean = False, _
                                         Optional ByVal bVisibleOnly As Boolean = False) As Boolean
            Try
                Dim pEditor As IEditor = EditorAccess.GetEditor()
                If pEditor Is Nothing Then Return False
                If pEditor.EditState <> esriEditState.esriStateEditing Then Return False
                Dim pEditLayers As IEditLayers = CType(pEditor, IEditLayers)
                Dim pLayer As IFeatureLayer = pEditLayers.CurrentLayer
                If pLayer Is Nothing Then Return False
                If pLayer.FeatureClass Is Nothing Then Return False
                If Not pEditLayers.IsEditable(pLayer) Then Return False
                If Not KindsAllow(sKinds, pLayer.FeatureClass.ShapeType) Then Return False
                If bVisibleOnly AndAlso Not pLayer.Visible Then Return False
                If bNeedsSelection AndAlso SelectionCount(pLayer) = 0 Then Return False
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' True when the layer has a feature class of one of the geometry kinds named in sKinds (as
        ''' for IsValidEditLayer; a list naming no kind allows every kind).
        ''' </summary>
        Friend Function FeatureClassHasGeometry(ByVal sKinds As String, ByVal pLayer As IFeatureLayer) As Boolean
            Try
                If pLayer Is Nothing Then Return False
                If pLayer.FeatureClass Is Nothing Then Return False
                Return KindsAllow(sKinds, pLayer.FeatureClass.ShapeType)
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' True when eType is one of the geometry types named in sKinds by their full names
        ''' (esriGeometryPoint, ...; case is ignored, any separator). esriGeometryAny allows every type.
        ''' A list that names no geometry type filters nothing.
        ''' </summary>
        Private Function KindsAllow(ByVal sKinds As String, ByVal eType As esriGeometryType) As Boolean
            If String.IsNullOrEmpty(sKinds) Then Return True
            Dim bNamesAKind As Boolean = False
            For Each sToken As String In System.Text.RegularExpressions.Regex.Split(sKinds, "[^A-Za-z0-9_]+")
                If sToken.Length = 0 Then Continue For
                If String.Equals(sToken, "esriGeometryAny", StringComparison.OrdinalIgnoreCase) Then Return True
                For Each eKind As esriGeometryType In [Enum].GetValues(GetType(esriGeometryType))
                    If String.Equals(sToken, eKind.ToString(), StringComparison.OrdinalIgnoreCase) Then
                        bNamesAKind = True
                        If eKind = eType Then Return True
                    End If
                Next
            Next
            Return Not bNamesAKind
        End Function

        ''' <summary>The number of selected features in the layer; 0 when it has no selection.</summary>
        Private Function SelectionCount(ByVal pLayer As IFeatureLayer) As Integer
            Dim pSelection As IFeatureSelection = TryCast(pLayer, IFeatureSelection)
            If pSelection Is Nothing OrElse pSelection.SelectionSet Is Nothing Then Return 0
            Return pSelection.SelectionSet.Count
        End Function

        ''' <summary>
        ''' The number of features of the class that intersect pGeometry (an envelope, line, polygon or
        ''' point in the class's spatial reference), searched on the shape field sShapeField and
        ''' returned in pSRef. A field name the class lacks, as an empty one, means the class's shape
        ''' field. The quick delete's mode Shape_Element_INDEM counts only the features that lie
        ''' within pGeometry (Contains); Shape_Element_EINSCHLI, as every other name, those it meets.
        ''' -1 when the count cannot be made.
        ''' </summary>
        Friend Function ET_GetFeatureCountByGeometry(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, _
                                                     ByVal pSRef As ISpatialReference, ByVal sShapeField As String) As Integer
            Try
                If pGeometry Is Nothing OrElse pFeatureClass Is Nothing Then Return -1
                Return pFeatureClass.FeatureCount(SearchFilter(pGeometry, pFeatureClass, pSRef, sShapeField))
            Catch
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' A non-recycling update cursor (the callers update and delete through it) over the
        ''' features of the class that pGeometry meets (or contains, for Shape_Element_INDEM), with the
        ''' same filter as ET_GetFeatureCountByGeometry. sSubFields limits the fields read (the shape
        ''' field is always read); an empty list, or one naming a field the class lacks, reads all
        ''' fields. Nothing when the search cannot be made.
        ''' </summary>
        Friend Function ET_SearchByGeometry(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, _
                                            ByVal pSRef As ISpatialReference, ByVal sShapeField As String, _
                                            ByVal sSubFields As String) As IFeatureCursor
            Try
                If pGeometry Is Nothing OrElse pFeatureClass Is Nothing Then Return Nothing
                Dim pFilter As ISpatialFilter = SearchFilter(pGeometry, pFeatureClass, pSRef, sShapeField)
                Dim sFields As String = CheckedSubFields(pFeatureClass, sSubFields, pFilter.GeometryField)
                If sFields.Length > 0 Then pFilter.SubFields = sFields
                Return pFeatureClass.Update(pFilter, False)
            Catch
                Return Nothing
            End Try
        End Function

        Private Function SearchFilter(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, _
                                         ByVal pSRef As ISpatialReference, ByVal sShapeField As String) As ISpatialFilter
            Dim pFilter As ISpatialFilter = New SpatialFilter
            pFilter.Geometry = pGeometry
            pFilter.GeometryField = ShapeFieldOf(pFeatureClass, sShapeField)
            pFilter.SpatialRel = If(sShapeField = ETGTCommonApp.Shape_Element_INDEM, esriSpatialRelEnum.esriSpatialRelContains, esriSpatialRelEnum.esriSpatialRelIntersects)
            If pSRef IsNot Nothing Then pFilter.OutputSpatialReference(pFilter.GeometryField) = pSRef
            Return pFilter
        End Function

        ''' <summary>sShapeField when the class has a geometry field of that name, else its shape field.</summary>
        Private Function ShapeFieldOf(ByVal pFeatureClass As IFeatureClass, ByVal sShapeField As String) As String
            If Not String.IsNullOrEmpty(sShapeField) Then
                Dim iField As Integer = pFeatureClass.FindField(sShapeField)
                If iField >= 0 AndAlso pFeatureClass.Fields.Field(iField).Type = esriFieldType.esriFieldTypeGeometry Then Return sShapeField
            End If
            Return pFeatureClass.ShapeFieldName
        End Function

        ''' <summary>
        ''' The sub-field list to set on a filter: empty (all fields) unless every name in the comma
        ''' separated list is a field of the class; the shape field is added when missing.
        ''' </summary>
        Private Function CheckedSubFields(ByVal pFeatureClass As IFeatureClass, ByVal sSubFields As String, ByVal sShapeField As String) As String
            If String.IsNullOrEmpty(sSubFields) Then Return String.Empty
            Dim sNames As New List(Of String)
            For Each sPart As String In sSubFields.Split(","c)
                Dim sName As String = sPart.Trim()
                If sName.Length = 0 Then Continue For
                If sName = "*" Then Return String.Empty
                If pFeatureClass.FindField(sName) < 0 Then Return String.Empty
                sNames.Add(sName)
            Next
            If sNames.Count = 0 Then Return String.Empty
            If Not String.IsNullOrEmpty(sShapeField) AndAlso Not sNames.Exists(Function(n) String.Equals(n, sShapeField, StringComparison.OrdinalIgnoreCase)) Then
                sNames.Add(sShapeField)
            End If
            Return String.Join(",", sNames.ToArray())
        End Function

        ''' <summary>
        ''' A non-recycling update cursor (the callers update and delete through it) over the
        ''' selected features of the layer; lCount receives the number selected. Nothing, with lCount
        ''' 0, when nothing is selected. sSubFields limits the fields read as in ET_SearchByGeometry.
        ''' </summary>
        Friend Function ET_GetFeatureCursorFromLayer(ByRef lCount As Integer, ByVal pLayer As IFeatureLayer, _
                                                     Optional ByVal sSubFields As String = "") As IFeatureCursor
            lCount = 0
            Try
                Dim pSelection As IFeatureSelection = TryCast(pLayer, IFeatureSelection)
                If pSelection Is Nothing Then Return Nothing
                Dim pSelectionSet As ISelectionSet = pSelection.SelectionSet
                If pSelectionSet Is Nothing Then Return Nothing
                lCount = pSelectionSet.Count
                If lCount = 0 Then Return Nothing
                Dim pFilter As IQueryFilter = Nothing
                If pLayer.FeatureClass IsNot Nothing Then
                    Dim sFields As String = CheckedSubFields(pLayer.FeatureClass, sSubFields, pLayer.FeatureClass.ShapeFieldName)
                    If sFields.Length > 0 Then
                        pFilter = New QueryFilter
                        pFilter.SubFields = sFields
                    End If
                End If
                Dim pCursor As ICursor = Nothing
                CType(pSelectionSet, ISelectionSet2).Update(pFilter, False, pCursor)
                Return CType(pCursor, IFeatureCursor)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The feature layer of that name in the focus map, group layers included; the first one
        ''' when several share the name. Nothing when there is none.
        ''' </summary>
        Friend Function GetFeatureLayerByName(ByVal sLayerName As String) As IFeatureLayer
            Try
                If String.IsNullOrEmpty(sLayerName) Then Return Nothing
                For Each pLayer As IFeatureLayer In FocusMapFeatureLayers()
                    If pLayer.Name = sLayerName Then Return pLayer
                Next
            Catch
            End Try
            Return Nothing
        End Function

        ''' <summary>The feature layers of the focus map, group layers included, in map order.</summary>
        Friend Function FocusMapFeatureLayers() As List(Of IFeatureLayer)
            Dim pLayers As New List(Of IFeatureLayer)
            Dim pApp As IApplication = TryCast(AppContext.MxApplication, IApplication)
            If pApp Is Nothing Then pApp = TryCast(AppContext.HookApplication, IApplication)
            If pApp Is Nothing Then Return pLayers
            Dim pMxDoc As IMxDocument = TryCast(pApp.Document, IMxDocument)
            If pMxDoc Is Nothing OrElse pMxDoc.FocusMap Is Nothing Then Return pLayers
            Dim pMap As IMap = pMxDoc.FocusMap
            If pMap.LayerCount = 0 Then Return pLayers
            Dim pUID As New UID
            pUID.Value = FeatureLayerUID
            Dim pEnumLayer As IEnumLayer = pMap.Layers(pUID, True)
            If pEnumLayer Is Nothing Then Return pLayers
            Dim pLayer As ILayer = pEnumLayer.Next
            Do Until pLayer Is Nothing
                Dim pFeatureLayer As IFeatureLayer = TryCast(pLayer, IFeatureLayer)
                If pFeatureLayer IsNot Nothing Then pLayers.Add(pFeatureLayer)
                pLayer = pEnumLayer.Next
            Loop
            Return pLayers
        End Function

        ''' <summary>True when the shape field of the class stores Z values.</summary>
        Friend Function ET_HasZ(ByVal pFeatureClass As IFeatureClass) As Boolean
            Dim pDef As IGeometryDef = ShapeGeometryDef(pFeatureClass)
            Return pDef IsNot Nothing AndAlso pDef.HasZ
        End Function

        ''' <summary>True when the shape field of the class stores M values.</summary>
        Friend Function ET_HasM(ByVal pFeatureClass As IFeatureClass) As Boolean
            Dim pDef As IGeometryDef = ShapeGeometryDef(pFeatureClass)
            Return pDef IsNot Nothing AndAlso pDef.HasM
        End Function

        Private Function ShapeGeometryDef(ByVal pFeatureClass As IFeatureClass) As IGeometryDef
            Try
                If pFeatureClass Is Nothing Then Return Nothing
                Dim iField As Integer = pFeatureClass.Fields.FindField(pFeatureClass.ShapeFieldName)
                If iField < 0 Then Return Nothing
                Return pFeatureClass.Fields.Field(iField).GeometryDef
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The name of the class's geometry type as ArcObjects spells it, e.g. "esriGeometryPoint"
        ''' or "esriGeometryPolygon"; empty for Nothing.
        ''' </summary>
        Friend Function GetGeometryTypeName(ByVal pFeatureClass As IFeatureClass) As String
            If pFeatureClass Is Nothing Then Return String.Empty
            Return pFeatureClass.ShapeType.ToString()
        End Function

        ''' <summary>
        ''' The workspace that holds the class, where its features are stored. sEditName receives the
        ''' name of the workspace's version when it is versioned, otherwise it is left empty.
        ''' </summary>
        Friend Function ET_GetEditWorkspace(ByVal pFeatureClass As IFeatureClass, ByRef sEditName As String) As IWorkspace
            sEditName = String.Empty
            Dim pDataset As IDataset = TryCast(pFeatureClass, IDataset)
            If pDataset Is Nothing Then Return Nothing
            Dim pWorkspace As IWorkspace = pDataset.Workspace
            Dim pVersion As IVersion = TryCast(pWorkspace, IVersion)
            If pVersion IsNot Nothing Then sEditName = pVersion.VersionName
            Return pWorkspace
        End Function

        ''' <summary>
        ''' Fills the layer boxes of the session panel (the toolbar combo and the boxes the graphics
        ''' tools read layer names from) with the names of the focus map's feature layers, in map
        ''' order. The text each box showed is kept. True when the map has at least one feature layer.
        ''' </summary>
        Friend Function ET_GetContent(ByVal pSession As AppSessionPanel) As Boolean
            If pSession Is Nothing Then Return False
            Dim sNames As New List(Of String)
            For Each pLayer As IFeatureLayer In FocusMapFeatureLayers()
                If Not sNames.Contains(pLayer.Name) Then sNames.Add(pLayer.Name)
            Next
            Dim pBoxes As ComboBox() = {pSession.cob, pSession.cboLayerSource, pSession.LayerSelector, pSession.cmb_to, _
                pSession.cmb_without, pSession.cbo_FLayer, pSession.cmb_Selected_Layer, pSession.cboLayer, _
                pSession.cboLayerET, pSession.ET_ListeLayers}
            For Each pBox As ComboBox In pBoxes
                If pBox Is Nothing Then Continue For
                Dim sShown As String = pBox.Text
                pBox.BeginUpdate()
                pBox.Items.Clear()
                pBox.Items.AddRange(sNames.ToArray())
                pBox.EndUpdate()
                pBox.Text = sShown
            Next
            Return sNames.Count > 0
        End Function
    End Module
End Namespace
