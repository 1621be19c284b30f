Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace CogoTools
Partial Friend Module AttributeUtilities

    ''' <summary>
    ''' Builds the merge rule set for a layer: fields whose pair is unionS are always kept, and of
    ''' two fields paired with each other only the one met first is kept. Returns Nothing on any
    ''' failure.
    ''' </summary>
    Public Function ET_GetAttDic(ByVal sLayerName As String) As Dictionary(Of String, AppContext.attRulesX)
        Try
            Dim fieldsX As New List(Of String)
            Dim pair As String
            Dim field As String
            Dim pdic, oDic As Dictionary(Of String, AppContext.attRulesX)

            oDic = New Dictionary(Of String, AppContext.attRulesX)

            pdic = ET_GetIntersectUpdateFieldsDic(sLayerName)

            For Each field In pdic.Keys

                pair = pdic.Item(field).pair

                Select Case UCase(pair)
                    Case unionS
                        oDic.Add(field, pdic(field))
                    Case Else
                        ' Each pair name is recorded once. A later field whose own name was
                        ' already recorded as a pair is skipped, so which of two linked fields
                        ' survives depends on the order of the source dictionary's keys.
                        If fieldsX.Contains(pair) = False Then
                            fieldsX.Add(pair)
                        End If
                        If fieldsX.Contains(field) = False Then oDic.Add(field, pdic(field))
                End Select

            Next

            Return oDic

        Catch ex As Exception
            ' Callers must check for Nothing, because any exception here is swallowed.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Merges pf1's values into pF2 field by field, using each rule's union operator. Only pF2 is
    ''' written, and missing or read-only fields are skipped. pF2 is not stored here.
    ''' </summary>
    Public Function ET_MergeUpdateAttributes(ByVal pFeatureClass As IFeatureClass, ByVal updateDic As Dictionary(Of String, AppContext.attRulesX), ByVal pf1 As IFeature, _
                                             ByVal pF2 As IFeature) As Boolean
        Try
            Dim ifID As Integer
            Dim pField As ESRI.ArcGIS.Geodatabase.IField
            Dim pOpr As String
            For Each sfield In updateDic.Keys

                pOpr = updateDic(sfield).union

                ifID = pFeatureClass.FindField(sfield)
                If ifID = -1 Then Continue For
                pField = pFeatureClass.Fields.Field(ifID)

                If pField.Editable = False Then Continue For

                ' In esriFieldType, the values up to Double are SmallInteger, Integer, Single and
                ' Double, so this branch covers all numeric fields.
                If pField.Type <= ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble Then

                    Select Case pOpr
                        Case north
                            ' pF2 keeps its value when pf1 holds null or non-numeric data.
                            If IsNumeric(pf1.Value(ifID)) Then

                                pF2.Value(ifID) = pf1.Value(ifID)
                            End If
                            Exit Select
                        ' south keeps pF2's own value.
                        Case south
                            Exit Select
                        Case before
                            If IsNumeric(pf1.Value(ifID)) And IsNumeric(pF2.Value(ifID)) Then

                                If CDbl(pf1.Value(ifID)) > CDbl(pF2.Value(ifID)) Then

                                    'Attention： pF2 is feature you need to save ,pf1 is your editable feature.

                                    pF2.Value(ifID) = pf1.Value(ifID)

                                End If
                            End If
                            Exit Select
                        Case later
                            If IsNumeric(pf1.Value(ifID)) And IsNumeric(pF2.Value(ifID)) Then

                                ' pF2 ends with the smaller value: 5 against 8 leaves 5.
                                If CDbl(pf1.Value(ifID)) < CDbl(pF2.Value(ifID)) Then

                                    'Attention： pF2 is feature you need to save ,pf1 is your editable feature.
                                    pF2.Value(ifID) = pf1.Value(ifID)

                                End If
                            End If
                            Exit Select
                        Case average
                            If IsNumeric(pf1.Value(ifID)) And IsNumeric(pF2.Value(ifID)) Then

                                ' The average is written as a Double: 10 and 15 give 12.5.
                                pF2.Value(ifID) = (CDbl(pf1.Value(ifID)) + CDbl(pF2.Value(ifID))) / 2

                            End If
                            Exit Select
                        Case sum
                            If IsNumeric(pf1.Value(ifID)) And IsNumeric(pF2.Value(ifID)) Then

                                ' 10 and 15 give 25. If either side is null, pF2 is left
                                ' unchanged.
                                pF2.Value(ifID) = CDbl(pf1.Value(ifID)) + CDbl(pF2.Value(ifID))

                            End If
                            Exit Select

                    End Select

                ElseIf pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then

                    Select Case pOpr
                        Case north
                            ' Unlike the numeric branch, this copies pf1's value even when it is
                            ' null.
                            pF2.Value(ifID) = pf1.Value(ifID)
                            Exit Select
                        Case south
                            Exit Select
                        Case before
                            Exit Select
                    End Select
                End If

            Next

            Return True

        Catch ex As Exception
            MsgBox(Err.Description)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps output field index to text value for every copyable field of pInF. The key is the index
    ''' in pOutFC, not in pInF.
    ''' </summary>
    Public Function ET_GetValidFieldValues(ByVal pOutFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pInF As ESRI.ArcGIS.Geodatabase.IFeature) As Dictionary(Of Int32, String)
        Try
            Dim pFs As ESRI.ArcGIS.Geodatabase.IFields
            Dim pOutFs As ESRI.ArcGIS.Geodatabase.IFields
            Dim pDic As Dictionary(Of Int32, String)
            Dim i As Int32
            Dim j As Int32
            Dim pField As ESRI.ArcGIS.Geodatabase.IField
            Dim pOutField As ESRI.ArcGIS.Geodatabase.IField
            Dim pStr As String

            pDic = New Dictionary(Of Int32, String)
            pFs = pInF.Fields

            pOutFs = pOutFC.Fields

            For i = 0 To pFs.FieldCount - 1
                pField = pFs.Field(i)
                ' Geometry, OID, GUID, GlobalID and raster fields are system-managed or carry no
                ' attribute value, so they are never copied.
                If pField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry And _
                    pField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID And _
                    pField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGUID And _
                    pField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGlobalID And _
                    pField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeRaster Then
                    j = pOutFC.FindField(pField.Name)
                    If j = -1 Then Continue For
                    pOutField = pOutFs.Field(j)
                    If pOutField.Editable = False Then Continue For

                    ' Null source values are left out, so the new feature keeps the field's
                    ' default.
                    If IsDBNull(pInF.Value(i)) = False Then
                        pStr = pInF.Value(i).ToString
                        ' Values are passed as text and kept only if the output field accepts
                        ' them.
                        If pOutField.CheckValue(pStr) = True Then
                            pDic.Add(j, pStr)
                        End If
                    End If
                End If
            Next

            Return pDic

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Turns a polygon's boundary into a line feature in pFLayer, optionally stores it with
    ''' pNewFeature's attributes, then splits or intersects neighbouring lines. For sCOPYCLIP it
    ''' also removes lines lying inside the polygon.
    ''' </summary>
    Public Function ET_PolygonAsPolylineCopyAttributes(ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, ByVal pPolygon As ESRI.ArcGIS.Geometry.IPolygon, _
                                            ByVal pNewFeature As ESRI.ArcGIS.Geodatabase.IFeature, _
                                            ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal fCount As Int32, ByVal bAdd As Boolean, _
                                            ByVal sAction As String, ByVal bOver As Boolean) As Boolean
        Dim i As Int32
        Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pSR As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pPolyline As ESRI.ArcGIS.Geometry.IPolyline
        Dim pTopo As ESRI.ArcGIS.Geometry.ITopologicalOperator2

        Dim pFLoad As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pAwareP As ESRI.ArcGIS.Geometry.IMAware
        Dim pPtP As ESRI.ArcGIS.Geometry.IPoint
        Dim pRA As ESRI.ArcGIS.Geometry.IRelationalOperator
        Dim pRA2 As ESRI.ArcGIS.Geometry.IRelationalOperator

        Dim pZAware As ESRI.ArcGIS.Geometry.IZAware
        Dim pZ As ESRI.ArcGIS.Geometry.IZ
        Dim bIsM As Boolean
        Dim bIsZ As Boolean
        Dim dBuff As Double
        Dim iFieldID As Int32
        Dim pFieldDic As Dictionary(Of Int32, String)

        Try
            pFC = pFLayer.FeatureClass
            bIsZ = LayerUtilities.ET_HasZ(pFC)
            bIsM = LayerUtilities.ET_HasM(pFC)
            pGeoDataset = pFC
            pSR = pGeoDataset.SpatialReference

            pTopo = pPolygon
            pPolyline = pTopo.Boundary
            pZAware = pPolyline
            pAwareP = pPolyline
            ' Z and M awareness must match the feature class, or Store rejects the shape.
            pAwareP.MAware = bIsM

            If bIsZ Then
                If pZAware.ZAware = False Then
                    pZAware.ZAware = True
                    pZ = pPolyline
                    ' A boundary taken from a 2D polygon gets Z = 0 so a Z-enabled class accepts
                    ' it.
                    pZ.SetConstantZ(0)
                End If
            Else
                pZAware.ZAware = False
            End If

            pTopo = pPolyline
            ' Clearing IsKnownSimple forces Simplify to actually run after the awareness changes.
            pTopo.IsKnownSimple = False
            pTopo.Simplify()

            dBuff = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFC)


            If bAdd = True Then
                pFLoad = pFC.CreateFeature

                ' Snapping to the class's spatial reference before assignment keeps the stored
                ' shape on the class grid.
                pPolyline.SnapToSpatialReference()
                pFLoad.Shape = pPolyline
                pFieldDic = ET_GetValidFieldValues(pFC, pNewFeature)
                If Not pFieldDic Is Nothing Then

                    For Each iFieldID In pFieldDic.Keys
                        pFLoad.Value(iFieldID) = pFieldDic.Item(iFieldID)
                    Next
                End If

                pFLoad.Store()

                ' sCOPYOVER returns here, so neither neighbour processing nor the clip pass runs.
                ' The Finally block still executes.
                If sAction = sCOPYOVER Then
                    pRefresh.Add(pPolyline)
                    Return True
                Else
                    If fCount > 0 Then
                        pFCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFC, pSR, "", "")
                        Call ET_SelectAndIntersect2(pFLayer, pFCursor, fCount, pRefresh, dBuff, bOver)
                    Else
                        pRefresh.Add(pPolyline)
                    End If
                End If
            Else
                If fCount > 0 Then
                    pFCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFC, pSR, "", "")
                    Call ET_SplitWithPolyline2(pFLayer, pFCursor, pPolyline, fCount, pRefresh, dBuff, bOver)
                Else
                    pRefresh.Add(pPolyline)
                End If

            End If

            ' Clip pass: every line the polygon intersects is tested by its midpoint.
            If sAction = sCOPYCLIP Then
                pFCursor = LayerUtilities.ET_SearchByGeometry(pPolygon, pFC, pSR, "", "")
                pRA = pPolygon
                ' pRA2 keeps the new boundary even after pPolyline is reused for each loaded
                ' feature.
                pRA2 = pPolyline
                pFLoad = pFCursor.NextFeature
                Do Until pFLoad Is Nothing
                    If Not pFLoad.Shape Is Nothing Then
                        pPolyline = pFLoad.ShapeCopy
                        If pPolyline.IsEmpty Then
                            pFLoad.Delete()
                        Else
                            pRefresh.Add(pPolyline)
                            pPtP = New ESRI.ArcGIS.Geometry.Point
                            ' 0.5 with asRatio True is the midpoint along the line's length.
                            pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pPtP)

                            ' A line whose midpoint is off the boundary but inside the polygon
                            ' lies within the polygon and is deleted. Lines along the boundary
                            ' survive.
                            If pRA2.Contains(pPtP) = False Then

                                If pRA.Contains(pPtP) Then
                                    pFLoad.Delete()
                                End If
                            End If

                        End If
                    End If

                    pFLoad = pFCursor.NextFeature()

                Loop
            End If

            Return True
        Catch ex As Exception
            MsgBox(Err.Description & "pt1" & i)
            Return False
        Finally
            ' Runs on every exit path, including early returns where the cursor was never opened.
            ET_ReleaseObject(pFCursor)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as ET_PolygonAsPolylineCopyAttributes, but takes the line directly and has no clip
    ''' pass.
    ''' </summary>
    Public Function ET_AddPolylineCopyAttributes(ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, ByVal pPolyline As ESRI.ArcGIS.Geometry.IPolyline, _
                                            ByVal pNewFeature As ESRI.ArcGIS.Geodatabase.IFeature, _
                                            ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal fCount As Int32, ByVal bAdd As Boolean, _
                                            ByVal sAction As String, ByVal bOver As Boolean) As Boolean
        Dim i As Int32
        Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pTopo As ESRI.ArcGIS.Geometry.ITopologicalOperator2

        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pFLoad As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pSR As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pAwareP As ESRI.ArcGIS.Geometry.IMAware
        Dim pZAware As ESRI.ArcGIS.Geometry.IZAware
        Dim pZ As ESRI.ArcGIS.Geometry.IZ
        Dim bIsM As Boolean
        Dim bIsZ As Boolean
        Dim dBuff As Double
        Dim iFieldID As Int32
        Dim pFieldDic As Dictionary(Of Int32, String)

        Try
            pFC = pFLayer.FeatureClass
            bIsZ = LayerUtilities.ET_HasZ(pFC)
            bIsM = LayerUtilities.ET_HasM(pFC)
            pGeoDataset = pFC
            pSR = pGeoDataset.SpatialReference


            pZAware = pPolyline
            pAwareP = pPolyline
            pAwareP.MAware = bIsM

            If bIsZ Then
                If pZAware.ZAware = False Then
                    pZAware.ZAware = True
                    pZ = pPolyline
                    pZ.SetConstantZ(0)
                End If
            Else
                pZAware.ZAware = False
            End If

            pTopo = pPolyline
            pTopo.IsKnownSimple = False
            pTopo.Simplify()

            dBuff = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFC)


            If bAdd = True Then
                pFLoad = pFC.CreateFeature

                pPolyline.SnapToSpatialReference()
                pFLoad.Shape = pPolyline
                pFieldDic = ET_GetValidFieldValues(pFC, pNewFeature)
                If Not pFieldDic Is Nothing Then

                    For Each iFieldID In pFieldDic.Keys
                        pFLoad.Value(iFieldID) = pFieldDic.Item(iFieldID)
                    Next
                End If

                pFLoad.Store()

                If sAction = sCOPYOVER Then
                    pRefresh.Add(pPolyline)
                    Return True
                Else

                    ' Here a zero count is raised to 1, so neighbours are always intersected after
                    ' an add.
                    If fCount = 0 Then fCount = 1
                    If fCount > 0 Then
                        pFCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFC, pSR, "", "")
                        Call ET_SelectAndIntersect2(pFLayer, pFCursor, fCount, pRefresh, dBuff, bOver)
                    Else
                        pRefresh.Add(pPolyline)
                    End If
                End If
            Else

                If fCount > 0 Then
                    pFCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFC, pSR, "", "")
                    Call ET_SplitWithPolyline2(pFLayer, pFCursor, pPolyline, fCount, pRefresh, dBuff, bOver)
                Else
                    pRefresh.Add(pPolyline)
                End If

            End If

            Return True

        Catch ex As Exception
            MsgBox(Err.Description & "pt1" & i)
            Return False
        Finally
            ET_ReleaseObject(pFCursor)
        End Try
    End Function

    ''' <summary>
    ''' Writes fieldDic's values onto every feature from the cursor that has a shape, and marks each
    ''' one for redraw.
    ''' </summary>
    Public Function ET_PasteAttributes(ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, _
                                       ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal fieldDic As Dictionary(Of String, String), _
                                       ByVal bEditing As Boolean, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean
        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pGeo As ESRI.ArcGIS.Geometry.IGeometry
        Dim OID As Long
        Dim Count As Integer

        Try
            pFC = pFLayer.FeatureClass
            Count = pFC.FeatureCount(Nothing)


            ' The limit is tested against the whole class's feature count, not against the number
            ' of features in the cursor.
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If Count >= 100 Then
                    MsgBox("Unregistered version is just for less than 100 features! Please register")
                    Return False
                End If
            End If

            ET_PasteAttributes = True
            pFeature = pFeatureCursor.NextFeature()

            Do Until pFeature Is Nothing

                If Not pFeature.Shape Is Nothing Then

                    pGeo = pFeature.Shape
                    ' Updates go through the same cursor the feature came from, as UpdateFeature
                    ' requires.
                    ET_PasteAttributes = ET_UpdateAttributes(pFeatureCursor, pFeature, pFC, bEditing, fieldDic) AndAlso ET_PasteAttributes
                    pRefresh.Add(pGeo)
                End If

                pFeature = pFeatureCursor.NextFeature()

            Loop

            Return ET_PasteAttributes

        Catch ex As Exception
            MsgBox(Err.Description & vbCrLf & OID)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes fieldDic's text values onto pFeature with type and domain checks, then saves it
    ''' through the cursor. It opens its own edit session only when the caller has none and the
    ''' workspace is not SDE.
    ''' </summary>
    Public Function ET_UpdateAttributes(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, _
                                        ByVal pFeature As ESRI.ArcGIS.Geodatabase.IFeature, _
                                        ByVal pTargetFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
                                        ByVal bEditing As Boolean, _
                                        ByVal fieldDic As Dictionary(Of String, String)) As Boolean
        ' i is a progress marker shown in the error message to locate the failing step.
        Dim i As Integer = Nothing
        Dim item As String = Nothing
        Dim val As String = ""
        Dim pObj As Object = Nothing
        Dim ID As Integer = Nothing
        Dim bGetID As Boolean
        Dim bGetIDField As Boolean = Nothing
        Dim iIDFieldID As Integer = Nothing
        Dim iFieldID As Integer
        Dim dcm_FieldID As Dictionary(Of Integer, String)
        Dim pField As ESRI.ArcGIS.Geodatabase.IField
        Dim valField As String
        Dim pOwnEditor As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit = Nothing
        Dim bOwnOperation As Boolean = False

        Try
            bGetID = ET_HasField(pTargetFClass, ID)
            If bGetID = True Then
                dcm_FieldID = New Dictionary(Of Integer, String)

                bGetIDField = ET_FieldBelong(pTargetFClass, dcm_FieldID, val)
                If bGetIDField = True Then
                    iIDFieldID = pTargetFClass.FindField(val)
                End If
            End If

            If bGetIDField = True Then
                ' The ID is written before the loop, so a "NULL" aimed at the ID field cannot
                ' clear it.
                pFeature.Value(iIDFieldID) = ID
            End If

            i = 1
            For Each valField In fieldDic.Keys
                item = valField 'item is editable field through selection
                i = 11

                iFieldID = pTargetFClass.FindField(item) '// Get the index of field you are going to write

                If iFieldID = -1 Then Continue For
                pField = pTargetFClass.Fields.Field(iFieldID)
                i = 12

                ' The text NULL, in any case, means database null. Any other text is kept as
                ' given.
                Select Case UCase(fieldDic(valField))
                    Case "NULL"
                        pObj = DBNull.Value
                    Case Else
                        pObj = fieldDic(valField)
                End Select
                i = 13

                If IsDBNull(pObj) = True Then
                    ' Null is ignored for non-nullable fields, which keep their current value.
                    If pField.IsNullable = True Then
                        If bGetIDField = True Then
                            ' iIDFieldID holds a valid index only when bGetIDField is True, hence
                            ' the nested test.
                            If iFieldID = iIDFieldID Then
                                pFeature.Value(iIDFieldID) = ID
                            Else
                                pFeature.Value(iFieldID) = pObj
                            End If
                        Else
                            pFeature.Value(iFieldID) = pObj
                        End If
                    End If
                Else

                    ' The domain check result is also the provisional return value. It is
                    ' overwritten with True once the save succeeds.
                    ET_UpdateAttributes = ET_CheckValueIfOK(pTargetFClass, item, pObj)

                    If ET_UpdateAttributes = True Then

                        Select Case pField.Type
                            Case ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger,
                                    ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger,
                                    ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle,
                                    ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                ' Numeric fields are set only from numeric text, and date fields
                                ' only from text IsDate accepts. Other field types are not
                                ' written.
                                If IsNumeric(pObj) = True Then
                                    pFeature.Value(iFieldID) = pObj
                                End If
                            Case ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString
                                pFeature.Value(iFieldID) = pObj
                            Case ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDate
                                If IsDate(fieldDic(valField)) = True Then
                                    pFeature.Value(iFieldID) = CDate(pObj)
                                End If
                        End Select

                    Else
                        MsgBox("Not valid value: " & item)


                    End If
                End If
                i = 19
            Next

            Dim pSpatialReference As ESRI.ArcGIS.Geodatabase.IWorkspace
            Dim pEditor As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit
            Dim strType As String = ""
            i = 2 '//Getting workspace

            pSpatialReference = LayerUtilities.ET_GetEditWorkspace(pTargetFClass, strType)

            i = 21 '//Get editor which is inherited from editabe

            pEditor = pSpatialReference
            i = 3 '//Get start editing and edit operation


            ' The edit session is opened here only when the caller is not editing and the
            ' workspace is not SDE. Otherwise the caller's session covers the update.
            If bEditing = False AndAlso strType <> "SDE" Then
                pEditor.StartEditing(True)
                pOwnEditor = pEditor
                pEditor.StartEditOperation()
                bOwnOperation = True
            End If

            i = 4 '//Update featureCursor
            pFeatureCursor.UpdateFeature(pFeature)
            i = 5 '//Stop editor operation


            If bEditing = False AndAlso strType <> "SDE" Then
                pEditor.StopEditOperation()
                bOwnOperation = False
                ' True saves the edits when the session closes.
                pEditor.StopEditing(True)
            End If

            i = 6 '//complete


            ET_UpdateAttributes = True


        Catch ex As Exception
            MsgBox(Err.Description & vbCrLf & i)
            If Not pOwnEditor Is Nothing AndAlso pOwnEditor.IsBeingEdited() Then
                If bOwnOperation Then pOwnEditor.AbortEditOperation()
                pOwnEditor.StopEditing(False)
            End If
            Return False
        End Try

    End Function

    ' ---- Rule values -----------------------------------------------------------------------------

    ' How a merge carries a field (the union part of a rule), as ET_MergeUpdateAttributes reads it:
    ' north takes the other feature's value, south keeps the saved feature's own value, before and
    ' later compare the two values, average and sum combine them.
    Friend Const north As String = "north"
    Friend Const south As String = "south"
    Friend Const before As String = "before"
    Friend Const later As String = "later"
    Friend Const average As String = "average"
    Friend Const sum As String = "sum"

    ''' <summary>
    ''' The pair of a field that is paired with no other field: ET_GetAttDic always keeps such a
    ''' field. It is upper case because ET_GetAttDic compares it with the upper-cased pair.
    ''' </summary>
    Friend Const unionS As String = "UNION"

    ''' <summary>
    ''' The copy actions ET_PolygonAsPolylineCopyAttributes and ET_AddPolylineCopyAttributes take
    ''' from PolygonEditor.ET_CopySelectedFromLayer, which picks them from the table strings 2122,
    ''' 3029 and 8948: 2122 is the action that only adds the copied line (its fallback for an
    ''' unknown choice), and 8948, offered for polygon sources only, is the one whose clip pass
    ''' removes the lines inside the polygon.
    ''' </summary>
    Friend ReadOnly sCOPYOVER As String = StringTable.GetString(2122)
    Friend ReadOnly sCOPYCLIP As String = StringTable.GetString(8948)

    ' ---- Rule sets -------------------------------------------------------------------------------

    ''' <summary>
    ''' The file the Attributes page of the settings (SettingsForm, CmdSaveAtt) saves the rules in:
    ''' table Rule with one row per layer and field, columns Layer, Field, Split, Pair and Union.
    ''' </summary>
    Private ReadOnly AttRulesFile As String = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CytaRen"), "AttributeRules.xml")

    ''' <summary>
    ''' The split rule of a field the rule table gives no split mode: it names none of the modes
    ''' (null, duplicate, proportional, ranges), so a split copies the value whole, or, when the
    ''' field has a pair field, shares out the range the two hold.
    ''' </summary>
    Private Const sNORULE As String = "NONE"

    ''' <summary>
    ''' The rule a field has when the rule table sets none: no pair field, no split mode (sNORULE)
    ''' and, on a merge, the surviving feature's value kept (the rule PolylineOperations reads as
    ''' My.Resources.str23823).
    ''' </summary>
    Private Function ET_PlainRule() As AppContext.attRulesX
        Dim pRule As New AppContext.attRulesX
        pRule.pair = String.Empty
        pRule.split = sNORULE
        pRule.union = My.Resources.str23823
        Return pRule
    End Function

    ''' <summary>
    ''' The rule set of a layer's fields, keyed by field name: one entry for every field of the
    ''' layer's class that holds an attribute value (not the shape, the OID, GUID, GlobalID, raster
    ''' or blob fields, nor a field that cannot be edited). Each field has the plain rule
    ''' (ET_PlainRule), in which the layer's rules saved on the Attributes page of the settings
    ''' (AttRulesFile) replace each part they set; an empty cell there sets nothing. With no saved
    ''' rules every field keeps the plain rule. An unknown layer gives an empty set.
    ''' </summary>
    Public Function ET_GetIntersectUpdateFieldsDic(ByVal sLayerName As String) As Dictionary(Of String, AppContext.attRulesX)
        Dim pDic As New Dictionary(Of String, AppContext.attRulesX)
        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer = LayerUtilities.GetFeatureLayerByName(sLayerName)
        If pFLayer Is Nothing Then Return pDic
        Dim pFC As IFeatureClass = pFLayer.FeatureClass
        If pFC Is Nothing Then Return pDic

        Dim pFields As IFields = pFC.Fields
        Dim pField As IField
        For i As Integer = 0 To pFields.FieldCount - 1
            pField = pFields.Field(i)
            Select Case pField.Type
                Case esriFieldType.esriFieldTypeGeometry, esriFieldType.esriFieldTypeOID, esriFieldType.esriFieldTypeGUID, _
                     esriFieldType.esriFieldTypeGlobalID, esriFieldType.esriFieldTypeRaster, esriFieldType.esriFieldTypeBlob
                    Continue For
            End Select
            If pField.Editable = False Then Continue For
            If pDic.ContainsKey(pField.Name) Then Continue For
            pDic.Add(pField.Name, ET_PlainRule())
        Next

        If IO.File.Exists(AttRulesFile) Then
            Dim pSet As New DataSet
            pSet.ReadXml(AttRulesFile, XmlReadMode.ReadSchema)
            If pSet.Tables.Contains("Rule") Then
                Dim pRule As AppContext.attRulesX
                Dim sField As String
                For Each pRow As DataRow In pSet.Tables("Rule").Rows
                    If pRow("Layer").ToString() <> sLayerName Then Continue For
                    sField = pRow("Field").ToString()
                    If pDic.ContainsKey(sField) = False Then Continue For
                    pRule = pDic(sField)
                    If pRow("Split").ToString().Length > 0 Then pRule.split = pRow("Split").ToString()
                    If pRow("Pair").ToString().Length > 0 Then pRule.pair = pRow("Pair").ToString()
                    If pRow("Union").ToString().Length > 0 Then pRule.union = pRow("Union").ToString()
                    pDic(sField) = pRule
                Next
            End If
        End If

        Return pDic
    End Function

    ''' <summary>
    ''' The rule set the splitting routines use on a large layer without an advanced licence: the
    ''' fields of ET_GetAttDic, each with the plain rule (ET_PlainRule), so no saved rule applies
    ''' and every value is copied as it is. Nothing when ET_GetAttDic fails.
    ''' </summary>
    Public Function ET_GetAttDicLimited(ByVal sLayerName As String) As Dictionary(Of String, AppContext.attRulesX)
        Dim pFullDic As Dictionary(Of String, AppContext.attRulesX) = ET_GetAttDic(sLayerName)
        If pFullDic Is Nothing Then Return Nothing

        Dim pDic As New Dictionary(Of String, AppContext.attRulesX)
        For Each sField As String In pFullDic.Keys
            pDic.Add(sField, ET_PlainRule())
        Next
        Return pDic
    End Function

    ' ---- Copying and checking attribute values ---------------------------------------------------

    ''' <summary>
    ''' Adds pPolygon to pFLayer with pNewFeature's attributes (those ET_GetValidFieldValues lets
    ''' through) and settles overlaps with the existing polygons by iMode, the modes of
    ''' PolygonEditor.ET_AddPolygon (-2 adds as it is, -1 cuts the new polygon out of the existing
    ''' ones, 0 fills only the uncovered part, 1 cuts holes, ...). The polygon takes the class's Z
    ''' and M awareness first, as the line copies do. The caller's edit operation covers the store.
    ''' Returns ET_AddPolygonA's result, or False after a message on an error.
    ''' </summary>
    Public Function ET_CopyPolygonAttributes(ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, ByVal pPolygon As IPolygon, _
                                             ByVal pNewFeature As IFeature, ByVal iMode As Integer, _
                                             ByVal pRefresh As IInvalidArea) As Boolean
        Try
            Dim pFC As IFeatureClass = pFLayer.FeatureClass

            Dim pZAware As IZAware = pPolygon
            If LayerUtilities.ET_HasZ(pFC) Then
                If pZAware.ZAware = False Then
                    pZAware.ZAware = True
                    CType(pPolygon, IZ).SetConstantZ(0)
                End If
            Else
                pZAware.ZAware = False
            End If
            CType(pPolygon, IMAware).MAware = LayerUtilities.ET_HasM(pFC)

            Dim pTopo As ITopologicalOperator2 = pPolygon
            pTopo.IsKnownSimple = False
            pTopo.Simplify()

            ' ET_GetValidFieldValues keys the values by field index; ET_AddPolygonA takes them by
            ' field name.
            Dim fieldDic As New Dictionary(Of String, String)
            Dim pValues As Dictionary(Of Int32, String) = ET_GetValidFieldValues(pFC, pNewFeature)
            If pValues IsNot Nothing Then
                For Each iField As Int32 In pValues.Keys
                    fieldDic(pFC.Fields.Field(iField).Name) = pValues(iField)
                Next
            End If

            Return PolygonEditor.ET_AddPolygonA(pFLayer, pPolygon, iMode, pRefresh, fieldDic, True, AppContext.MxApplication)

        Catch ex As Exception
            MsgBox(Err.Description)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The name of the class's ID field: a numeric field whose values number the features, so a
    ''' stored feature can be given the next free number.
    ''' </summary>
    Private Const sIDFIELD As String = "ID"

    ''' <summary>
    ''' True when the class has a numeric ID field (sIDFIELD); lID then receives the next free ID:
    ''' one more than the largest value the field holds, or 1 when it holds none.
    ''' </summary>
    Public Function ET_HasField(ByVal pFC As IFeatureClass, ByRef lID As Integer) As Boolean
        Dim pCursor As IFeatureCursor = Nothing
        Try
            Dim iField As Integer = pFC.FindField(sIDFIELD)
            If iField < 0 Then Return False
            If pFC.Fields.Field(iField).Type > esriFieldType.esriFieldTypeDouble Then Return False

            Dim dMax As Double = 0
            Dim pFeature As IFeature
            pCursor = pFC.Search(Nothing, False)
            pFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                If IsNumeric(pFeature.Value(iField)) Then
                    If CDbl(pFeature.Value(iField)) > dMax Then dMax = CDbl(pFeature.Value(iField))
                End If
                pFeature = pCursor.NextFeature
            Loop
            lID = CInt(Math.Floor(dMax)) + 1
            Return True
        Catch ex As Exception
            Return False
        Finally
            ET_ReleaseObject(pCursor)
        End Try
    End Function

    ''' <summary>
    ''' Lists the class's Double fields in dicFields (field index to name) and tells whether the ID
    ''' field is one of them: True, with sFieldName set to its name, when the class keeps its IDs in
    ''' a Double field.
    ''' </summary>
    Public Function ET_FieldBelong(ByVal pFC As IFeatureClass, ByVal dicFields As Dictionary(Of Integer, String), ByRef sFieldName As String) As Boolean
        Try
            Dim pFields As IFields = pFC.Fields
            For i As Integer = 0 To pFields.FieldCount - 1
                If pFields.Field(i).Type = esriFieldType.esriFieldTypeDouble Then
                    dicFields(i) = pFields.Field(i).Name
                End If
            Next

            Dim iField As Integer = pFC.FindField(sIDFIELD)
            If iField < 0 OrElse Not dicFields.ContainsKey(iField) Then Return False
            sFieldName = dicFields(iField)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the class has the field sFieldName and the field accepts oValue: it converts to
    ''' the field's type, fits its length and lies in its domain (IField.CheckValue).
    ''' </summary>
    Public Function ET_CheckValueIfOK(ByVal pFC As IFeatureClass, ByVal sFieldName As String, ByVal oValue As Object) As Boolean
        Try
            Dim iField As Integer = pFC.FindField(sFieldName)
            If iField < 0 Then Return False
            Return pFC.Fields.Field(iField).CheckValue(oValue)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
End Namespace
