' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' The two esriSystem pieces that the geometry part needs: IClone and the WKSPoint structure.

Namespace ESRI.ArcGIS.esriSystem

    ''' <summary>Copying of objects (the geometry classes implement it with deep copies).</summary>
    Public Interface IClone
        Function Clone() As IClone
        Sub Assign(src As IClone)
        Function IsEqual(other As IClone) As Boolean
    End Interface

    ''' <summary>A plain X/Y pair, as passed to IGeometryBridge2.SetWKSPoints.</summary>
    Public Structure WKSPoint
        Public X As Double
        Public Y As Double
    End Structure

End Namespace
