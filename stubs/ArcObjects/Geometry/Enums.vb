' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' The enumerations of ESRI.ArcGIS.Geometry that the plug-in uses. Callers compare with the names only,
' except esriNoExtension, which is also passed as a literal 0.

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryPath = 6
        esriGeometryAny = 7
        esriGeometryRing = 11
        esriGeometryLine = 13
        esriGeometryCircularArc = 14
        esriGeometryBezier3Curve = 15
        esriGeometryBag = 17
    End Enum

    Public Enum esriGeometryDimension
        esriGeometryNoDimension = -1
        esriGeometry0Dimension = 1
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
    End Enum

    ''' <summary>How a curve is extended past its ends. Bit 1: at the from end, bit 2: at the to end.</summary>
    Public Enum esriSegmentExtension
        esriNoExtension = 0
        esriExtendTangentAtFrom = 1
        esriExtendTangentAtTo = 2
        esriExtendTangents = 3
    End Enum

    Public Enum esriArcOrientation
        esriArcClockwise = 0
        esriArcCounterClockwise = 1
        esriArcMinor = 2
        esriArcMajor = 3
    End Enum

End Namespace
