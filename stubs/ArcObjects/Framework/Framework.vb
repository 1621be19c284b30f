' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Framework): a plain stand-in for the ArcMap host
' (application, document, command bars and items, mouse cursor, progress dialog), written for this
' project. It is not ESRI's code. It holds the state it is given and draws nothing.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Framework

    Public Interface IApplication
        ReadOnly Property Document As IDocument
        ReadOnly Property StatusBar As IStatusBar
        Property CurrentTool As ICommandItem
        ReadOnly Property hWnd As Integer
        ReadOnly Property Name As String
        Property Caption As String
        Function FindExtensionByCLSID(extensionCLSID As UID) As Object
        Function FindExtensionByName(extensionName As String) As Object
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
        ReadOnly Property Parent As IApplication
        Property Title As String
    End Interface

    ''' <summary>An item on a command bar: a button, tool, menu or toolbar.</summary>
    Public Interface ICommandItem
        Sub Delete()
        Sub Refresh()
        Sub Execute()
        ReadOnly Property Index As Integer
        Property Group As Boolean
        ReadOnly Property Name As String
        ReadOnly Property Caption As String
        ReadOnly Property Category As String
        ReadOnly Property Parent As ICommandBar
        ReadOnly Property Command As Object
    End Interface

    ''' <summary>A toolbar or menu: an ordered list of command items.</summary>
    Public Interface ICommandBar
        Function Find(identifier As Object, Optional noRecurse As Boolean = False) As ICommandItem
        Function Add(identifier As Object, Optional index As Object = Nothing) As ICommandItem
        Sub Refresh()
        ReadOnly Property Count As Integer
    End Interface

    ''' <summary>The set of command bars of a document.</summary>
    Public Interface ICommandBars
        Function Find(identifier As Object, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem
    End Interface

    Public Interface IMouseCursor
        Sub SetCursor(cursor As Object)
    End Interface

    Public Interface IProgressDialog2
        Sub ShowDialog()
        Sub HideDialog()
        Property Title As String
        Property CancelEnabled As Boolean
        Property Description As String
        Property Animation As Integer
    End Interface

    ''' <summary>
    ''' Plain mouse cursor: SetCursor records the cursor asked for in Shared LastCursor and counts the
    ''' calls, so a host can see the busy cursor a tool shows.
    ''' </summary>
    Public Class MouseCursor
        Implements IMouseCursor

        Private Shared s_lastCursor As Object
        Private Shared s_count As Integer

        Public Sub SetCursor(cursor As Object) Implements IMouseCursor.SetCursor
            s_lastCursor = cursor
            s_count += 1
        End Sub

        Public Shared ReadOnly Property LastCursor As Object
            Get
                Return s_lastCursor
            End Get
        End Property

        Public Shared ReadOnly Property SetCursorCount As Integer
            Get
                Return s_count
            End Get
        End Property
    End Class

    Public Class MouseCursorClass
        Inherits MouseCursor
    End Class

    ''' <summary>
    ''' Plain progress dialog. It is also its own step progressor and cancel tracker, so a helper can
    ''' hand one object out as IProgressDialog2, IStepProgressor and ITrackCancel. Continue is True
    ''' unless the host calls Cancel.
    ''' </summary>
    Public Class ProgressDialog
        Inherits StepProgressor
        Implements IProgressDialog2, ITrackCancel

        Public Property Title As String = String.Empty Implements IProgressDialog2.Title
        Public Property CancelEnabled As Boolean = True Implements IProgressDialog2.CancelEnabled
        Public Property Description As String = String.Empty Implements IProgressDialog2.Description
        Public Property Animation As Integer Implements IProgressDialog2.Animation
        Public Property Cancelled As Boolean
        Public Property DialogVisible As Boolean

        ''' <summary>The cancel tracker the dialog was made for; its Cancel is what the dialog's button would do.</summary>
        Public Property TrackCancel As ITrackCancel

        Public Sub ShowDialog() Implements IProgressDialog2.ShowDialog
            DialogVisible = True
        End Sub

        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            DialogVisible = False
        End Sub

        Public Function [Continue]() As Boolean Implements ITrackCancel.Continue
            Return Not Cancelled
        End Function

        Public Sub Cancel() Implements ITrackCancel.Cancel
            Cancelled = True
            If TrackCancel IsNot Nothing AndAlso TrackCancel IsNot Me Then TrackCancel.Cancel()
        End Sub

        Public Sub Reset() Implements ITrackCancel.Reset
            Cancelled = False
        End Sub
    End Class

    ''' <summary>
    ''' A command item: the command object created from a ProgID (or Nothing when only a name is
    ''' known), its name, and its place on the parent bar.
    ''' </summary>
    Public Class CommandItem
        Implements ICommandItem

        Private ReadOnly m_name As String
        Private ReadOnly m_command As Object
        Friend m_parent As CommandBar

        Public Sub New(name As String, command As Object)
            m_name = If(name, String.Empty)
            m_command = command
        End Sub

        ''' <summary>The ProgID or name the item was created with.</summary>
        Public ReadOnly Property Name As String Implements ICommandItem.Name
            Get
                Return m_name
            End Get
        End Property

        ''' <summary>The command object (a BaseCommand, BaseTool, ...), or Nothing.</summary>
        Public ReadOnly Property Command As Object Implements ICommandItem.Command
            Get
                Return m_command
            End Get
        End Property

        Public Overridable ReadOnly Property Caption As String Implements ICommandItem.Caption
            Get
                Dim c = TryCast(m_command, ESRI.ArcGIS.ADF.BaseClasses.BaseCommand)
                If c IsNot Nothing Then Return c.Caption
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Category As String Implements ICommandItem.Category
            Get
                Dim c = TryCast(m_command, ESRI.ArcGIS.ADF.BaseClasses.BaseCommand)
                If c IsNot Nothing Then Return c.Category
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Parent As ICommandBar Implements ICommandItem.Parent
            Get
                Return m_parent
            End Get
        End Property

        Public Property Group As Boolean Implements ICommandItem.Group

        ''' <summary>Position on the parent bar, or -1 when the item is on no bar.</summary>
        Public ReadOnly Property Index As Integer Implements ICommandItem.Index
            Get
                If m_parent Is Nothing Then Return -1
                Return m_parent.IndexOf(Me)
            End Get
        End Property

        Public Property RefreshCount As Integer

        Public Sub Delete() Implements ICommandItem.Delete
            If m_parent IsNot Nothing Then m_parent.RemoveItem(Me)
        End Sub

        Public Overridable Sub Refresh() Implements ICommandItem.Refresh
            RefreshCount += 1
        End Sub

        ''' <summary>Clicks the item: OnClick on a command.</summary>
        Public Sub Execute() Implements ICommandItem.Execute
            Dim c = TryCast(m_command, ESRI.ArcGIS.ADF.BaseClasses.BaseCommand)
            If c IsNot Nothing Then c.OnClick()
        End Sub

        Public Overrides Function ToString() As String
            Return m_name
        End Function
    End Class

    ''' <summary>
    ''' A toolbar or menu. Find looks an item up by ProgID or name (case-insensitive), also in nested
    ''' bars unless noRecurse; Add creates the item from its ProgID (see CommandBars.CreateCommand).
    ''' </summary>
    Public Class CommandBar
        Inherits CommandItem
        Implements ICommandBar

        Private ReadOnly m_items As New List(Of CommandItem)
        Friend m_owner As CommandBars

        Public Sub New(name As String, Optional barType As ESRI.ArcGIS.SystemUI.esriCmdBarType = ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar, Optional bar As Object = Nothing)
            MyBase.New(name, bar)
            Me.BarType = barType
        End Sub

        Public ReadOnly Property BarType As ESRI.ArcGIS.SystemUI.esriCmdBarType

        Public Overrides ReadOnly Property Caption As String
            Get
                Dim b = TryCast(Command, ESRI.ArcGIS.ADF.BaseClasses.BaseBar)
                If b IsNot Nothing Then Return b.Caption
                Return Name
            End Get
        End Property

        Public ReadOnly Property Items As IList(Of CommandItem)
            Get
                Return m_items.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICommandBar.Count
            Get
                Return m_items.Count
            End Get
        End Property

        Public Property BarRefreshCount As Integer

        Friend Function IndexOf(item As CommandItem) As Integer
            Return m_items.IndexOf(item)
        End Function

        Friend Sub RemoveItem(item As CommandItem)
            If m_items.Remove(item) Then item.m_parent = Nothing
        End Sub

        ''' <summary>Puts an existing item on the bar at index (or at the end when index is out of range).</summary>
        Public Sub InsertItem(item As CommandItem, Optional index As Integer = -1)
            If item Is Nothing Then Return
            If item.m_parent IsNot Nothing Then item.m_parent.RemoveItem(item)
            If index < 0 OrElse index > m_items.Count Then index = m_items.Count
            m_items.Insert(index, item)
            item.m_parent = Me
        End Sub

        Public Function Find(identifier As Object, Optional noRecurse As Boolean = False) As ICommandItem Implements ICommandBar.Find
            Dim key As String = CommandBars.KeyOf(identifier)
            If String.IsNullOrEmpty(key) Then Return Nothing
            For Each item In m_items
                If String.Equals(item.Name, key, StringComparison.OrdinalIgnoreCase) Then Return item
            Next
            If Not noRecurse Then
                For Each item In m_items
                    Dim sub1 = TryCast(item, CommandBar)
                    If sub1 IsNot Nothing Then
                        Dim found = sub1.Find(key, False)
                        If found IsNot Nothing Then Return found
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Creates the command named by the ProgID (a class of a loaded assembly) and puts it at index.
        ''' Returns Nothing when no loaded class has that ProgID.
        ''' </summary>
        Public Function Add(identifier As Object, Optional index As Object = Nothing) As ICommandItem Implements ICommandBar.Add
            Dim key As String = CommandBars.KeyOf(identifier)
            If String.IsNullOrEmpty(key) Then Return Nothing
            Dim app As IApplication = If(m_owner IsNot Nothing, m_owner.Application, Nothing)
            Dim item As CommandItem = CommandBars.CreateItem(key, app)
            If item Is Nothing Then Return Nothing
            Dim i As Integer = -1
            If index IsNot Nothing AndAlso Not TypeOf index Is System.Reflection.Missing Then i = CInt(index)
            InsertItem(item, i)
            Dim subBar = TryCast(item, CommandBar)
            If subBar IsNot Nothing Then subBar.m_owner = m_owner
            Return item
        End Function

        Public Overrides Sub Refresh() Implements ICommandBar.Refresh
            MyBase.Refresh()
            BarRefreshCount += 1
        End Sub
    End Class

    ''' <summary>
    ''' The document's command bars. The host registers the bars it builds with Add (or AddBar, which
    ''' builds a bar from a BaseToolbar/BaseMenu's recorded items); Find looks for a bar by name, then
    ''' for an item by ProgID on any bar.
    ''' </summary>
    Public Class CommandBars
        Implements ICommandBars

        Private ReadOnly m_bars As New List(Of CommandBar)

        Public Sub New(Optional application As IApplication = Nothing)
            Me.Application = application
        End Sub

        ''' <summary>The application handed to OnCreate of each command this set creates.</summary>
        Public Property Application As IApplication

        Public ReadOnly Property Bars As IList(Of CommandBar)
            Get
                Return m_bars.AsReadOnly()
            End Get
        End Property

        ''' <summary>Registers a bar the host created.</summary>
        Public Function Add(name As String, bar As CommandBar) As CommandBar
            If bar Is Nothing Then bar = New CommandBar(name)
            bar.m_owner = Me
            m_bars.Add(bar)
            Return bar
        End Function

        ''' <summary>Creates and registers an empty bar with this name.</summary>
        Public Function Create(name As String, Optional barType As ESRI.ArcGIS.SystemUI.esriCmdBarType = ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar) As CommandBar
            Return Add(name, New CommandBar(name, barType))
        End Function

        ''' <summary>
        ''' Builds a bar from a toolbar or menu object: its items are created by ProgID in order (ProgIDs
        ''' no loaded class has are skipped, as ArcMap skips them), each group start is kept, and the bar
        ''' is registered under the object's Name (its ProgID when Name is empty).
        ''' </summary>
        Public Function AddBar(bar As ESRI.ArcGIS.ADF.BaseClasses.BaseBar, Optional name As String = Nothing) As CommandBar
            If bar Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(name) Then name = bar.Name
            If String.IsNullOrEmpty(name) Then name = ProgIdOf(bar.GetType())
            Dim barType = If(TypeOf bar Is ESRI.ArcGIS.ADF.BaseClasses.BaseMenu, ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeMenu, ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar)
            Dim cb As New CommandBar(name, barType, bar)
            Add(name, cb)
            For Each entry In bar.Items
                Dim item = CommandBars.CreateItem(entry.ProgId, Application)
                If item Is Nothing Then Continue For
                item.Group = entry.BeginGroup
                cb.InsertItem(item)
                Dim subBar = TryCast(item, CommandBar)
                If subBar IsNot Nothing Then subBar.m_owner = Me
            Next
            Return cb
        End Function

        Public Sub Remove(bar As CommandBar)
            m_bars.Remove(bar)
        End Sub

        Public Function Find(identifier As Object, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem Implements ICommandBars.Find
            Dim key As String = KeyOf(identifier)
            If String.IsNullOrEmpty(key) Then Return Nothing
            For Each bar In m_bars
                If String.Equals(bar.Name, key, StringComparison.OrdinalIgnoreCase) Then Return bar
            Next
            For Each bar In m_bars
                Dim found = bar.Find(key, noRecurse)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>The ProgID or name an identifier (a UID, an IUID or a string) stands for.</summary>
        Public Shared Function KeyOf(identifier As Object) As String
            If identifier Is Nothing Then Return Nothing
            If TypeOf identifier Is IUID Then
                Dim v = DirectCast(identifier, IUID).Value
                If v Is Nothing Then Return Nothing
                Return CStr(v)
            End If
            Return CStr(identifier)
        End Function

        ''' <summary>The ProgID of a class: its ProgIdAttribute, else its full name.</summary>
        Public Shared Function ProgIdOf(t As Type) As String
            Dim attrs = t.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), False)
            If attrs.Length > 0 Then Return DirectCast(attrs(0), System.Runtime.InteropServices.ProgIdAttribute).Value
            Return t.FullName
        End Function

        ''' <summary>
        ''' Finds the class of a loaded assembly whose ProgIdAttribute, full name or {GUID} matches
        ''' (case-insensitive), or Nothing.
        ''' </summary>
        Public Shared Function FindCommandType(progIdOrGuid As String) As Type
            If String.IsNullOrEmpty(progIdOrGuid) Then Return Nothing
            Dim wantGuid As Guid
            Dim isGuid As Boolean = Guid.TryParse(progIdOrGuid, wantGuid)
            For Each asm In AppDomain.CurrentDomain.GetAssemblies()
                If asm.IsDynamic Then Continue For
                Dim types As Type()
                Try
                    types = asm.GetTypes()
                Catch ex As System.Reflection.ReflectionTypeLoadException
                    types = ex.Types
                Catch
                    Continue For
                End Try
                For Each t In types
                    If t Is Nothing OrElse Not t.IsClass OrElse t.IsAbstract Then Continue For
                    Dim match As Boolean = False
                    Dim attrs = t.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), False)
                    If attrs.Length > 0 Then
                        match = String.Equals(DirectCast(attrs(0), System.Runtime.InteropServices.ProgIdAttribute).Value, progIdOrGuid, StringComparison.OrdinalIgnoreCase)
                    End If
                    If Not match AndAlso String.Equals(t.FullName, progIdOrGuid, StringComparison.OrdinalIgnoreCase) Then match = True
                    If Not match AndAlso isGuid Then
                        Dim g = t.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
                        If g.Length > 0 Then
                            Dim tg As Guid
                            If Guid.TryParse(DirectCast(g(0), System.Runtime.InteropServices.GuidAttribute).Value, tg) AndAlso tg = wantGuid Then match = True
                        End If
                        Dim cc = t.GetCustomAttributes(GetType(Microsoft.VisualBasic.ComClassAttribute), False)
                        If Not match AndAlso cc.Length > 0 Then
                            Dim tg As Guid
                            If Guid.TryParse(DirectCast(cc(0), Microsoft.VisualBasic.ComClassAttribute).ClassID, tg) AndAlso tg = wantGuid Then match = True
                        End If
                    End If
                    If match Then Return t
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Creates the command item for a ProgID: the object of the matching class, with OnCreate(app)
        ''' called on a BaseCommand; a BaseToolbar/BaseMenu becomes a nested bar holding its items.
        ''' Returns Nothing when no loaded class matches.
        ''' </summary>
        Public Shared Function CreateItem(progIdOrGuid As String, app As IApplication) As CommandItem
            Dim t = FindCommandType(progIdOrGuid)
            If t Is Nothing Then Return Nothing
            Dim obj As Object = Activator.CreateInstance(t)
            Dim bar = TryCast(obj, ESRI.ArcGIS.ADF.BaseClasses.BaseBar)
            If bar IsNot Nothing Then
                Dim cb As New CommandBar(progIdOrGuid, If(TypeOf bar Is ESRI.ArcGIS.ADF.BaseClasses.BaseMenu, ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeMenu, ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar), bar)
                For Each entry In bar.Items
                    If String.Equals(entry.ProgId, progIdOrGuid, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim item = CreateItem(entry.ProgId, app)
                    If item Is Nothing Then Continue For
                    item.Group = entry.BeginGroup
                    cb.InsertItem(item)
                Next
                Return cb
            End If
            Dim cmd = TryCast(obj, ESRI.ArcGIS.ADF.BaseClasses.BaseCommand)
            If cmd IsNot Nothing Then cmd.OnCreate(app)
            Return New CommandItem(progIdOrGuid, obj)
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.Framework

    Public Interface IProgressDialogFactory
        Function Create(trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel, parentWindow As Integer) As ESRI.ArcGIS.esriSystem.IStepProgressor
    End Interface

    ''' <summary>Creates progress dialogs (ProgressDialog: IStepProgressor and IProgressDialog2); the last one made is kept in LastCreated.</summary>
    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory

        Private Shared s_last As ProgressDialog

        Public Function Create(trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel, parentWindow As Integer) As ESRI.ArcGIS.esriSystem.IStepProgressor Implements IProgressDialogFactory.Create
            Dim d As New ProgressDialog()
            d.TrackCancel = trackCancel
            s_last = d
            Return d
        End Function

        Public Shared ReadOnly Property LastCreated As ProgressDialog
            Get
                Return s_last
            End Get
        End Property
    End Class

    Public Class ProgressDialogFactoryClass
        Inherits ProgressDialogFactory
    End Class

End Namespace
