' Reshapes a line feature in place using a single-part reshape polyline, and finds which features
' on a cursor that reshape line would affect. The count and lookup functions both read forward
' through a feature cursor and use the same test: the feature's linear overlap with the reshape
' line must have more than one point. ET_ReshapePolyline replaces one feature's shape while
' keeping its original endpoints, then writes it back through the supplied cursor's UpdateFeature.
' Both lines are added to the caller's refresh area, and errors are shown in a message box
' together with the step reached.
Option Explicit On
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
Module PolylineReshaper
   Public Function ET_ReshapePolyline(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, ByVal pFeature As IFeature, ByVal pReshPolyline As IPolyline, ByVal pRefresh As IInvalidArea) As Boolean
      Dim pFromPoint As IPoint
      Dim pToPoint As IPoint
      Dim pPolyline As IPolyline
      Dim pGeometryColl As IGeometryCollection
      Dim pPath As IPath
      Dim pTopoOp As ITopologicalOperator2
      Dim eStep As Long
      Dim iFtrCount As Integer

      Try
         iFtrCount = pFeatureClass.FeatureCount(Nothing)
         ' Unlicensed use is limited: when the licence check fails and the class already holds 100
         ' or more features, the reshape is refused with a message and returns False.
         If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
            If iFtrCount >= 100 Then
               MsgBox(StringTable.GetString(11171))
               Return False
            End If
         End If

         If Not pFeature Is Nothing Then
            pPolyline = pFeature.ShapeCopy
            ' Exit Try skips the Return True, so an empty shape ends the function with the default
            ' result False.
            If pPolyline.IsEmpty Then Exit Try

            ' Add the reshape and original line to the refresh extent
            pRefresh.Add(pReshPolyline)
            pRefresh.Add(pPolyline)

            ' The original ends are saved here and written back after the reshape, so the line's
            ' endpoints stay fixed whatever the reshape path does near them.
            pFromPoint = pPolyline.FromPoint
            pToPoint = pPolyline.ToPoint
            ' Simplifying first merges touching pieces, so the single-part check below counts the
            ' reshape line's real parts.
            pTopoOp = pReshPolyline
            pTopoOp.IsKnownSimple = False
            pTopoOp.Simplify()

            pGeometryColl = pReshPolyline
            ' Ensure the reshape line is just one part
            If pGeometryColl.GeometryCount <> 1 Then
               MsgBox(StringTable.GetString(33390))
               ' Exit Function returns the default False and leaves the feature unchanged.
               Exit Function
            End If

            pPath = pGeometryColl.Geometry(0)

            ' Since we know it is only a polyline we can ignore the boolean return
            ' on the reshape

            eStep = 5
            Dim bRet As Boolean = pPolyline.Reshape(pPath)

            ' The reshaped line is simplified again before its saved endpoints are restored.
            pTopoOp = pPolyline
            pTopoOp.IsKnownSimple = False
            pTopoOp.Simplify()
            pPolyline.FromPoint = pFromPoint
            pPolyline.ToPoint = pToPoint

            ' eStep only feeds the error message: 5 means the failure came during the reshape, and
            ' 6 means it came while storing the shape.
            eStep = 6
            pFeature.Shape = pPolyline

            ' Must flush the feature back to ArcSDE.
            pFeatureCursor.UpdateFeature(pFeature)

         End If
EXIT_Function:
         Return True
      Catch ex As Exception
         MsgBox(Err.Description & StringTable.GetString(21065) & eStep & StringTable.GetString(33489))
         Return False
      End Try

   End Function
   Public Function ET_GetNumFeaturesToReshape(ByVal pFeatureCursor As IFeatureCursor, pReshPolyline As IPolyline) As Integer
      Dim lNumInsides As Integer
      Dim pRelOp As IRelationalOperator
      Dim pFeature As IFeature
      Dim eStep As Long
      Dim pPolyline As IPolyline
      Dim pTopNew As ITopologicalOperator2
      Dim pPtColl As IPointCollection

      Try
         pRelOp = pReshPolyline
         ' Each NextFeature call moves the cursor forward, so a cursor read to its end here cannot
         ' also be scanned by ET_GetReshFeature.
         pFeature = pFeatureCursor.NextFeature()
         lNumInsides = 0

         Do While Not pFeature Is Nothing
            pPolyline = pFeature.ShapeCopy
            If pPolyline.IsEmpty Then GoTo Jumpto
            pTopNew = pPolyline
            pTopNew.IsKnownSimple = False
            pTopNew.Simplify()
            ' A one-dimensional intersection keeps only shared segments, so a plain crossing gives
            ' no points. Any result with at most one point is skipped, which means only features
            ' overlapping the reshape line along some length are counted.
            pPtColl = CType(pTopNew.Intersect(pReshPolyline, esriGeometryDimension.esriGeometry1Dimension), IPointCollection)
            If pPtColl.PointCount <= 1 Then GoTo Jumpto

            lNumInsides += 1
Jumpto:
            pFeature = pFeatureCursor.NextFeature()
         Loop
         Return lNumInsides
      Catch ex As Exception
         MsgBox(Err.Description & StringTable.GetString(21065) & eStep & StringTable.GetString(33351))
         Return 2
      End Try
   End Function
   ''' <summary>
   ''' Applies the same overlap test as the count function but returns the first feature that
   ''' passes, leaving the cursor just past it. It returns Nothing when no feature qualifies or an
   ''' error occurs.
   ''' </summary>
   Public Function ET_GetReshFeature(ByVal pFeatureCursor As IFeatureCursor, pReshPolyline As IPolyline) As IFeature
      Dim pRelOp As IRelationalOperator
      Dim pFeature As IFeature = Nothing
      Dim lNumInsides As Integer
      Dim pPolyline As IPolyline
      Dim pTopNew As ITopologicalOperator2
      Dim pPtColl As IPointCollection
      Dim eStep As Long

      Try
         pRelOp = pReshPolyline
         pFeature = pFeatureCursor.NextFeature()
         lNumInsides = 0

         Do While Not pFeature Is Nothing
            pPolyline = pFeature.ShapeCopy
            If pPolyline.IsEmpty Then GoTo Jumpto
            pTopNew = pPolyline
            pTopNew.IsKnownSimple = False
            pTopNew.Simplify()
            pPtColl = CType(pTopNew.Intersect(pReshPolyline, esriGeometryDimension.esriGeometry1Dimension), IPointCollection)
            If pPtColl.PointCount <= 1 Then GoTo Jumpto

            Return pFeature
Jumpto:
            pFeature = pFeatureCursor.NextFeature()
         Loop

         Return Nothing
      Catch ex As Exception
         MsgBox(Err.Description & StringTable.GetString(21065) & eStep & StringTable.GetString(33351))
         Return Nothing
      End Try
   End Function

End Module
End Namespace
