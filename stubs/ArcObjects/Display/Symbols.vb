' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Display): colours and symbols, a plain stand-in for
' the ArcMap host (they hold the values they are given). Written for this project; not ESRI's code.
Option Strict Off

Namespace ESRI.ArcGIS.Display

    Public Class RgbColor
        Implements IRgbColor

        Public Property Red As Integer Implements IRgbColor.Red
        Public Property Green As Integer Implements IRgbColor.Green
        Public Property Blue As Integer Implements IRgbColor.Blue
        Public Property Transparency As Byte = 255 Implements IColor.Transparency
        Public Property UseWindowsDithering As Boolean = True Implements IColor.UseWindowsDithering

        ''' <summary>The colour as one number: red + 256 * green + 65536 * blue.</summary>
        Public Property RGB As Integer Implements IColor.RGB
            Get
                Return (Red And 255) Or ((Green And 255) << 8) Or ((Blue And 255) << 16)
            End Get
            Set(value As Integer)
                Red = value And 255
                Green = (value >> 8) And 255
                Blue = (value >> 16) And 255
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "RGB(" & Red & "," & Green & "," & Blue & ")"
        End Function
    End Class

    Public Class RgbColorClass
        Inherits RgbColor
    End Class

    Public Class SimpleLineSymbol
        Implements ISimpleLineSymbol, ISymbol

        Public Property Color As IColor Implements ILineSymbol.Color
        Public Property Width As Double = 1 Implements ILineSymbol.Width
        Public Property Style As esriSimpleLineStyle Implements ISimpleLineSymbol.Style
        Public Property ROP2 As esriRasterOpCode = esriRasterOpCode.esriROPCopyPen Implements ISymbol.ROP2
    End Class

    Public Class SimpleLineSymbolClass
        Inherits SimpleLineSymbol
    End Class

    Public Class SimpleMarkerSymbol
        Implements ISimpleMarkerSymbol, ISymbol

        Public Property Angle As Double Implements IMarkerSymbol.Angle
        Public Property Color As IColor Implements IMarkerSymbol.Color
        Public Property Size As Double = 8 Implements IMarkerSymbol.Size
        Public Property XOffset As Double Implements IMarkerSymbol.XOffset
        Public Property YOffset As Double Implements IMarkerSymbol.YOffset
        Public Property Style As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
        Public Property Outline As Boolean Implements ISimpleMarkerSymbol.Outline
        Public Property OutlineColor As IColor Implements ISimpleMarkerSymbol.OutlineColor
        Public Property OutlineSize As Double = 1 Implements ISimpleMarkerSymbol.OutlineSize
        Public Property ROP2 As esriRasterOpCode = esriRasterOpCode.esriROPCopyPen Implements ISymbol.ROP2
    End Class

    Public Class SimpleMarkerSymbolClass
        Inherits SimpleMarkerSymbol
    End Class

    Public Class ArrowMarkerSymbol
        Implements IArrowMarkerSymbol, ISymbol

        Public Property Angle As Double Implements IMarkerSymbol.Angle
        Public Property Color As IColor Implements IMarkerSymbol.Color
        Public Property Size As Double = 8 Implements IMarkerSymbol.Size
        Public Property XOffset As Double Implements IMarkerSymbol.XOffset
        Public Property YOffset As Double Implements IMarkerSymbol.YOffset
        Public Property Style As esriArrowMarkerStyle Implements IArrowMarkerSymbol.Style
        Public Property Length As Double = 8 Implements IArrowMarkerSymbol.Length
        Public Property Width As Double = 6 Implements IArrowMarkerSymbol.Width
        Public Property ROP2 As esriRasterOpCode = esriRasterOpCode.esriROPCopyPen Implements ISymbol.ROP2
    End Class

    Public Class ArrowMarkerSymbolClass
        Inherits ArrowMarkerSymbol
    End Class

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol, ISymbol

        Public Property Color As IColor Implements IFillSymbol.Color
        Public Property Outline As ILineSymbol Implements IFillSymbol.Outline
        Public Property Style As esriSimpleFillStyle Implements ISimpleFillSymbol.Style
        Public Property ROP2 As esriRasterOpCode = esriRasterOpCode.esriROPCopyPen Implements ISymbol.ROP2
    End Class

    Public Class SimpleFillSymbolClass
        Inherits SimpleFillSymbol
    End Class

End Namespace
