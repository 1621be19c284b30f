Imports System.Reflection
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Plays ArcMap for the tests: the stand-in application with a map of 1000 x 1000 pixels showing map units
''' 0..100 (10 pixels a unit, y up), a point, a line and a polygon layer in one workspace, and an edit session.
''' </summary>
Friend Class Host
    Friend ReadOnly App As New AppRef()
    Friend ReadOnly Workspace As New Workspace()
    Friend ReadOnly Points As FeatureClass
    Friend ReadOnly Lines As FeatureClass
    Friend ReadOnly Polygons As FeatureClass
    Friend ReadOnly PointLayer As FeatureLayer
    Friend ReadOnly LineLayer As FeatureLayer
    Friend ReadOnly PolygonLayer As FeatureLayer

    ''' <summary>The answers and message-box watches still waiting (Answer, MessageBoxes.Watch).</summary>
    Friend Shared ReadOnly Waiting As New List(Of Timer)

    Friend Sub New()
        ' A new host is a new test: an answer or watch an earlier test left waiting is stopped, and a dialog it
        ' left open (its code threw while the dialog showed) is closed, so that neither meets this test.
        For Each timer As Timer In Waiting.ToArray()
            timer.Stop()
            timer.Dispose()
        Next
        Waiting.Clear()
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If open.Modal Then open.Close()
        Next
        ' A redraw an earlier test's view left waiting (its Refresh returned, the message loop had not run) is
        ' drawn now, before this test sets its application, its message boxes answered.
        Dim shown = MessageBoxes.Watch()
        Application.DoEvents()
        shown()
        Dim sr As New ProjectedCoordinateSystem("Test")
        Points = Workspace.CreateFeatureClass("Points", esriGeometryType.esriGeometryPoint, False, False, sr, New Field("NAME", esriFieldType.esriFieldTypeString, 20))
        Lines = Workspace.CreateFeatureClass("Lines", esriGeometryType.esriGeometryPolyline, False, False, sr, New Field("NAME", esriFieldType.esriFieldTypeString, 20))
        Polygons = Workspace.CreateFeatureClass("Polygons", esriGeometryType.esriGeometryPolygon, False, False, sr, New Field("NAME", esriFieldType.esriFieldTypeString, 20))
        PointLayer = New FeatureLayer(Points, "Points")
        LineLayer = New FeatureLayer(Lines, "Lines")
        PolygonLayer = New FeatureLayer(Polygons, "Polygons")
        Map.AddLayer(PointLayer)
        Map.AddLayer(LineLayer)
        Map.AddLayer(PolygonLayer)
        Map.Display.Transformation.SetDeviceFrame(0, 0, 1000, 1000)
        Map.Display.Transformation.SetVisibleBounds(0, 0, 100, 100)
    End Sub

    Friend ReadOnly Property Map As Map
        Get
            Return App.Map
        End Get
    End Property

    Friend ReadOnly Property Editor As Editor
        Get
            Return App.Editor
        End Get
    End Property

    ''' <summary>Starts the edit session with the layer as target.</summary>
    Friend Sub StartEditing(target As FeatureLayer)
        Editor.StartEditing(Workspace)
        Editor.CurrentLayer = target
    End Sub

    ''' <summary>The pixel at map coordinates (x, y).</summary>
    Friend Shared Function Px(x As Double) As Integer
        Return CInt(x * 10)
    End Function

    Friend Shared Function Py(y As Double) As Integer
        Return CInt(1000 - y * 10)
    End Function

    Friend Shared Function Pt(x As Double, y As Double) As IPoint
        Dim p As New ESRI.ArcGIS.Geometry.Point()
        p.PutCoords(x, y)
        Return p
    End Function

    ''' <summary>A polyline or polygon through the coordinates x1, y1, x2, y2, ...</summary>
    Friend Shared Function Shape(Of T As {IGeometry, New})(ParamArray xy As Double()) As T
        Dim shp As New T()
        Dim pc As IPointCollection = CType(shp, IPointCollection)
        For i As Integer = 0 To xy.Length - 1 Step 2
            pc.AddPoint(Pt(xy(i), xy(i + 1)))
        Next
        Return shp
    End Function

    ''' <summary>
    ''' Hands a command what its OnCreate stores once the licence check has passed (the check itself stays
    ''' refused): the application in AppContext, the editor in its editor, snap-environment and editor-event
    ''' fields, the focus map in its map fields, and a fresh point in each point field still empty.
    ''' </summary>
    Friend Sub HandOver(command As Object)
        CogoTools.AppContext.MxApplication = App
        CogoTools.AppContext.HookApplication = App
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly
        For Each f As FieldInfo In command.GetType().GetFields(flags)
            Dim value As Object = Nothing
            If f.FieldType Is GetType(IEditor) OrElse f.FieldType Is GetType(ISnapEnvironment) OrElse f.FieldType Is GetType(Editor) Then
                value = Editor
            ElseIf f.FieldType Is GetType(Map) OrElse f.FieldType Is GetType(IMap) Then
                value = Map
            ElseIf f.FieldType Is GetType(IPoint) AndAlso f.GetValue(command) Is Nothing Then
                value = New ESRI.ArcGIS.Geometry.Point()
            End If
            If value Is Nothing Then Continue For
            ' A WithEvents field is set through its property, so that its handlers are hooked up.
            Dim eventful As PropertyInfo = If(f.Name.StartsWith("_"), command.GetType().GetProperty(f.Name.Substring(1), flags), Nothing)
            If eventful IsNot Nothing Then
                eventful.SetValue(command, value)
            Else
                f.SetValue(command, value)
            End If
        Next
    End Sub

    ''' <summary>The features of the class, in the order its cursor gives them.</summary>
    Friend Shared Function Features(fc As IFeatureClass) As List(Of IFeature)
        Dim all As New List(Of IFeature)
        Dim cursor As IFeatureCursor = fc.Search(Nothing, False)
        Dim f As IFeature = cursor.NextFeature()
        While f IsNot Nothing
            all.Add(f)
            f = cursor.NextFeature()
        End While
        Return all
    End Function

    ''' <summary>The lengths of the features of the class, rounded to 6 places, shortest first.</summary>
    Friend Shared Function Lengths(fc As IFeatureClass) As Double()
        Return Features(fc).Select(Function(f) Math.Round(CType(f.Shape, ICurve).Length, 6)).OrderBy(Function(l) l).ToArray()
    End Function

    ''' <summary>The NAME values of the features of the class, sorted.</summary>
    Friend Shared Function Names(fc As IFeatureClass) As String()
        Return Features(fc).Select(Function(f) CStr(f.Value(f.Fields.FindField("NAME")))).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>Makes the layer the edit target, hands the tool over and clicks it on the bar, as a user does first.</summary>
    Friend Function Ready(Of T As ESRI.ArcGIS.ADF.BaseClasses.BaseTool)(tool As T, layer As FeatureLayer) As T
        If Editor.EditState = esriEditState.esriStateEditing Then Editor.CurrentLayer = layer Else StartEditing(layer)
        HandOver(tool)
        tool.OnClick()
        Return tool
    End Function

    ''' <summary>A click as ArcMap passes it: the move that brings the cursor there, press and release.</summary>
    Friend Shared Sub Click(tool As ESRI.ArcGIS.ADF.BaseClasses.BaseTool, x As Double, y As Double, Optional button As Integer = 1)
        tool.OnMouseMove(0, 0, Px(x), Py(y))
        tool.OnMouseDown(button, 0, Px(x), Py(y))
        tool.OnMouseUp(button, 0, Px(x), Py(y))
    End Sub

    ''' <summary>Clicks each point, the last one as the first half of a double-click.</summary>
    Friend Shared Sub Sketch(tool As ESRI.ArcGIS.ADF.BaseClasses.BaseTool, ParamArray xy As Double())
        For i As Integer = 0 To xy.Length - 1 Step 2
            Click(tool, xy(i), xy(i + 1))
        Next
        tool.OnDblClick()
    End Sub

    ''' <summary>Clicks the command as ArcMap does once OnCreate has passed; returns the message boxes shown.</summary>
    Friend Function Click(command As ESRI.ArcGIS.ADF.BaseClasses.BaseCommand) As Integer
        HandOver(command)
        Dim shown = MessageBoxes.Watch()
        command.OnClick()
        Return shown()
    End Function

    ''' <summary>Runs the body and then puts the named settings back as they were.</summary>
    Friend Shared Sub Restoring(names As String(), body As Action)
        Dim saved As Object() = names.Select(Function(n) CogoTools.SettingsAccess.Settings(n)).ToArray()
        Try
            body()
        Finally
            For i As Integer = 0 To names.Length - 1
                CogoTools.SettingsAccess.Settings(names(i)) = saved(i)
            Next
            CogoTools.SettingsAccess.Settings.Save()
        End Try
    End Sub

    ''' <summary>
    ''' Answers the next modal window of type T as a user would: once it shows, the action fills its boxes and
    ''' presses its button.
    ''' </summary>
    Friend Shared Sub Answer(Of T As Form)(action As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        Waiting.Add(timer)
        AddHandler timer.Tick, Sub()
                                   For Each open As Form In Application.OpenForms
                                       Dim form As T = TryCast(open, T)
                                       If form IsNot Nothing AndAlso form.Visible Then
                                           Waiting.Remove(timer)
                                           timer.Stop()
                                           timer.Dispose()
                                           action(form)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Answers the next numeric prompt with the value, as a user types it and presses OK.</summary>
    Friend Shared Sub AnswerNumber(value As String)
        Answer(Of CogoTools.NumericPromptForm)(Sub(f)
                                                   f.InputTextBox.Text = value
                                                   f.OkButton.PerformClick()
                                               End Sub)
    End Sub

    ''' <summary>Answers the next two-value prompt with the two values, as a user types them and presses OK.</summary>
    Friend Shared Sub AnswerTwo(first As String, second As String)
        Answer(Of CogoTools.InputDialog2)(Sub(f)
                                              f.FirstInput.Text = first
                                              f.SecondInput.Text = second
                                              f.OkButton.PerformClick()
                                          End Sub)
    End Sub
End Class

''' <summary>Message boxes the code shows, answered with their default button.</summary>
Friend Module MessageBoxes
    ''' <summary>Closes each message box as it shows, until Stop; returns how many were shown.</summary>
    Friend Function Watch() As Func(Of Integer)
        Dim shown As Integer = 0
        Dim timer As New Timer With {.Interval = 50}
        Host.Waiting.Add(timer)
        AddHandler timer.Tick, Sub()
                                   For Each open As Form In Application.OpenForms
                                       If open.Visible AndAlso open.GetType().Name = "MessageBoxForm" Then
                                           shown += 1
                                           open.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return Function()
                   Host.Waiting.Remove(timer)
                   timer.Stop()
                   timer.Dispose()
                   Return shown
               End Function
    End Function
End Module
