' Part of the stand-in for ArcObjects (ESRI.ArcGIS.ADF.BaseClasses): a plain stand-in for the ArcMap host's
' base classes for commands, tools, menus and toolbars, written for this project. It is not ESRI's code.
Option Strict Off

Imports System.Collections.Generic

Namespace ESRI.ArcGIS.ADF.BaseClasses

    ''' <summary>
    ''' Base of a button command. The protected fields hold what the derived constructor sets; the
    ''' Overridable members return them unless a derived class overrides them. The host calls
    ''' OnCreate(application) once, then reads Enabled/Caption and calls OnClick.
    ''' </summary>
    Public MustInherit Class BaseCommand

        Protected m_enabled As Boolean = True
        Protected m_checked As Boolean
        Protected m_category As String = String.Empty
        Protected m_caption As String = String.Empty
        Protected m_message As String = String.Empty
        Protected m_toolTip As String = String.Empty
        Protected m_name As String = String.Empty
        Protected m_helpFile As String = String.Empty
        Protected m_helpID As Integer
        Protected m_bitmap As System.Drawing.Bitmap

        Protected Sub New()
        End Sub

        Public Overridable Sub OnCreate(hook As Object)
        End Sub

        Public Overridable Sub OnClick()
        End Sub

        Public Overridable ReadOnly Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
        End Property

        Public Overridable ReadOnly Property Checked As Boolean
            Get
                Return m_checked
            End Get
        End Property

        Public Overridable ReadOnly Property Caption As String
            Get
                Return m_caption
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public Overridable ReadOnly Property Category As String
            Get
                Return m_category
            End Get
        End Property

        Public Overridable ReadOnly Property Message As String
            Get
                Return m_message
            End Get
        End Property

        Public Overridable ReadOnly Property Tooltip As String
            Get
                Return m_toolTip
            End Get
        End Property

        Public Overridable ReadOnly Property Bitmap As Integer
            Get
                If m_bitmap Is Nothing Then Return 0
                Return 1
            End Get
        End Property

        ''' <summary>The image the derived class set, for a host that shows it.</summary>
        Public ReadOnly Property Image As System.Drawing.Bitmap
            Get
                Return m_bitmap
            End Get
        End Property

        Public Overridable ReadOnly Property HelpFile As String
            Get
                Return m_helpFile
            End Get
        End Property

        Public Overridable ReadOnly Property HelpContextID As Integer
            Get
                Return m_helpID
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Base of a tool: a command that also takes the map's mouse and key events while it is the
    ''' application's current tool.
    ''' </summary>
    Public MustInherit Class BaseTool
        Inherits BaseCommand

        Protected m_cursor As System.Windows.Forms.Cursor
        Protected m_deactivate As Boolean = True

        Protected Sub New()
        End Sub

        Public Overridable Sub OnMouseDown(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        End Sub

        Public Overridable Sub OnMouseMove(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        End Sub

        Public Overridable Sub OnMouseUp(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        End Sub

        Public Overridable Sub OnDblClick()
        End Sub

        Public Overridable Sub OnKeyDown(keyCode As Integer, Shift As Integer)
        End Sub

        Public Overridable Sub OnKeyUp(keyCode As Integer, Shift As Integer)
        End Sub

        Public Overridable Function OnContextMenu(X As Integer, Y As Integer) As Boolean
            Return False
        End Function

        Public Overridable Sub Refresh(hDC As Integer)
        End Sub

        Public Overridable Function Deactivate() As Boolean
            Return m_deactivate
        End Function

        Public Overridable ReadOnly Property Cursor As Integer
            Get
                If m_cursor Is Nothing Then Return 0
                Return m_cursor.Handle.ToInt32()
            End Get
        End Property

        ''' <summary>The cursor the derived class set, for a host that shows it.</summary>
        Public ReadOnly Property ToolCursor As System.Windows.Forms.Cursor
            Get
                Return m_cursor
            End Get
        End Property
    End Class

    ''' <summary>One entry of a menu or toolbar: the ProgID (or {GUID}) and whether a group starts there.</summary>
    Public Class BarItem
        Public Sub New(progId As String, beginGroup As Boolean)
            Me.ProgId = progId
            Me.BeginGroup = beginGroup
        End Sub

        Public ReadOnly Property ProgId As String
        Public ReadOnly Property BeginGroup As Boolean

        Public Overrides Function ToString() As String
            Return If(BeginGroup, "| ", "") & ProgId
        End Function
    End Class

    ''' <summary>Records AddItem/BeginGroup calls in order; the host reads them back through Items.</summary>
    Public MustInherit Class BaseBar
        Private ReadOnly m_items As New List(Of BarItem)
        Private m_groupPending As Boolean

        Protected Sub New()
        End Sub

        Public Sub AddItem(progIdOrGuid As String)
            m_items.Add(New BarItem(progIdOrGuid, m_groupPending))
            m_groupPending = False
        End Sub

        Public Sub AddItem(uid As ESRI.ArcGIS.esriSystem.UID)
            AddItem(If(uid Is Nothing OrElse uid.Value Is Nothing, String.Empty, CStr(uid.Value)))
        End Sub

        Public Sub AddItem(guid As System.Guid)
            AddItem(guid.ToString("B"))
        End Sub

        ''' <summary>The next item added starts a new group.</summary>
        Public Sub BeginGroup()
            m_groupPending = True
        End Sub

        Public ReadOnly Property Items As IList(Of BarItem)
            Get
                Return m_items.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property ItemCount As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Public ReadOnly Property Item(index As Integer) As BarItem
            Get
                Return m_items(index)
            End Get
        End Property

        Public Overridable ReadOnly Property Caption As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String
            Get
                Return String.Empty
            End Get
        End Property
    End Class

    Public MustInherit Class BaseMenu
        Inherits BaseBar

        Protected Sub New()
        End Sub
    End Class

    Public MustInherit Class BaseToolbar
        Inherits BaseBar

        Protected Sub New()
        End Sub
    End Class

End Namespace
