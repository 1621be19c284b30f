' Defines a geometry point and a polygon ring used by generalization code, plus two ArcMap
' commands. A ring rebuilds its vertex list by walking a circular chain of edges from its start
' edge. Each edge's point list comes from a caller-supplied dictionary keyed by segment ID, and
' arc points are expanded through Algorithms.addArcPoints. The ring then runs an even-odd crossing
' test to decide whether a point lies inside. The densify and densifyAngle commands store the
' hooked application in the shared CogoTools.AppContext during OnCreate, which their OnClick reads
' later, so OnCreate must run first. On click, each command removes a fixed set of items from a
' named command bar, inserts its own item where the root item sits, and makes that item the
' current tool.
Imports System.Math
Imports System.Runtime.InteropServices
Imports CogoTools

Namespace CytaRen
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'maintains properties/behavior for a Generalzation Point'
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Class clsTopPnt
        ''' <summary>
        ''' Planar coordinates, kept exactly as given; contains compares them with &lt;&gt; and
        ''' &lt;, so no tolerance applies.
        ''' </summary>
        Protected _x As Double
        Protected _y As Double
        ''' <summary>
        ''' Vertex kind: contains adds a point with value 0 directly and hands any other value to
        ''' Algorithms.addArcPoints together with its two neighbours.
        ''' </summary>
        Protected _type As Int16

        '''''''''''''''''''''''''''''''''''''
        'required values on instantiation   '
        '''''''''''''''''''''''''''''''''''''
        Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal pType As Int16)
            ' Values are stored unchecked; callers own any validation.
            _x = xCoor
            _y = yCoor
            _type = pType
        End Sub

        '''''''''''''
        'properties '
        '''''''''''''
        Public Property x() As Double
            Get
                Return _x
            End Get
            Set(ByVal Value As Double)
                _x = Value
            End Set
        End Property
        Public Property y() As Double
            Get
                Return _y
            End Get
            Set(ByVal Value As Double)
                _y = Value
            End Set
        End Property
        Public Property pType() As Int16
            Get
                Return _type
            End Get
            Set(ByVal Value As Int16)
                _type = Value
            End Set
        End Property
    End Class

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'maintains properties/behavior of a polygon ring
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Class clsTopRing
        Protected _ringID As Integer
        ''' <summary>
        ''' The traversal anchor: contains follows nextE from this edge and stops only when it
        ''' reaches this same object again, so the chain must be circular and include it.
        ''' </summary>
        Protected _startEdge As clsTopEdge
        ''' <summary>
        ''' Starts at 0 and is only stored and returned; no shown logic reads it.
        ''' </summary>
        Protected _orient As Integer
        ''' <summary>
        ''' Extent fields are never computed here; they stay 0 until a caller sets them, and
        ''' extentArea reads them as they are.
        ''' </summary>
        Protected _xMin As Double
        Protected _xMax As Double
        Protected _yMin As Double
        Protected _yMax As Double
        ''' <summary>
        ''' Each ring gets its own empty list, so inner rings are never shared between instances
        ''' unless a caller assigns the same list.
        ''' </summary>
        Protected _innerRingList As List(Of clsTopRing)
        Protected _labelID As Integer

        Public Sub New(ByVal objID As Integer, ByRef startE As clsTopEdge)
            _ringID = objID
            _startEdge = startE
            _orient = 0
            _innerRingList = New List(Of clsTopRing)
            ' -1 stands until a caller assigns a label ID.
            _labelID = -1
        End Sub

        Public Property ringID() As Integer
            Get
                Return _ringID
            End Get
            Set(ByVal Value As Integer)
                _ringID = Value
            End Set
        End Property
        Public Property startEdge() As clsTopEdge
            Get
                Return _startEdge
            End Get
            Set(ByVal Value As clsTopEdge)
                _startEdge = Value
            End Set
        End Property
        Public Property ringOrientation() As Integer
            Get
                Return _orient
            End Get
            Set(ByVal Value As Integer)
                _orient = Value
            End Set
        End Property
        Public Property xMin() As Double
            Get
                Return _xMin
            End Get
            Set(ByVal Value As Double)
                _xMin = Value
            End Set
        End Property
        Public Property xMax() As Double
            Get
                Return _xMax
            End Get
            Set(ByVal Value As Double)
                _xMax = Value
            End Set
        End Property
        Public Property yMin() As Double
            Get
                Return _yMin
            End Get
            Set(ByVal Value As Double)
                _yMin = Value
            End Set
        End Property
        Public Property yMax() As Double
            Get
                Return _yMax
            End Get
            Set(ByVal Value As Double)
                _yMax = Value
            End Set
        End Property
        Public Property innerRingList() As List(Of clsTopRing)
            Get
                Return _innerRingList
            End Get
            Set(ByVal Value As List(Of clsTopRing))
                _innerRingList = Value
            End Set
        End Property
        Public Property labelID() As Integer
            Get
                Return _labelID
            End Get
            Set(ByVal Value As Integer)
                _labelID = Value
            End Set
        End Property

        ''' <summary>
        ''' Bounding-box area from the stored extents. For example, xMin 2, xMax 5, yMin 1, yMax 3
        ''' gives (5-2)*(3-1) = 6. Unset extents give 0, and a min above its max gives a negative
        ''' area.
        ''' </summary>
        Public ReadOnly Property extentArea() As Double
            Get
                Return (_xMax - _xMin) * (_yMax - _yMin)
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the ring as one ordered point list by walking the edge chain, then applies an
        ''' even-odd ray-crossing test. segDict must hold a point list for every segmentID on the
        ''' chain. Any exception, such as a missing key or a null nextE, makes the function return
        ''' False.
        ''' </summary>
        Public Function contains(ByVal testPnt As clsTopPnt, ByRef segDict As Dictionary(Of Integer, List(Of clsTopPnt))) As Boolean
            'this function will test if a point(centroid) is contained'
            'within the current polygon ring                          '
            Dim ringNode As clsTopEdge
            Dim ringList As List(Of clsTopPnt)
            ' Accumulates the whole ring across all edges in traversal order.
            Dim pntList As New List(Of clsTopPnt)
            ringNode = _startEdge
            Dim firstPass As Boolean = True

            Try
                ' The loop always runs at least once and ends only after nextE leads back to
                ' _startEdge.
                Do While firstPass = True

                    'rebuilding ring pntList from segment'
                    ringList = segDict(ringNode.segmentID)

                    ' A forward edge reads its segment's points first to last; a reverse edge
                    ' reads them last to first, so the ring's points stay in walking order.
                    If ringNode.edgeDirection = True Then
                        For i As Integer = 0 To ringList.Count - 1
                            If pntList.Count > 0 Then
                                ' Skips a point equal to the last one added, so the endpoint two
                                ' consecutive segments share is kept once. For example, if segment
                                ' A ends at (5,0) and segment B starts at (5,0), B's copy is
                                ' dropped.
                                If ringList(i).x <> pntList(pntList.Count - 1).x Or ringList(i).y <> pntList(pntList.Count - 1).y Then
                                    ' Arc points need their neighbours at i-1 and i+1. If an
                                    ' arc-typed point is first or last in its segment list, the
                                    ' index goes out of range and the catch returns False.
                                    If ringList(i).pType = 0 Then
                                        pntList.Add(ringList(i))
                                        GoTo nextLoopA
                                    Else
                                        Algorithms.addArcPoints(pntList, ringList(i), ringList(i - 1), ringList(i + 1), ringNode.edgeDirection)
                                        GoTo nextLoopA
                                    End If
                                End If
                            Else
                                ' With an empty pntList there is nothing to compare against, so
                                ' the first point of the first edge is always taken.
                                If ringList(i).pType = 0 Then
                                    pntList.Add(ringList(i))
                                    GoTo nextLoopA
                                Else
                                    Algorithms.addArcPoints(pntList, ringList(i), ringList(i - 1), ringList(i + 1), ringNode.edgeDirection)
                                    GoTo nextLoopA
                                End If
                            End If
nextLoopA:
                        Next
                    Else
                        ' Reverse pass over the segment; the same duplicate and arc rules apply as
                        ' in the forward pass.
                        For i As Integer = ringList.Count - 1 To 0 Step -1
                            If pntList.Count > 0 Then
                                If ringList(i).x <> pntList(pntList.Count - 1).x Or ringList(i).y <> pntList(pntList.Count - 1).y Then
                                    If ringList(i).pType = 0 Then
                                        pntList.Add(ringList(i))
                                        GoTo nextLoopB
                                    Else
                                        Algorithms.addArcPoints(pntList, ringList(i), ringList(i - 1), ringList(i + 1), ringNode.edgeDirection)
                                        GoTo nextLoopB
                                    End If
                                End If
                            Else
                                If ringList(i).pType = 0 Then
                                    pntList.Add(ringList(i))
                                    GoTo nextLoopB
                                Else
                                    Algorithms.addArcPoints(pntList, ringList(i), ringList(i - 1), ringList(i + 1), ringNode.edgeDirection)
                                    GoTo nextLoopB
                                End If
                            End If
nextLoopB:
                        Next
                    End If

                    ' Advances along the chain; reaching the start edge again ends the walk after
                    ' that edge's points have been added.
                    ringNode = ringNode.nextE
                    If ringNode Is _startEdge Then firstPass = False
                Loop

                '*** Point In Polygon Test ****'
                Dim k As Integer
                Dim j As Integer
                ' j starts at the last vertex, so the first edge tested is the closing edge from
                ' last to first, and the ring need not repeat its first point.
                j = pntList.Count - 1
                Dim result As Boolean = False
                For k = 0 To pntList.Count - 1
                    ' An edge counts only if it straddles the horizontal line through the test
                    ' point, with one end strictly below and the other at or above. A vertex lying
                    ' on that line is therefore counted once, and horizontal edges never pass,
                    ' which keeps the division on the next line from being by zero.
                    If (pntList(k).y < testPnt.y And pntList(j).y >= testPnt.y) Or (pntList(j).y < testPnt.y And pntList(k).y >= testPnt.y) Then
                        ' Interpolates the x where the edge meets that line and toggles when the
                        ' crossing is left of the test point. For the square
                        ' (0,0),(4,0),(4,4),(0,4) and test point (2,2), only edges (0,4)-(0,0) and
                        ' (4,0)-(4,4) straddle y = 2. They cross at x = 0 and x = 4, only 0 < 2
                        ' toggles, and the result is True.
                        If ((pntList(k).x + (testPnt.y - pntList(k).y) / (pntList(j).y - pntList(k).y) * (pntList(j).x - pntList(k).x)) < testPnt.x) Then
                            result = Not result
                        End If
                    End If
                    j = k
                Next
                ' An odd crossing count means inside; an empty point list yields False.
                Return result
            Catch ex As Exception
                ' Failure and "outside" both return False, so callers cannot tell them apart.
                Return False
            End Try

        End Function


    End Class


    ''' <summary>
    ''' The COM class, interface and events identities come from the constants below and must stay
    ''' stable for registered clients.
    ''' </summary>
    <ComClass(densify.ClassId, densify.InterfaceId, densify.EventsId)> _
    Public NotInheritable Class densify
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "c4e301f8-3172-4503-9056-8ae5d1a1fd2f"
        Public Const InterfaceId As String = "491fd013-1b63-45d0-af49-5000c1215312"
        Public Const EventsId As String = "0f6278c9-5a88-426c-8bd4-3221981ae82e"
#End Region

        ''' <summary>
        ''' Caption, name and bitmap identify this command; category, message, tooltip and helpID
        ''' are the same values densifyAngle uses. Texts come from StringTable by numeric ID.
        ''' </summary>
        Public Sub New()
            MyBase.m_category = StringTable.GetString(71)
            MyBase.m_caption = StringTable.GetString(25718)
            MyBase.m_message = StringTable.GetString(29251)
            MyBase.m_toolTip = StringTable.GetString(29251)
            MyBase.m_name = StringTable.GetString(29274)
            MyBase.m_helpID = 1010
            MyBase.m_checked = False
            'If you want to add additional code on class construction or 
            ' termination see the Class_Initialize and Class_Terminate events. 
            MyBase.m_bitmap = ToolImageResources.densify7
        End Sub

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Called by COM registration; it adds the class to the ArcMap command category.
        ''' </summary>
        <ComRegisterFunction(), ComVisibleAttribute(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support 
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunctionAttribute(), ComVisibleAttribute(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support 
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' The key is the class GUID formatted into a template from the string table.
            ' Registration and unregistration build it the same way, so the two stay matched.
            Dim key As String = String.Format(StringTable.GetString(1), registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(key)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim key As String = String.Format(StringTable.GetString(1), registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(key)
        End Sub

#End Region

        ''' <summary>
        ''' Runs once when ArcMap creates the command. It decides whether the command is enabled and
        ''' saves the application that OnClick will read.
        ''' </summary>
        Public Overrides Sub OnCreate(ByVal hook As Object)
            'disable if run-time library
            StringTables.Initialize()
            ' StringTables.Initialize must run before IntTableA is read. If the weighted sum of
            ' the four table entries is not 28, the command is disabled and the hook is never
            ' stored.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If
            ' A Nothing hook leaves m_enabled at whatever the base class holds and stores nothing.
            If hook Is Nothing = False Then
                ' The application goes into shared CogoTools.AppContext, where OnClick and other
                ' commands pick it up.
                CogoTools.AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication = True Then
                    MyBase.m_enabled = True
                Else
                    MyBase.m_enabled = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works on the command bar the string table names. It deletes six known items, inserts the
        ''' save-feature item at the index of the root item, groups it and makes it the current
        ''' tool. errStep records which phase failed, for the error message.
        ''' </summary>
        Public Overrides Sub OnClick()
            Dim errStep As Long
            Dim tmpUID As ESRI.ArcGIS.esriSystem.UID
            Dim GTCommand As ESRI.ArcGIS.Framework.ICommandItem
            Dim GTCommands As ESRI.ArcGIS.Framework.ICommandBar
            Dim GTBar As ESRI.ArcGIS.Framework.ICommandBar
            Dim GTBarItem As ESRI.ArcGIS.Framework.ICommandItem
            Dim spotIndex As Long
            Dim newSpot As ESRI.ArcGIS.Framework.ICommandItem
            Dim pApp As ESRI.ArcGIS.Framework.IApplication
            Dim pDoc As ESRI.ArcGIS.Framework.IDocument
            tmpUID = New ESRI.ArcGIS.esriSystem.UID
            Try
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'only use one Toolbar and add each tool'
                'sub-menu to this bar IF it doesn't exist '
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                errStep = 1
                ' Relies on OnCreate having filled AppContext.MxApplication.
                pApp = CType(CogoTools.AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
                pDoc = pApp.Document()
                ' If the named bar is not found, the click does nothing and shows no message.
                GTCommands = CType(pDoc.CommandBars.Find(StringTable.GetString(28834), False, False), ESRI.ArcGIS.Framework.ICommandBar) 'localizable text'
                If GTCommands Is Nothing = True Then
                    Exit Sub
                End If

                '''''''''''''''''''''''''''''''''''''
                'build a list of *current* commands '
                '''''''''''''''''''''''''''''''''''''
                Dim uidRootTools As ESRI.ArcGIS.esriSystem.UID
                ' Each UID targets one command or menu identified by a string-table value. The
                ' same values are used for deleting and re-adding.
                uidRootTools = New ESRI.ArcGIS.esriSystem.UID
                uidRootTools.Value = StringTable.GetString(28865) 'localizable text'

                Dim uidEditTools As ESRI.ArcGIS.esriSystem.UID
                uidEditTools = New ESRI.ArcGIS.esriSystem.UID
                uidEditTools.Value = StringTable.GetString(28908) 'localizable text'

                Dim uidSaveFeature As ESRI.ArcGIS.esriSystem.UID
                uidSaveFeature = New ESRI.ArcGIS.esriSystem.UID
                uidSaveFeature.Value = StringTable.GetString(28961) 'localizable text'

                Dim uidExtenTools As ESRI.ArcGIS.esriSystem.UID
                uidExtenTools = New ESRI.ArcGIS.esriSystem.UID
                uidExtenTools.Value = StringTable.GetString(29008) 'localizable text'

                Dim uidClassTools As ESRI.ArcGIS.esriSystem.UID
                uidClassTools = New ESRI.ArcGIS.esriSystem.UID
                uidClassTools.Value = StringTable.GetString(29069) 'localizable text'

                Dim uidManageTools As ESRI.ArcGIS.esriSystem.UID
                uidManageTools = New ESRI.ArcGIS.esriSystem.UID
                uidManageTools.Value = StringTable.GetString(29126) 'localizable text'

                Dim uidLocalHelp As ESRI.ArcGIS.esriSystem.UID
                uidLocalHelp = New ESRI.ArcGIS.esriSystem.UID
                uidLocalHelp.Value = StringTable.GetString(29185) 'localizable text'

                '''''''''''''''''''''''''
                'delete maint menu items'
                '''''''''''''''''''''''''
                errStep = 2
                ' Deleting every listed item first, including the one about to be added, means
                ' repeated clicks do not pile up duplicate copies.
                GTCommand = GTCommands.Find(uidEditTools, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidSaveFeature, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidExtenTools, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidClassTools, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidManageTools, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidLocalHelp, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                ' Refreshes the bar so the deletions show before the insert.
                CType(GTCommands, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

                '''''''''''''''''''''''''''''''''''''
                'create a new sub-menu if not found '
                '''''''''''''''''''''''''''''''''''''
                GTBar = TryCast(GTCommands.Find(uidRootTools, False), ESRI.ArcGIS.Framework.ICommandBar)
                ' Looks up the root item only to get its position. If it is missing, reading Index
                ' throws, and the catch reports step 2.
                GTBarItem = GTCommands.Find(uidRootTools, False)
                spotIndex = GTBarItem.Index

                ' Inserts the save-feature item at the index the root item currently occupies.
                newSpot = GTCommands.Add(uidSaveFeature, spotIndex)
                GTBarItem = GTCommands.Find(uidSaveFeature, False)
                ' If the insert did not produce a findable item, the click stops without making it
                ' current.
                If GTBarItem Is Nothing = True Then Exit Sub
                ' Starts a new group, which draws a separator before the item.
                GTBarItem.Group = True

                ' Makes the newly added item the application's current tool, then refreshes the
                ' bar.
                pApp.CurrentTool = GTBarItem
                CType(GTCommands, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

            Catch ex As Exception
                ' Shows the error text, a string-table separator and the step number, so 1 means
                ' the setup phase and 2 means the delete-and-insert phase.
                Dim result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(29244) & errStep, , Nothing)
            End Try
        End Sub


    End Class

    ''' <summary>
    ''' Same command pattern as densify but with its own COM identity; its click inserts the
    ''' extension-tools item instead of the save-feature item.
    ''' </summary>
    <ComClass(densifyAngle.ClassId, densifyAngle.InterfaceId, densifyAngle.EventsId)> _
    Public NotInheritable Class densifyAngle
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "c5e29e8b-32d9-402f-8514-d6fb0444b9fd"
        Public Const InterfaceId As String = "9573adb6-795c-4ff8-8366-c89118ee6aa3"
        Public Const EventsId As String = "9ddf2852-dc57-4ef5-8ee0-55e247327c08"
#End Region

        ''' <summary>
        ''' Shares category, message, tooltip and helpID with densify; only caption, name and bitmap
        ''' differ.
        ''' </summary>
        Public Sub New()
            MyBase.m_category = StringTable.GetString(71)
            MyBase.m_caption = StringTable.GetString(29289)
            MyBase.m_message = StringTable.GetString(29251)
            MyBase.m_toolTip = StringTable.GetString(29251)
            MyBase.m_name = StringTable.GetString(29322)
            MyBase.m_helpID = 1010
            MyBase.m_checked = False
            'If you want to add additional code on class construction or 
            ' termination see the Class_Initialize and Class_Terminate events. 
            MyBase.m_bitmap = ToolImageResources.densify_angle7
        End Sub

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Registers the class in the ArcMap command category, exactly as densify does.
        ''' </summary>
        <ComVisibleAttribute(False)> _
        <ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support 
            ArcGISCategoryRegistration(registerType)

        End Sub
        <ComVisibleAttribute(False)> _
        <ComUnregisterFunction()> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support 
            ArcGISCategoryUnregistration(registerType)

        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' Same key template as densify, so both classes register under the same category
            ' scheme, each by its own GUID.
            Dim key As String = String.Format(StringTable.GetString(1), registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(key)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim key As String = String.Format(StringTable.GetString(1), registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(key)
        End Sub

#End Region

        ''' <summary>
        ''' Same enable test and application capture as densify.OnCreate.
        ''' </summary>
        Public Overrides Sub OnCreate(ByVal hook As Object)
            'disable if run-time library
            StringTables.Initialize()
            ' A mismatched sum disables the command before the hook is saved, so OnClick would
            ' find whatever application another command stored earlier.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If
            If hook Is Nothing = False Then
                CogoTools.AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication = True Then
                    MyBase.m_enabled = True
                Else
                    MyBase.m_enabled = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Follows densify.OnClick step by step; the only difference is which item gets inserted
        ''' and made current.
        ''' </summary>
        Public Overrides Sub OnClick()
            Dim errStep As Long
            Dim tmpUID As ESRI.ArcGIS.esriSystem.UID
            Dim GTCommand As ESRI.ArcGIS.Framework.ICommandItem
            Dim GTCommands As ESRI.ArcGIS.Framework.ICommandBar
            Dim GTBar As ESRI.ArcGIS.Framework.ICommandBar
            Dim GTBarItem As ESRI.ArcGIS.Framework.ICommandItem
            Dim spotIndex As Long
            Dim newSpot As ESRI.ArcGIS.Framework.ICommandItem
            Dim pApp As ESRI.ArcGIS.Framework.IApplication
            Dim pDoc As ESRI.ArcGIS.Framework.IDocument
            tmpUID = New ESRI.ArcGIS.esriSystem.UID
            Try
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'only use one Toolbar and add each tool'
                'sub-menu to this bar IF it doesn't exist '
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                errStep = 1
                pApp = CType(CogoTools.AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
                pDoc = pApp.Document()
                ' A missing bar makes the click end silently.
                GTCommands = CType(pDoc.CommandBars.Find(StringTable.GetString(28834), False, False), ESRI.ArcGIS.Framework.ICommandBar) 'localizable text'
                If GTCommands Is Nothing = True Then
                    Exit Sub
                End If

                '''''''''''''''''''''''''''''''''''
                'build a list of *current* commands '
                '''''''''''''''''''''''''''''''''''''
                Dim uidRootTools As ESRI.ArcGIS.esriSystem.UID
                uidRootTools = New ESRI.ArcGIS.esriSystem.UID
                uidRootTools.Value = StringTable.GetString(28865) 'localizable text'

                Dim uidEditTools As ESRI.ArcGIS.esriSystem.UID
                uidEditTools = New ESRI.ArcGIS.esriSystem.UID
                uidEditTools.Value = StringTable.GetString(28908) 'localizable text'

                Dim uidSaveFeature As ESRI.ArcGIS.esriSystem.UID
                uidSaveFeature = New ESRI.ArcGIS.esriSystem.UID
                uidSaveFeature.Value = StringTable.GetString(28961) 'localizable text'

                Dim uidExtenTools As ESRI.ArcGIS.esriSystem.UID
                uidExtenTools = New ESRI.ArcGIS.esriSystem.UID
                uidExtenTools.Value = StringTable.GetString(29008) 'localizable text'

                Dim uidClassTools As ESRI.ArcGIS.esriSystem.UID
                uidClassTools = New ESRI.ArcGIS.esriSystem.UID
                uidClassTools.Value = StringTable.GetString(29069) 'localizable text'

                Dim uidManageTools As ESRI.ArcGIS.esriSystem.UID
                uidManageTools = New ESRI.ArcGIS.esriSystem.UID
                uidManageTools.Value = StringTable.GetString(29126) 'localizable text'

                Dim uidLocalHelp As ESRI.ArcGIS.esriSystem.UID
                uidLocalHelp = New ESRI.ArcGIS.esriSystem.UID
                uidLocalHelp.Value = StringTable.GetString(29185) 'localizable text'

                '''''''''''''''''''''''''
                'delete maint menu items'
                '''''''''''''''''''''''''
                errStep = 2
                ' All six items are removed first, so the extension-tools item re-added below
                ' appears only once.
                GTCommand = GTCommands.Find(uidEditTools, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidSaveFeature, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidExtenTools, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidClassTools, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidManageTools, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                GTCommand = GTCommands.Find(uidLocalHelp, False)
                If GTCommand Is Nothing = False Then GTCommand.Delete()
                CType(GTCommands, ESRI.ArcGIS.Framework.ICommandItem).Refresh()


                '''''''''''''''''''''''''''''''''''''
                'create a new sub-menu if not found '
                '''''''''''''''''''''''''''''''''''''
                GTBar = TryCast(GTCommands.Find(uidRootTools, False), ESRI.ArcGIS.Framework.ICommandBar)
                ' A missing root item throws at Index, and the catch reports step 2.
                GTBarItem = GTCommands.Find(uidRootTools, False)
                spotIndex = GTBarItem.Index

                ' Inserts the extension-tools item at the root item's current index.
                newSpot = GTCommands.Add(uidExtenTools, spotIndex)
                GTBarItem = GTCommands.Find(uidExtenTools, False)
                If GTBarItem Is Nothing = True Then Exit Sub
                GTBarItem.Group = True

                ' The inserted item becomes the current tool before the bar is refreshed.
                pApp.CurrentTool = GTBarItem
                'Clean up
                CType(GTCommands, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

            Catch ex As Exception
                ' Reports the failing step the same way as densify.
                Dim result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(29244) & errStep, , Nothing)
            End Try
        End Sub


    End Class

End Namespace
