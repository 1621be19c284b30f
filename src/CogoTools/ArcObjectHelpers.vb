Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
    ''' <summary>
    ''' Helpers around ArcObjects that the tools and modules share.
    ''' </summary>
    Friend Module ArcObjectHelpers

        Private Const ArcGISKey As String = "SOFTWARE\ESRI\ArcGIS"

        ''' <summary>
        ''' ArcGIS's default XY tolerance, used for a class whose spatial reference gives none.
        ''' </summary>
        Private Const DefaultXYTolerance As Double = 0.001

        ''' <summary>
        ''' Math.Round takes at most 15 decimals, so no tolerance yields more.
        ''' </summary>
        Private Const MaxDecimalDigits As Integer = 15

        ''' <summary>
        ''' The tolerance taken from an extent is this fraction of its longer side.
        ''' </summary>
        Private Const ExtentToleranceRatio As Double = 0.001

        ''' <summary>The installed ArcGIS version, e.g. "10.2.1"; empty when ArcGIS is not installed.</summary>
        Friend Function GetArcGISVersion() As String
            Return ReadArcGISValue("RealVersion")
        End Function

        ''' <summary>The ArcGIS install folder; empty when ArcGIS is not installed.</summary>
        Friend Function GetArcGISInstallDir() As String
            Return ReadArcGISValue("InstallDir")
        End Function

        Private Function ReadArcGISValue(ByVal name As String) As String
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(ArcGISKey)
                If key Is Nothing Then Return String.Empty
                Return CStr(key.GetValue(name, String.Empty))
            End Using
        End Function

        ''' <summary>
        ''' Drops one COM reference to the object (a cursor, buffer, map, document, ...), so cursors do
        ''' not hold their tables open until the garbage collector runs. Nothing and objects that are
        ''' not COM objects are left alone; a failure is ignored, because callers release in Finally.
        ''' </summary>
        Friend Sub ET_ReleaseObject(ByVal o As Object)
            Try
                If o IsNot Nothing AndAlso Marshal.IsComObject(o) Then Marshal.ReleaseComObject(o)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' True when the editor is in an edit session, so an edit can start. False for Nothing.
        ''' </summary>
        Friend Function ET_IsValidCurrEditSession(ByVal pEditor As IEditor) As Boolean
            Try
                If pEditor Is Nothing Then Return False
                Return pEditor.EditState = esriEditState.esriStateEditing
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The XY tolerance (fuzzy distance) of the class's spatial reference, in the class's units.
        ''' A class whose spatial reference gives no tolerance gets ArcGIS's default, 0.001.
        ''' </summary>
        Friend Function ET_SpatRef_GetXYTolerance(ByVal pFeatureClass As IFeatureClass) As Double
            Try
                Dim pGeoDataset As IGeoDataset = TryCast(pFeatureClass, IGeoDataset)
                If pGeoDataset Is Nothing Then Return DefaultXYTolerance
                Dim pTolerance As ISpatialReferenceTolerance = TryCast(pGeoDataset.SpatialReference, ISpatialReferenceTolerance)
                If pTolerance Is Nothing Then Return DefaultXYTolerance
                Dim dTolerance As Double = pTolerance.XYTolerance
                If Double.IsNaN(dTolerance) OrElse dTolerance <= 0 Then Return DefaultXYTolerance
                Return dTolerance
            Catch
                Return DefaultXYTolerance
            End Try
        End Function

        ''' <summary>
        ''' The number of decimals a tolerance implies: 0.001 gives 3, 0.005 gives 3, 0.5 gives 1 and
        ''' 2 gives 0. A tolerance of 0 or less, or one finer than 1E-15, gives 15, the most Math.Round
        ''' takes.
        ''' </summary>
        Friend Function GetDecimalDigits(ByVal dTolerance As Double) As Integer
            If Double.IsNaN(dTolerance) OrElse dTolerance <= 0 Then Return MaxDecimalDigits
            ' The small margin keeps exact powers of ten (0.001 = 1E-3) from rounding up to 4.
            Dim dDigits As Double = Math.Ceiling(-Math.Log10(dTolerance) - 0.000000001)
            If dDigits < 0 Then Return 0
            If dDigits > MaxDecimalDigits Then Return MaxDecimalDigits
            Return CInt(dDigits)
        End Function

        ''' <summary>
        ''' A tolerance that follows the extent: a thousandth of its longer side, so the same work
        ''' gets a finer tolerance when zoomed in. An empty or missing envelope gives 0.
        ''' </summary>
        Friend Function ComputeExtentTolerance(ByVal pEnvelope As IEnvelope) As Double
            If pEnvelope Is Nothing Then Return 0
            If pEnvelope.IsEmpty Then Return 0
            Return Math.Max(pEnvelope.Width, pEnvelope.Height) * ExtentToleranceRatio
        End Function

        ''' <summary>
        ''' Converts a tolerance given in the units of pSRefMap (the map, where the user clicked) into
        ''' the units of pSRefLayer (the layer whose features are searched), measured at pPoint, since
        ''' the size of a unit can change across the map. The point may carry either reference; one
        ''' without a reference is taken to be in the map's. Where either reference is missing or both
        ''' are the same object, the tolerance is returned as it is.
        ''' </summary>
        Friend Function ET_Calculate_Point_FuzzyTolerance(ByVal pPoint As IPoint, ByVal dTolerance As Double, _
                                                          ByVal pSRefLayer As ISpatialReference, ByVal pSRefMap As ISpatialReference) As Double
            If pPoint Is Nothing OrElse pPoint.IsEmpty Then Return dTolerance
            If dTolerance <= 0 Then Return dTolerance
            If pSRefLayer Is Nothing OrElse pSRefMap Is Nothing OrElse pSRefLayer Is pSRefMap Then Return dTolerance
            Try
                Dim pFrom As IPoint = New ESRI.ArcGIS.Geometry.Point
                pFrom.PutCoords(pPoint.X, pPoint.Y)
                pFrom.SpatialReference = If(pPoint.SpatialReference, pSRefMap)
                pFrom.Project(pSRefMap)

                Dim pTo As IPoint = New ESRI.ArcGIS.Geometry.Point
                pTo.PutCoords(pFrom.X + dTolerance, pFrom.Y)
                pTo.SpatialReference = pSRefMap

                pFrom.Project(pSRefLayer)
                pTo.Project(pSRefLayer)
                Dim dX As Double = pTo.X - pFrom.X
                Dim dY As Double = pTo.Y - pFrom.Y
                Dim dConverted As Double = Math.Sqrt(dX * dX + dY * dY)
                If Double.IsNaN(dConverted) OrElse dConverted <= 0 Then Return dTolerance
                Return dConverted
            Catch
                Return dTolerance
            End Try
        End Function

        ''' <summary>
        ''' The direction of a segment from its start to its end point, in degrees clockwise from
        ''' north (0 up to but not including 360): east is 90, south 180, west 270. An arc is measured
        ''' along its chord.
        ''' </summary>
        Friend Function GetLineDirection(ByVal pSegment As ISegment) As Double
            Dim pFrom As IPoint = pSegment.FromPoint
            Dim pTo As IPoint = pSegment.ToPoint
            Dim dAzimuth As Double = Math.Atan2(pTo.X - pFrom.X, pTo.Y - pFrom.Y) * 180.0 / Math.PI
            If dAzimuth < 0 Then dAzimuth += 360.0
            If dAzimuth >= 360.0 Then dAzimuth -= 360.0
            Return dAzimuth
        End Function

        ''' <summary>
        ''' The editing priority as the text the prompt shows, written in the current culture. Text
        ''' that is not a number is shown as it is.
        ''' </summary>
        Friend Function FormatPriority(ByVal sPriority As String) As String
            If Not IsNumeric(sPriority) Then Return sPriority
            Return CStr(CInt(sPriority))
        End Function

        ''' <summary>
        ''' The priority typed in the prompt, read back as a whole number in the current culture (the
        ''' inverse of FormatPriority). Text that is not a number throws, as CInt does; callers narrow
        ''' the result to Short.
        ''' </summary>
        Friend Function ParsePriority(ByVal sText As String) As Integer
            Return CInt(Trim(sText))
        End Function

        ''' <summary>
        ''' Opens ArcMap's progress dialog and hands back its three views: the dialog, its step
        ''' progressor (range 0 to lMax, advancing by lStep, showing sMessage) and the cancel tracker
        ''' the dialog's Cancel button sets. False when the dialog could not be made; the objects are
        ''' then whatever was made so far.
        ''' </summary>
        Friend Function ET_InitProgDlg(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor, ByRef pTrackCancel As ITrackCancel, _
                                       ByVal lMax As Integer, ByVal lStep As Integer, ByVal sTitle As String, ByVal sMessage As String, _
                                       ByVal bCancelEnabled As Boolean) As Boolean
            Try
                pTrackCancel = New CancelTracker
                Dim hWnd As Integer = 0
                Dim pApp As IApplication = TryCast(AppContext.MxApplication, IApplication)
                If pApp IsNot Nothing Then hWnd = pApp.hWnd
                Dim pFactory As IProgressDialogFactory = New ProgressDialogFactory
                pStepPro = pFactory.Create(pTrackCancel, hWnd)
                pProgDlg = CType(pStepPro, IProgressDialog2)
                pProgDlg.CancelEnabled = bCancelEnabled
                pProgDlg.Title = sTitle
                pStepPro.MinRange = 0
                pStepPro.MaxRange = Math.Max(lMax, 1)
                pStepPro.StepValue = Math.Max(lStep, 1)
                pStepPro.Position = 0
                pStepPro.Message = sMessage
                pStepPro.Show()
                pProgDlg.ShowDialog()
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Hides the progress dialog that ET_InitProgDlg opened and lets go of its three views. Any
        ''' of them may be Nothing, as when the dialog was never opened.
        ''' </summary>
        Friend Function ET_KillProgDlg(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor, ByRef pTrackCancel As ITrackCancel) As Boolean
            Dim bOK As Boolean = True
            Try
                If pStepPro IsNot Nothing Then pStepPro.Hide()
            Catch
                bOK = False
            End Try
            Try
                If pProgDlg IsNot Nothing Then pProgDlg.HideDialog()
            Catch
                bOK = False
            End Try
            pProgDlg = Nothing
            pStepPro = Nothing
            pTrackCancel = Nothing
            Return bOK
        End Function

        ''' <summary>
        ''' How many items pass between two progress updates: one update per hundredth of the count,
        ''' and never less than every item.
        ''' </summary>
        Friend Function ProgressInterval(ByVal lCount As Integer) As Integer
            Return Math.Max(1, lCount \ 100)
        End Function

        ''' <summary>
        ''' A polyline through the points in their order, in the spatial reference of the first point.
        ''' </summary>
        Friend Function CreatePolyline(ByVal pPoints As IPointCollection) As IPolyline
            Dim pPolyline As IPolyline = New Polyline
            If pPoints Is Nothing OrElse pPoints.PointCount = 0 Then Return pPolyline
            Dim pFirst As IPoint = pPoints.Point(0)
            If pFirst.SpatialReference IsNot Nothing Then pPolyline.SpatialReference = pFirst.SpatialReference
            Dim pPolylinePoints As IPointCollection = CType(pPolyline, IPointCollection)
            pPolylinePoints.AddPointCollection(pPoints)
            Return pPolyline
        End Function

        ''' <summary>
        ''' Reads the Z domain of the class's spatial reference into dMax and dMin. False, leaving both
        ''' as they are, when the class has no spatial reference or the reference has no Z domain.
        ''' </summary>
        Friend Function ET_GetZDomain(ByVal pFeatureClass As IFeatureClass, ByRef dMax As Double, ByRef dMin As Double) As Boolean
            Try
                Dim pSRef As ISpatialReference = ClassSpatialReference(pFeatureClass)
                If pSRef Is Nothing OrElse Not pSRef.HasZPrecision Then Return False
                Dim dLow As Double, dHigh As Double
                pSRef.GetZDomain(dLow, dHigh)
                dMin = dLow
                dMax = dHigh
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads the M domain of the class's spatial reference into dMax and dMin. False, leaving both
        ''' as they are, when the class has no spatial reference or the reference has no M domain.
        ''' </summary>
        Friend Function ET_GetMDomain(ByVal pFeatureClass As IFeatureClass, ByRef dMax As Double, ByRef dMin As Double) As Boolean
            Try
                Dim pSRef As ISpatialReference = ClassSpatialReference(pFeatureClass)
                If pSRef Is Nothing OrElse Not pSRef.HasMPrecision Then Return False
                Dim dLow As Double, dHigh As Double
                pSRef.GetMDomain(dLow, dHigh)
                dMin = dLow
                dMax = dHigh
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Function ClassSpatialReference(ByVal pFeatureClass As IFeatureClass) As ISpatialReference
            Dim pGeoDataset As IGeoDataset = TryCast(pFeatureClass, IGeoDataset)
            If pGeoDataset Is Nothing Then Return Nothing
            Return pGeoDataset.SpatialReference
        End Function

        ''' <summary>
        ''' True when ArcMap's topology extension is loaded, so the map topology can be used.
        ''' </summary>
        Friend Function IsTopologyEnabled() As Boolean
            Try
                Dim pApp As IApplication = TryCast(AppContext.MxApplication, IApplication)
                If pApp Is Nothing Then Return False
                Dim pUID As New UID
                pUID.Value = "esriEditorExt.TopologyExtension"
                Return TypeOf pApp.FindExtensionByCLSID(pUID) Is ITopologyExtension
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' True when geometry in pSRef2 can be used in pSRef1 as it is: both references are the same,
        ''' or one of them is missing, so there is nothing to project from or to. Otherwise False, and
        ''' bCanProject tells whether the geometry can be projected from one to the other.
        ''' </summary>
        Friend Function ET_CheckSpatialReference3(ByVal pSRef1 As ISpatialReference, ByVal pSRef2 As ISpatialReference, ByRef bCanProject As Boolean) As Boolean
            bCanProject = False
            Try
                If pSRef1 Is pSRef2 Then Return True
                If pSRef1 Is Nothing OrElse pSRef2 Is Nothing Then Return True
                Dim pClone1 As IClone = TryCast(pSRef1, IClone)
                Dim pClone2 As IClone = TryCast(pSRef2, IClone)
                If pClone1 IsNot Nothing AndAlso pClone2 IsNot Nothing AndAlso pClone1.IsEqual(pClone2) Then Return True
                ' An unknown coordinate system has no definition to project from or to.
                bCanProject = Not (TypeOf pSRef1 Is IUnknownCoordinateSystem OrElse TypeOf pSRef2 Is IUnknownCoordinateSystem)
                Return False
            Catch
                bCanProject = False
                Return False
            End Try
        End Function

        ''' <summary>
        ''' True when the geometry cannot become a polygon: Nothing, empty, not a polyline, of no
        ''' length, or with fewer than three vertices.
        ''' </summary>
        Friend Function IsInvalidPolyline(ByVal pGeometry As IGeometry) As Boolean
            Try
                If pGeometry Is Nothing Then Return True
                If pGeometry.IsEmpty Then Return True
                If pGeometry.GeometryType <> esriGeometryType.esriGeometryPolyline Then Return True
                Dim pPolyline As IPolyline = CType(pGeometry, IPolyline)
                If Not (pPolyline.Length > 0) Then Return True
                Dim pPoints As IPointCollection = CType(pGeometry, IPointCollection)
                Return pPoints.PointCount < 3
            Catch
                Return True
            End Try
        End Function

        ''' <summary>
        ''' The shape type of the class as a shapefile names it: "POINT", "POLYLINE", "POLYGON",
        ''' "MULTIPOINT" ...; empty for Nothing.
        ''' </summary>
        Friend Function ET_GetShapeTypeFromFC(ByVal pFeatureClass As IFeatureClass) As String
            If pFeatureClass Is Nothing Then Return String.Empty
            Return pFeatureClass.ShapeType.ToString().Replace("esriGeometry", "").ToUpperInvariant()
        End Function

    End Module
End Namespace
