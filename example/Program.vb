Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI

Namespace Example
    ''' <summary>
    ''' Plays ArcMap's part for the plug-in: builds the stand-in application with a map and an edit
    ''' session, creates the plug-in's toolbars and menus and their items, shows them as buttons and
    ''' passes clicks and the map panel's mouse and key events to the commands and the current tool.
    ''' </summary>
    Module Program

        Private app As AppRef
        Private mapPanel As Panel
        Private mouseDownAt As System.Drawing.Point?

        <STAThread()>
        Sub Main()
            Application.EnableVisualStyles()
            Dim window As New Form With {.Text = "ArcMap (example host)", .Size = New Size(1000, 900)}
            Dim bars As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 450, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
            mapPanel = New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
            window.Controls.Add(mapPanel)
            window.Controls.Add(bars)
            window.CreateControl()

            app = CreateApplication(mapPanel)
            app.hWnd = window.Handle.ToInt32()
            Dim plugin As Reflection.Assembly = GetType(CytaRen.ETGRToolbar).Assembly
            For Each t As Type In plugin.GetTypes()
                If t.IsSubclassOf(GetType(BaseBar)) AndAlso Not t.IsAbstract Then bars.Controls.Add(ShowBar(CType(Activator.CreateInstance(t), BaseBar)))
            Next
            bars.Controls.Add(ShowCustomize(plugin))

            AddHandler mapPanel.MouseDown, AddressOf MapMouseDown
            AddHandler mapPanel.MouseMove, AddressOf MapMouseMove
            AddHandler mapPanel.MouseUp, AddressOf MapMouseUp
            AddHandler mapPanel.DoubleClick, Sub() CallTool(Sub(tool) tool.OnDblClick())
            AddHandler window.KeyDown, Sub(s, e) CallTool(Sub(tool) tool.OnKeyDown(e.KeyValue, ShiftOf(e.Modifiers)))
            AddHandler window.KeyUp, Sub(s, e) CallTool(Sub(tool) tool.OnKeyUp(e.KeyValue, ShiftOf(e.Modifiers)))
            window.KeyPreview = True
            Application.Run(window)
        End Sub

        ''' <summary>
        ''' The application with a map holding a point, a line and a polygon layer with a few features,
        ''' and an edit session on their workspace with the polygon layer as target.
        ''' </summary>
        Private Function CreateApplication(view As Control) As AppRef
            Dim application As New AppRef()
            Dim sr As New ProjectedCoordinateSystem("Example")
            Dim ws As New Workspace()
            Dim name As New Field("NAME", esriFieldType.esriFieldTypeString, 20)
            Dim points = ws.CreateFeatureClass("Points", esriGeometryType.esriGeometryPoint, False, False, sr, name)
            Dim lines = ws.CreateFeatureClass("Lines", esriGeometryType.esriGeometryPolyline, False, False, sr, New Field("NAME", esriFieldType.esriFieldTypeString, 20))
            Dim polygons = ws.CreateFeatureClass("Polygons", esriGeometryType.esriGeometryPolygon, False, False, sr, New Field("NAME", esriFieldType.esriFieldTypeString, 20))
            For i As Integer = 1 To 3
                points.AddFeature(MakePoint(20 * i, 20 * i), "NAME", "p" & i)
            Next
            lines.AddFeature(MakeShape(New Polyline(), {10, 10, 90, 10}), "NAME", "south")
            lines.AddFeature(MakeShape(New Polyline(), {10, 10, 50, 60, 90, 90}), "NAME", "zigzag")
            polygons.AddFeature(MakeShape(New Polygon(), {30, 30, 30, 70, 70, 70, 70, 30, 30, 30}), "NAME", "square")
            polygons.AddFeature(MakeShape(New Polygon(), {70, 30, 70, 70, 90, 50, 70, 30}), "NAME", "triangle")

            Dim map As Map = application.Map
            map.AddLayer(New FeatureLayer(points, "Points"))
            map.AddLayer(New FeatureLayer(lines, "Lines"))
            Dim target As New FeatureLayer(polygons, "Polygons")
            map.AddLayer(target)
            map.Display.hWnd = view.Handle.ToInt32()
            map.Display.Transformation.SetDeviceFrame(0, 0, view.Width, view.Height)
            map.Display.Transformation.SetVisibleBounds(0, 0, 100, 100)
            application.Editor.StartEditing(ws)
            application.Editor.CurrentLayer = target
            Return application
        End Function

        Private Function MakePoint(x As Double, y As Double) As IPoint
            Dim p As New ESRI.ArcGIS.Geometry.Point()
            p.PutCoords(x, y)
            Return p
        End Function

        Private Function MakeShape(shape As IPointCollection, xy As Double()) As IGeometry
            For i As Integer = 0 To xy.Length - 1 Step 2
                shape.AddPoint(MakePoint(xy(i), xy(i + 1)))
            Next
            Return CType(shape, IGeometry)
        End Function

        ''' <summary>
        ''' Registers a toolbar or menu with the document (its items are created by ProgId and get
        ''' OnCreate(application)), prints each item created or skipped, enabled or not, and returns its
        ''' buttons.
        ''' </summary>
        Private Function ShowBar(bar As BaseBar) As Control
            Dim commandBar As CommandBar = app.MxDocument.Bars.AddBar(bar)
            Console.WriteLine("{0} {1} ""{2}"": {3} item(s)", If(TypeOf bar Is BaseMenu, "Menu", "Toolbar"), bar.GetType().FullName, bar.Caption, bar.Items.Count)
            Dim row As New FlowLayoutPanel With {.AutoSize = True, .MaximumSize = New Size(980, 0)}
            row.Controls.Add(New Label With {.Text = commandBar.Name, .AutoSize = True})
            Dim created As Integer = 0
            For Each entry As BarItem In bar.Items
                Dim item As CommandItem = Nothing
                If created < commandBar.Items.Count AndAlso String.Equals(commandBar.Items(created).Name, entry.ProgId, StringComparison.OrdinalIgnoreCase) Then
                    item = commandBar.Items(created)
                    created += 1
                End If
                Dim group As String = If(entry.BeginGroup, "| ", "")
                If item Is Nothing Then
                    Console.WriteLine("  {0}skipped  ""{1}"" (not held by the plug-in)", group, entry.ProgId)
                    Continue For
                End If
                Dim command = TryCast(item.Command, BaseCommand)
                Dim enabled As Boolean = command IsNot Nothing AndAlso command.Enabled
                Console.WriteLine("  {0}created  {1} ({2})", group, entry.ProgId, If(enabled, "enabled", "disabled"))
                row.Controls.Add(ItemControl(item, command, enabled))
            Next
            Return row
        End Function

        ''' <summary>
        ''' Offers the plug-in's commands that no bar holds on one more bar, as ArcMap's Customize dialog offers
        ''' them for dragging onto a bar.
        ''' </summary>
        Private Function ShowCustomize(plugin As Reflection.Assembly) As Control
            Dim commands As New Customize()
            For Each t As Type In plugin.GetTypes()
                If t.IsSubclassOf(GetType(BaseCommand)) AndAlso Not t.IsAbstract AndAlso t.IsPublic AndAlso app.MxDocument.Bars.Find(CommandBars.ProgIdOf(t)) Is Nothing Then commands.AddItem(CommandBars.ProgIdOf(t))
            Next
            Return ShowBar(commands)
        End Function

        ''' <summary>The bar that holds the registered commands no other bar holds.</summary>
        Private Class Customize
            Inherits BaseToolbar

            Public Overrides ReadOnly Property Name As String
                Get
                    Return "Customize"
                End Get
            End Property
        End Class

        ''' <summary>A hosted control (IToolControl) on the bar, otherwise a button for the command.</summary>
        Private Function ItemControl(item As CommandItem, command As BaseCommand, enabled As Boolean) As Control
            Dim hosted = TryCast(item.Command, IToolControl)
            If hosted IsNot Nothing Then
                Dim control As Control = Control.FromHandle(New IntPtr(hosted.hWnd))
                If control IsNot Nothing Then Return control
            End If
            Dim button As New Button With {.Text = If(String.IsNullOrEmpty(item.Caption), item.Name, item.Caption), .AutoSize = True, .Enabled = enabled}
            AddHandler button.Click, Sub()
                                         If TypeOf command Is BaseTool Then app.CurrentTool = item
                                         If command IsNot Nothing Then command.OnClick()
                                     End Sub
            Return button
        End Function

        Private Sub CallTool(action As Action(Of BaseTool))
            If app.CurrentTool Is Nothing Then Exit Sub
            Dim tool = TryCast(app.CurrentTool.Command, BaseTool)
            If tool IsNot Nothing Then action(tool)
        End Sub

        Private Function ButtonOf(button As MouseButtons) As Integer
            Select Case button
                Case MouseButtons.Left : Return 1
                Case MouseButtons.Right : Return 2
                Case MouseButtons.Middle : Return 4
            End Select
            Return 0
        End Function

        Private Function ShiftOf(keys As Keys) As Integer
            Return If((keys And Keys.Shift) <> 0, 1, 0) Or If((keys And Keys.Control) <> 0, 2, 0) Or If((keys And Keys.Alt) <> 0, 4, 0)
        End Function

        ' A press is passed on when the button is released: the drag between press and release is recorded on
        ' the screen display first, so that a rubber band the tool starts in OnMouseDown returns it.
        Private Sub MapMouseDown(sender As Object, e As MouseEventArgs)
            mouseDownAt = e.Location
        End Sub

        Private Sub MapMouseMove(sender As Object, e As MouseEventArgs)
            If mouseDownAt.HasValue Then Exit Sub
            CallTool(Sub(tool) tool.OnMouseMove(ButtonOf(e.Button), ShiftOf(Control.ModifierKeys), e.X, e.Y))
        End Sub

        Private Sub MapMouseUp(sender As Object, e As MouseEventArgs)
            If Not mouseDownAt.HasValue Then Exit Sub
            Dim down As System.Drawing.Point = mouseDownAt.Value
            mouseDownAt = Nothing
            Dim button As Integer = ButtonOf(e.Button), shift As Integer = ShiftOf(Control.ModifierKeys)
            app.Map.Display.RecordDrag(down.X, down.Y, e.X, e.Y)
            CallTool(Sub(tool)
                         tool.OnMouseDown(button, shift, down.X, down.Y)
                         tool.OnMouseMove(button, shift, e.X, e.Y)
                         tool.OnMouseUp(button, shift, e.X, e.Y)
                     End Sub)
        End Sub
    End Module
End Namespace
