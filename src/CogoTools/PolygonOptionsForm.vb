' Constructs the form, building its controls through InitializeComponent.
#Region "Frame Polygon Conversion Settings"

Namespace CogoTools
Friend Class PolygonOptionsForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace

#End Region
