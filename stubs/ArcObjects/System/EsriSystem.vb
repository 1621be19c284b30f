' Part of the stand-in for ArcObjects (ESRI.ArcGIS.esriSystem): a plain stand-in for the ArcMap host,
' written for this project. It is not ESRI's code.
Option Strict Off

Namespace ESRI.ArcGIS.esriSystem

    ''' <summary>A unique identifier: a ProgID such as "esriEditor.Editor" or a {GUID} string.</summary>
    Public Interface IUID
        Property Value As Object
        Property SubType As Integer
    End Interface

    Public Class UID
        Implements IUID

        Private m_value As Object

        Public Property Value As Object Implements IUID.Value
            Get
                Return m_value
            End Get
            Set(v As Object)
                m_value = v
            End Set
        End Property

        Public Property SubType As Integer Implements IUID.SubType

        Public Overrides Function ToString() As String
            If m_value Is Nothing Then Return String.Empty
            Return CStr(m_value)
        End Function
    End Class

    Public Class UIDClass
        Inherits UID
    End Class

    ''' <summary>An unordered collection of objects.</summary>
    Public Interface ISet
        Sub Add(unk As Object)
        Sub Remove(unk As Object)
        Sub RemoveAll()
        Sub Reset()
        Function [Next]() As Object
        ReadOnly Property Count As Integer
    End Interface

    ''' <summary>A progress bar that steps between MinRange and MaxRange.</summary>
    Public Interface IStepProgressor
        Property MinRange As Integer
        Property MaxRange As Integer
        Property StepValue As Integer
        Property Position As Integer
        Property Message As String
        Function [Step]() As Integer
        Sub Show()
        Sub Hide()
    End Interface

    Public Interface ITrackCancel
        Function [Continue]() As Boolean
        Sub Cancel()
        Sub Reset()
    End Interface

    Public Interface IStatusBar
        Property Message(pane As Integer) As String
        ReadOnly Property ProgressBar As IStepProgressor
    End Interface

    ''' <summary>Plain step progressor: records its range, position, message and visibility.</summary>
    Public Class StepProgressor
        Implements IStepProgressor

        Public Property MinRange As Integer Implements IStepProgressor.MinRange
        Public Property MaxRange As Integer = 100 Implements IStepProgressor.MaxRange
        Public Property StepValue As Integer = 1 Implements IStepProgressor.StepValue
        Public Property Position As Integer Implements IStepProgressor.Position
        Public Property Message As String = String.Empty Implements IStepProgressor.Message
        Public Property Visible As Boolean

        Public Function [Step]() As Integer Implements IStepProgressor.Step
            Position += StepValue
            If Position > MaxRange Then Position = MaxRange
            Return Position
        End Function

        Public Sub Show() Implements IStepProgressor.Show
            Visible = True
        End Sub

        Public Sub Hide() Implements IStepProgressor.Hide
            Visible = False
        End Sub
    End Class

    ''' <summary>Cancel tracker: Continue is True until the host calls Cancel.</summary>
    Public Class CancelTracker
        Implements ITrackCancel

        Public Property Cancelled As Boolean

        Public Function [Continue]() As Boolean Implements ITrackCancel.Continue
            Return Not Cancelled
        End Function

        Public Sub Cancel() Implements ITrackCancel.Cancel
            Cancelled = True
        End Sub

        Public Sub Reset() Implements ITrackCancel.Reset
            Cancelled = False
        End Sub
    End Class

    ''' <summary>Plain status bar: keeps the text of each pane and one step progressor.</summary>
    Public Class StatusBar
        Implements IStatusBar

        Private ReadOnly m_messages As New Dictionary(Of Integer, String)
        Private ReadOnly m_progressBar As New StepProgressor

        Public Property Message(pane As Integer) As String Implements IStatusBar.Message
            Get
                Dim s As String = Nothing
                If m_messages.TryGetValue(pane, s) Then Return s
                Return String.Empty
            End Get
            Set(value As String)
                m_messages(pane) = value
            End Set
        End Property

        Public ReadOnly Property ProgressBar As IStepProgressor Implements IStatusBar.ProgressBar
            Get
                Return m_progressBar
            End Get
        End Property
    End Class

    ''' <summary>A rectangle in device units (pixels).</summary>
    Public Structure tagRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

End Namespace
