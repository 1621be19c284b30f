' Builds a planar polygon topology from polylines and writes the resulting polygons with their
' holes, either to a binary file or to an in-memory list. createTopology (from a binary file) or
' createTopologyM (from a list) splits each segment into a pair of twin half-edges. Each half-edge
' is filed under the text key of its start node in _nDict, and the segment's points are filed by
' segment ID in _segDict. removeDangles strips chains of edges that end at a node with no other
' edge. constructPolygons then orders the edges around each node by angle, traces closed rings
' into _pList, works out each ring's winding and attaches holes to their enclosing rings.
' createPolygons and createPolygonsM read the rings that constructPolygons has finished, so the
' calls must run in that order on the same instance.
Imports System.IO
Imports System.Windows.Forms


Namespace CytaRen

''' <summary>
''' Holds one topology at a time. Nothing clears the three collections between runs, so a second
''' createTopology on the same instance adds to the first run's data, and a segment ID seen again
''' makes _segDict.Add throw.
''' </summary>
Public Class clsTopology

#Region "Fields"

    ''' <summary>
    ''' Maps a node key, built as "x&lt;separator&gt;y" from the endpoint coordinates' ToString
    ''' text, to the half-edges that leave that node. Two endpoints count as the same node only when
    ''' their text matches exactly.
    ''' </summary>
    Protected _nDict As Dictionary(Of String, List(Of clsTopEdge))
    ''' <summary>
    ''' Maps a segment ID to its filtered point list in stored order. A half-edge whose
    ''' edgeDirection is False walks this list backwards.
    ''' </summary>
    Protected _segDict As Dictionary(Of Int32, List(Of clsTopPnt))
    ''' <summary>
    ''' Rings built by constructPolygons, numbered from 1 in creation order. createPolygons and
    ''' createPolygonsM emit a polygon for each ring whose ringOrientation is -1.
    ''' </summary>
    Protected _pList As List(Of clsTopRing)
    ''' <summary>
    ''' Z value given to every clsET_Point made by createPolygonsM. No shown code assigns it, so it
    ''' keeps whatever value it holds when those points are built.
    ''' </summary>
    Protected _zNotANumber As Single

    ''' <summary>
    ''' Pi as atan(1)*4, used to turn atan2 radians into the degree values that EdgeAngleComparer
    ''' sorts.
    ''' </summary>
    Protected Pi As Double = 4 * Math.Atan(1)
    ''' <summary>
    ''' dZero and iMinusOne make up the (0, 0, -1) marker point that createPolygons writes after
    ''' each ring. The loaders drop points of this form.
    ''' </summary>
    Protected dZero As Double = 0

    Protected iMinusOne As Int16 = -1

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Starts with empty collections; createTopology or createTopologyM must fill them before the
    ''' other public methods have anything to work on.
    ''' </summary>
    Public Sub New()
        _nDict = New Dictionary(Of String, List(Of clsTopEdge))
        _segDict = New Dictionary(Of Int32, List(Of clsTopPnt))
        _pList = New List(Of clsTopRing)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The getter returns the live dictionary and the setter swaps in another one, which every
    ''' later method then reads and changes.
    ''' </summary>
    Public Property nDict() As Dictionary(Of String, List(Of clsTopEdge))
        Get
            nDict = _nDict
            Exit Property
        End Get
        Set(ByVal Value As Dictionary(Of String, List(Of clsTopEdge)))
            _nDict = Value
        End Set
    End Property
    Public Property segDict() As Dictionary(Of Int32, List(Of clsTopPnt))
        Get
            segDict = _segDict
            Exit Property
        End Get
        Set(ByVal Value As Dictionary(Of Int32, List(Of clsTopPnt)))
            _segDict = Value
        End Set
    End Property

    Public Property pList() As List(Of clsTopRing)
        Get
            pList = _pList
            Exit Property
        End Get
        Set(ByVal Value As List(Of clsTopRing))
            _pList = Value
        End Set
    End Property


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Reads binary records until the byte count reaches the file length. Each record is an Int32
    ''' segment ID, an Int32 point count, then that many points of Double x, Double y and Int16 type
    ''' (18 bytes each). Returns minus the node count on success, 1000098 when the file is absent,
    ''' 1000001 on cancel and 1000099 on any exception, such as a truncated record.
    ''' </summary>
    Public Function createTopology(ByVal binFileName As String, ByRef frmProg As frmRun) As Int32

        Dim step1 As Int32
        Dim step2 As Int32

        Dim inStream As FileStream
        Dim iReader As BinaryReader

        Dim iError As Int32
        Dim segID As Int32
        Dim pntsPerPolyline As Int32
        Dim pType As Int16

        Dim x As Double
        Dim y As Double

        Dim sSrt As String
        Dim sEnd As String

        Dim blnHideProg As Boolean = False

        inStream = Nothing
        iReader = Nothing

        Try

            Dim startEdge As clsTopEdge
            Dim twinEdge As clsTopEdge
            Dim startList As List(Of clsTopEdge)

            iError = 0

            ' fileLen drives the loop, since the stream is never read past the tracked bytesRead
            ' total.
            If File.Exists(binFileName) Then
                Dim inFInfo As FileInfo
                inFInfo = My.Computer.FileSystem.GetFileInfo(binFileName)
                Dim fileLen As Long = inFInfo.Length
                inStream = New FileStream(binFileName, FileMode.Open, FileAccess.Read)

                iReader = New BinaryReader(inStream)
                Dim bytesRead As Long = 0

                ' blnHideProg is set only when a progress form was passed in; every later progress
                ' call and the Hide in Finally depend on it.
                If Not frmProg Is Nothing Then
                    blnHideProg = True
                End If

                If blnHideProg Then

                    ' With a base of 100, ComputeProgressSteps gives step2 = 10, so the bar moves
                    ' in 10 % steps measured against bytes read.
                    ComputeProgressSteps(100, step1, step2)

                    frmProg.initStep("Creating topology ... ", "", 0, step1, step2)
                    frmProg.Show()
                    Application.DoEvents()

                End If

                Dim segPnts As List(Of clsTopPnt)

                Dim pntTemp As Int32 = 0, u As Int32

                Do While bytesRead < fileLen

                    If blnHideProg Then

                        ' Example: fileLen 2000 and bytesRead 730 give pntTemp 36. If u is 0, then
                        ' 36 - 0 >= 10, so u becomes (36 \ 10) * 10 = 30 and the form shows "30
                        ' %".
                        pntTemp = CInt((bytesRead * 100) \ fileLen)
                        If pntTemp - u >= step2 Then
                            If frmProg.cancelPressed Then
                                Return 1000001
                            Else
                                u = (pntTemp \ step2) * step2
                                frmProg.progressMessage = u.ToString & " %"
                                frmProg.updateProgress("", "", u)
                            End If
                        End If

                    End If

                    ' The 8 header bytes are counted by hand because bytesRead is a local tally,
                    ' not the stream position.
                    segID = iReader.ReadInt32
                    pntsPerPolyline = iReader.ReadInt32
                    bytesRead += 8

                    segPnts = New List(Of clsTopPnt)
                    ' All 18 bytes of each point are counted even when the point is dropped, so
                    ' the byte tally stays in step with the file.
                    For i As Int32 = 0 To pntsPerPolyline - 1
                        x = iReader.ReadDouble
                        y = iReader.ReadDouble
                        pType = iReader.ReadInt16
                        bytesRead += 18

                        ' A point is kept only if both coordinates are nonzero and its type is not
                        ' -1. This drops the (0, 0, -1) markers, and also any point lying on
                        ' either axis, for example (5, 0, 0).
                        If x <> 0 And y <> 0 And pType <> -1 Then
                            segPnts.Add(New clsTopPnt(x, y, pType))
                        End If

                    Next i
                    ' The first and last kept points become the node keys, joined by a
                    ' string-table separator. A segment with no kept points makes Item(0) throw,
                    ' and the method returns 1000099.
                    sSrt = segPnts.Item(0).x.ToString & CogoTools.StringTable.GetString(12021) & segPnts.Item(0).y.ToString
                    sEnd = segPnts.Item(segPnts.Count - 1).x.ToString & CogoTools.StringTable.GetString(12021) & segPnts.Item(segPnts.Count - 1).y.ToString

                    ' A repeated segment ID makes Add throw, which ends the whole load with
                    ' 1000099.
                    _segDict.Add(segID, segPnts)

                    ' The start-to-end half-edge carries edgeDirection True and the reverse one
                    ' False. Later code uses this flag to decide whether to walk the segment's
                    ' points forwards or backwards.
                    startEdge = New clsTopEdge(sSrt, sEnd, segID)
                    twinEdge = New clsTopEdge(sEnd, sSrt, segID)

                    ' Each half-edge points to its twin. removeDangleChain uses this link to find
                    ' the far node, constructPolygons to link edges around nodes, and ring
                    ' splitting to spot edges used in both directions.
                    startEdge.twinE = twinEdge
                    twinEdge.twinE = startEdge

                    startEdge.edgeDirection = True
                    twinEdge.edgeDirection = False

                    ' Each half-edge goes into the list of its own origin node, the start edge
                    ' under sSrt and the twin under sEnd. A closed segment with sSrt equal to sEnd
                    ' therefore adds two edges to one node.
                    If _nDict.ContainsKey(sSrt) Then
                        startList = _nDict.Item(sSrt)
                        startList.Add(startEdge)
                    Else
                        startList = New List(Of clsTopEdge)
                        startList.Add(startEdge)
                        _nDict.Add(sSrt, startList)
                    End If

                    If _nDict.ContainsKey(sEnd) Then
                        startList = _nDict.Item(sEnd)
                        startList.Add(twinEdge)
                    Else
                        startList = New List(Of clsTopEdge)
                        startList.Add(twinEdge)
                        _nDict.Add(sEnd, startList)
                    End If

                Loop

                ' Success is signalled by a value of zero or less (minus the number of distinct
                ' nodes), which keeps it apart from the positive error codes.
                iError = 0 - _nDict.Count

            Else
                ' 1000098 means the input file does not exist.
                iError = 1000098
            End If

            ' The Finally block below still closes the reader and stream and hides the form after
            ' this Return, and also after the early cancel Return.
            Return iError

        Catch ex As Exception

            ' Any read or topology error, such as EndOfStreamException on a short record or
            ' ArgumentOutOfRangeException on an empty segment, is reported here and mapped to
            ' 1000099.
            MsgBox(ex.Message & "  Error in createTopology()", MsgBoxStyle.OkOnly)
            Return 1000099
        Finally
            ' The reader is closed before the stream; either one may still be Nothing if the file
            ' was never opened.
            If Not iReader Is Nothing Then iReader.Close()
            If Not inStream Is Nothing Then inStream.Close()
            If blnHideProg Then
                frmProg.Hide()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds the same _nDict, _segDict and twin-edge structure as createTopology, taking
    ''' featureOID as the segment ID and Pnts(i).t as the point type. It returns minus the node
    ''' count, 1000098 for an empty list and 1000099 on error.
    ''' </summary>
    Public Function createTopologyM(ByRef plineList As List(Of clsET_Pline), ByRef frmProg As frmRun) As Int32
        'memory version of the createTopology

        Dim step1 As Int32
        Dim step2 As Int32

        Dim iError As Int32
        Dim segID As Int32
        Dim pntsPerPolyline As Int32
        Dim pType As Int16

        Dim x As Double
        Dim y As Double

        Dim sSrt As String
        Dim sEnd As String

        Dim blnHideProg As Boolean = False

        Try

            Dim startEdge As clsTopEdge
            Dim twinEdge As clsTopEdge
            Dim startList As List(Of clsTopEdge)

            iError = 0

            ' An empty list is treated like a missing file and returns 1000098.
            If plineList.Count > 0 Then

                Dim featCnt As Int64 = plineList.Count

                If Not frmProg Is Nothing Then
                    blnHideProg = True
                End If

                If blnHideProg Then

                    ' The progress form is sized to the polyline count, but this loop does not
                    ' update it or check for cancel.
                    ComputeProgressSteps(CInt(featCnt), step1, step2)

                    frmProg.initStep("Creating topology ... ", "", 0, step1, step2)
                    frmProg.Show()
                    Application.DoEvents()

                End If

                Dim segPnts As List(Of clsTopPnt)

                For Each pLine As clsET_Pline In plineList

                    segID = pLine.featureOID
                    pntsPerPolyline = pLine.numPoints

                    segPnts = New List(Of clsTopPnt)
                    For i As Int32 = 0 To pntsPerPolyline - 1
                        x = pLine.Pnts(i).x
                        y = pLine.Pnts(i).y
                        pType = pLine.Pnts(i).t

                        ' The same filter as the file version: points with a zero coordinate or
                        ' type -1 are left out.
                        If x <> 0 And y <> 0 And pType <> -1 Then
                            segPnts.Add(New clsTopPnt(x, y, pType))
                        End If

                    Next i
                    sSrt = segPnts.Item(0).x.ToString & CogoTools.StringTable.GetString(12021) & segPnts.Item(0).y.ToString
                    sEnd = segPnts.Item(segPnts.Count - 1).x.ToString & CogoTools.StringTable.GetString(12021) & segPnts.Item(segPnts.Count - 1).y.ToString

                    ' The same rule as the file version: a duplicate featureOID throws and the
                    ' call returns 1000099.
                    _segDict.Add(segID, segPnts)

                    startEdge = New clsTopEdge(sSrt, sEnd, segID)
                    twinEdge = New clsTopEdge(sEnd, sSrt, segID)

                    startEdge.twinE = twinEdge
                    twinEdge.twinE = startEdge

                    startEdge.edgeDirection = True
                    twinEdge.edgeDirection = False

                    If _nDict.ContainsKey(sSrt) Then
                        startList = _nDict.Item(sSrt)
                        startList.Add(startEdge)
                    Else
                        startList = New List(Of clsTopEdge)
                        startList.Add(startEdge)
                        _nDict.Add(sSrt, startList)
                    End If

                    If _nDict.ContainsKey(sEnd) Then
                        startList = _nDict.Item(sEnd)
                        startList.Add(twinEdge)
                    Else
                        startList = New List(Of clsTopEdge)
                        startList.Add(twinEdge)
                        _nDict.Add(sEnd, startList)
                    End If

                Next

                ' As in createTopology, the result is minus the number of distinct node keys.
                iError = 0 - _nDict.Count

            Else
                iError = 1000098
            End If

            Return iError

        Catch ex As Exception

            MsgBox(ex.Message & "  Error in createTopology()", MsgBoxStyle.OkOnly)
            Return 1000099

        Finally
            If blnHideProg Then
                frmProg.Hide()
            End If

        End Try

    End Function


    ''' <summary>
    ''' Walks every node. Where a node has exactly one leaving edge it calls removeDangleChain,
    ''' which strips that edge, its twin and any chain of edges that becomes dangling in turn.
    ''' Returns -1 on success, 1000001 on cancel and 1000099 on error.
    ''' </summary>
    Public Function removeDangles(ByRef frmProg As frmRun) As Int32

        Dim step1 As Int32
        Dim step2 As Int32

        Dim blnHideProg As Boolean
        Dim iError As Int32
        Dim dangleList As New List(Of String)
        blnHideProg = False

        Dim blnRemoved As Boolean

        Try

            If Not frmProg Is Nothing Then
                blnHideProg = True
            End If

            If blnHideProg Then

                ComputeProgressSteps(_nDict.Count, step1, step2)

                frmProg.initStep("Removing dangles ... ", "", 0, step1, step2)
                frmProg.Show()
                Application.DoEvents()

            End If

            Dim pntCnt As Int32 = 0
            ' Only the edge lists are changed during this enumeration; node keys are gathered in
            ' dangleList and removed afterwards, because removing keys from _nDict while
            ' enumerating it would throw.
            For Each entry As KeyValuePair(Of String, List(Of clsTopEdge)) In _nDict

                If blnHideProg Then

                    If pntCnt Mod step2 = 0 Then
                        If frmProg.cancelPressed Then
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", pntCnt)
                        End If
                    End If

                End If

                With entry.Value
                    ' A count of 1 marks a dangle end. A node already emptied by an earlier chain
                    ' has count 0 and is passed over.
                    If .Count = 1 Then

                        blnRemoved = removeDangleChain(entry.Key, dangleList)

                    End If
                End With
                pntCnt += 1
            Next

            ' The same key can be listed more than once; Remove then simply returns False for the
            ' repeats.
            For i As Int32 = 0 To dangleList.Count - 1
                Dim bbb As Boolean = _nDict.Remove(dangleList.Item(i))
            Next

            If blnHideProg Then
                frmProg.Hide()
            End If

            ' -1 is this method's success code. A cancel returns 1000001 before the key removal
            ' above has run.
            iError = -1

        Catch ex As Exception

            MsgBox(ex.Message & " Error in removeDangles()", MsgBoxStyle.OkOnly)
            iError = 1000099

        End Try

        Return iError

    End Function

    ''' <summary>
    ''' Runs four passes over the topology. It sets each half-edge's leaving angle and links edges
    ''' around each node, splits the resulting face cycles into rings, measures each ring's extent
    ''' and winding, and attaches +1 rings to the -1 rings that enclose them. Returns -1 on success,
    ''' 1000001 on cancel and 1000099 on any exception.
    ''' </summary>
    Public Function constructPolygons(ByRef frmProg As frmRun) As Int32

        Dim step1 As Int32
        Dim step2 As Int32

        Dim angle As Double

        Dim blnHideProg As Boolean = False

        Try

            If Not frmProg Is Nothing Then
                blnHideProg = True
            End If

            If blnHideProg Then

                ComputeProgressSteps(_nDict.Count, step1, step2)

                frmProg.initStep("Constructing polygons ... ", "", 0, step1, step2)
                frmProg.Show()
                Application.DoEvents()

            End If

            Dim pntCount As Int32 = 0

            For Each entry As KeyValuePair(Of String, List(Of clsTopEdge)) In _nDict

                If blnHideProg Then
                    If pntCount Mod step2 = 0 Then
                        If frmProg.cancelPressed Then
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", pntCount)
                        End If
                    End If
                End If

                Dim oList As List(Of clsTopEdge) = entry.Value

                ' A node with a single edge gets no nextE link in this pass, so a ring walk
                ' reaching it would follow a Nothing link; removeDangles clears such nodes first.
                If oList.Count > 1 Then

                    Dim pList As List(Of clsTopPnt)

                    For Each dEdge As clsTopEdge In oList
                        Dim segID As Int32 = dEdge.segmentID
                        pList = _segDict.Item(segID)

                        ' A forward half-edge leaves the node at point 0, so its direction comes
                        ' from points 0 and 1, and a segment needs at least two points here. A
                        ' type other than 0, 1 or 2 leaves segAngle unchanged.
                        If dEdge.edgeDirection Then

                            ' For a straight second point (type 0), the angle is simply the
                            ' direction from point 0 to point 1, in degrees within -180..180.
                            If pList.Item(1).pType = 0 Then
                                angle = Math.Atan2(pList.Item(1).y - pList.Item(0).y, pList.Item(1).x - pList.Item(0).x)
                                dEdge.segAngle = 180 * angle / Pi

                            ElseIf pList.Item(1).pType = 1 Then
                                ' For type 1, the direction from point 1 back to point 0 is turned
                                ' by +90°. When that would pass 180°, 270° is subtracted instead.
                                ' Example: 135° + 90° = 225° > 180°, so the result is 135° - 270°
                                ' = -135°.
                                angle = Math.Atan2(pList.Item(0).y - pList.Item(1).y, pList.Item(0).x - pList.Item(1).x)
                                If angle + 0.5 * Pi > Pi Then
                                    angle -= 1.5 * Pi
                                Else
                                    angle += 0.5 * Pi
                                End If
                                dEdge.segAngle = 180 * angle / Pi

                            ElseIf pList.Item(1).pType = 2 Then
                                ' Type 2 turns the same back-direction by -90°, wrapping below
                                ' -180° by adding 270°. Example: -150° - 90° = -240°, so the
                                ' result is -150° + 270° = 120°.
                                angle = Math.Atan2(pList.Item(0).y - pList.Item(1).y, pList.Item(0).x - pList.Item(1).x)
                                If angle - 0.5 * Pi < -Pi Then
                                    angle += 1.5 * Pi
                                Else
                                    angle -= 0.5 * Pi
                                End If
                                dEdge.segAngle = 180 * angle / Pi

                            End If

                        Else

                            ' A reverse half-edge leaves the node at the segment's last point, so
                            ' the angle uses the last two points, and point Count-2 decides the
                            ' case.
                            If pList.Item(pList.Count - 2).pType = 0 Then
                                angle = Math.Atan2(pList.Item(pList.Count - 2).y - pList.Item(pList.Count - 1).y, pList.Item(pList.Count - 2).x - pList.Item(pList.Count - 1).x)
                                dEdge.segAngle = 180 * angle / Pi

                            ElseIf pList.Item(pList.Count - 2).pType = 1 Then
                                ' Walking backwards flips the turn: type 1 here rotates by -90°,
                                ' which matches type 2 on a forward edge.
                                angle = Math.Atan2(pList.Item(pList.Count - 1).y - pList.Item(pList.Count - 2).y, pList.Item(pList.Count - 1).x - pList.Item(pList.Count - 2).x)
                                If angle - 0.5 * Pi < -Pi Then
                                    angle += 1.5 * Pi
                                Else
                                    angle -= 0.5 * Pi
                                End If
                                dEdge.segAngle = 180 * angle / Pi

                            ElseIf pList.Item(pList.Count - 2).pType = 2 Then
                                ' Type 2 on a reverse edge rotates by +90°, the mirror of the
                                ' forward type 1 case.
                                angle = Math.Atan2(pList.Item(pList.Count - 1).y - pList.Item(pList.Count - 2).y, pList.Item(pList.Count - 1).x - pList.Item(pList.Count - 2).x)
                                If angle + 0.5 * Pi > Pi Then
                                    angle -= 1.5 * Pi
                                Else
                                    angle += 0.5 * Pi
                                End If
                                dEdge.segAngle = 180 * angle / Pi

                            End If

                        End If

                    Next

                    ' Sorting by ascending angle orders the node's leaving edges counterclockwise.
                    ' Edges with equal angles compare as 0 and keep no set order.
                    Dim comparer As New EdgeAngleComparer
                    oList.Sort(comparer)

                    Dim topEdge As clsTopEdge
                    ' An edge arriving along the twin of edge i continues on edge i+1, the next
                    ' leaving edge counterclockwise, with the last wrapping to the first. Example:
                    ' leaving angles -90°, 0°, 90° make the twin of the 0° edge continue on 90°,
                    ' and the twin of the 90° edge on -90°.
                    For i As Int32 = 0 To oList.Count - 1
                        topEdge = oList.Item(i)

                        If i < oList.Count - 1 Then
                            topEdge.twinE.nextE = oList.Item(i + 1)
                        Else
                            topEdge.twinE.nextE = oList.Item(0)
                        End If
                    Next

                End If

                pntCount += 1

            Next

            ' After every node is linked, following nextE from any half-edge returns to it, and
            ' each such cycle outlines one face.
            If blnHideProg Then
                frmProg.Hide()
            End If

            'Polygon creation

            Dim noPolyEdges As Boolean = False
            Dim pCnt As Int32 = 0

            If blnHideProg Then

                ComputeProgressSteps(_nDict.Count, step1, step2)

                frmProg.initStep("Formatting rings ... ", "", 0, step1, step2)
                frmProg.Show()
                Application.DoEvents()

            End If

            pntCount = 0
            ' The second pass: polyID 0 marks a half-edge not yet placed in any face cycle.
            For Each entry As KeyValuePair(Of String, List(Of clsTopEdge)) In _nDict

                If blnHideProg Then
                    If pntCount Mod step2 = 0 Then
                        If frmProg.cancelPressed Then
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", pntCount)
                        End If
                    End If
                End If

                Dim oList As List(Of clsTopEdge) = entry.Value

                For Each topEdge As clsTopEdge In oList
                    ' The cycle is collected with each edge marked -1. A cycle whose edges are all
                    ' skipped below produces no ring and stays at -1, so it is not walked again.
                    If topEdge.polyID = 0 Then
                        Dim pEdge As clsTopEdge = topEdge
                        noPolyEdges = True


                        Dim newPoly As New List(Of clsTopEdge)

                        ' The walk ends only when it comes back to the same object as topEdge, so
                        ' the nextE links from the first pass must close every cycle.
                        Do While noPolyEdges
                            pEdge.polyID = -1
                            newPoly.Add(pEdge)
                            pEdge = pEdge.nextE
                            If pEdge Is topEdge Then
                                noPolyEdges = False
                            End If
                        Loop

                        Dim pList As New List(Of clsTopEdge)
                        Dim pListDict As New Dictionary(Of String, List(Of clsTopEdge))
                        Dim bNewRing As Boolean = False

                        ' This splits the cycle into runs of edges whose twins are outside the
                        ' cycle. An edge whose twin also carries -1 (here, because the twin lies
                        ' on this same cycle, as on a segment walked both ways) is dropped, and it
                        ' also ends the current run.
                        Do While newPoly.Count > 0

                            pEdge = newPoly.Item(0)
                            ' Example: a cycle A, B, B', C, where B' is B's twin, gives the run A
                            ' followed by the run C. Each run is stored in pListDict under the end
                            ' node of its last edge.
                            If pEdge.twinE.polyID <> -1 Then
                                If bNewRing Then
                                    pList.Add(pEdge)
                                Else
                                    ' twinE.n2 is this edge's start node. If a stored run ended
                                    ' there, it is taken out of pListDict and the new edges extend
                                    ' it, joining runs that meet at a node.
                                    If pListDict.ContainsKey(pEdge.twinE.n2) Then
                                        pList = pListDict.Item(pEdge.twinE.n2)
                                        Dim rem1 As Boolean = pListDict.Remove(pEdge.twinE.n2)
                                        pList.Add(pEdge)
                                        bNewRing = True
                                    Else
                                        pList = New List(Of clsTopEdge)
                                        pList.Add(pEdge)
                                        bNewRing = True
                                    End If
                                End If

                                newPoly.RemoveAt(0)

                            Else
                                ' A dropped edge closes the current run, which is filed under its
                                ' end node before a fresh list is started.
                                If bNewRing Then
                                    pListDict.Add(pList.Item(pList.Count - 1).n2, pList)
                                    pList = New List(Of clsTopEdge)
                                    bNewRing = False
                                End If

                                newPoly.RemoveAt(0)
                            End If


                        Loop

                        ' The last run is still open when the loop ends, and it is stored only if
                        ' no run already ends at the same node.
                        If pList.Count > 0 Then
                            If Not pListDict.ContainsKey(pList.Item(pList.Count - 1).n2) Then pListDict.Add(pList.Item(pList.Count - 1).n2, pList)
                        End If

                        'construct the outer and inner rings

                        For Each listKvp As KeyValuePair(Of String, List(Of clsTopEdge)) In pListDict

                            ' Each run becomes its own ring with the next pCnt as its ID, so a
                            ' face cycle that had both-way edges can yield several rings.
                            pList = listKvp.Value

                            pCnt += 1

                            _pList.Add(New clsTopRing(pCnt, pList(0)))

                            ' nextE is relinked into a closed loop over just this run's edges, so
                            ' later ring walks skip the dropped edges, and polyID takes the ring
                            ' ID.
                            For i As Int32 = 0 To pList.Count - 1
                                Dim pE As clsTopEdge = pList.Item(i)
                                pE.polyID = pCnt
                                If i < (pList.Count - 1) Then
                                    pE.nextE = pList.Item(i + 1)
                                Else
                                    pE.nextE = pList.Item(0)
                                End If
                            Next

                        Next

                    End If

                Next

                pntCount += 1

            Next

            If blnHideProg Then
                frmProg.Hide()
            End If

            'ring extents and orientation

            If blnHideProg Then

                ComputeProgressSteps(_pList.Count, step1, step2)

                frmProg.initStep(CogoTools.StringTable.GetString(12831), "", 0, step1, step2)
                frmProg.Show()
                Application.DoEvents()

            End If

            ' The third pass rebuilds each ring's full point list in walking order, with arcs
            ' expanded, to find its extent and winding.
            Dim ringPnts As New List(Of clsTopPnt)
            pntCount = 0
            Dim nPositive As Int32 = 0
            Dim nNegative As Int32 = 0
            Dim nZero As Int32 = 0

            For Each pRing As clsTopRing In _pList

                If blnHideProg Then
                    If pntCount Mod step2 = 0 Then
                        If frmProg.cancelPressed Then
                            Return 1000001
                        End If
                        frmProg.updateProgress("", "", pntCount)
                    End If
                End If

                ' The loop runs from the ring's startEdge along the nextE links set in the
                ' previous pass until it returns to that same edge.
                Dim firstEdge As clsTopEdge = pRing.startEdge
                Dim pEdge As clsTopEdge = firstEdge
                ringPnts = New List(Of clsTopPnt)
                noPolyEdges = True

                Do While noPolyEdges

                    Dim segPnts As List(Of clsTopPnt) = _segDict.Item(pEdge.segmentID)

                    If pEdge.edgeDirection Then

                        For j As Int32 = 0 To segPnts.Count - 1
                            ' A point equal to the last one collected is skipped, which removes
                            ' the shared node at each segment join.
                            If ringPnts.Count > 0 Then
                                If segPnts.Item(j).x = ringPnts.Item(ringPnts.Count - 1).x And segPnts.Item(j).y = ringPnts.Item(ringPnts.Count - 1).y Then
                                ElseIf segPnts.Item(j).pType = 0 Then
                                    ringPnts.Add(segPnts.Item(j))
                                Else
                                    ' An arc point and its neighbours at j-1 and j+1, in stored
                                    ' order, are passed with ringPnts and the edge direction to
                                    ' Algorithms.addArcPoints. An arc point at either end of its
                                    ' segment would index out of range here.
                                    Algorithms.addArcPoints(ringPnts, segPnts.Item(j), segPnts.Item(j - 1), segPnts.Item(j + 1), pEdge.edgeDirection)
                                End If
                            Else
                                If segPnts.Item(j).pType = 0 Then
                                    ringPnts.Add(segPnts.Item(j))
                                Else
                                    Algorithms.addArcPoints(ringPnts, segPnts.Item(j), segPnts.Item(j - 1), segPnts.Item(j + 1), pEdge.edgeDirection)
                                End If
                            End If
                        Next

                    Else

                        ' A reverse edge is read from the last point down; the neighbours passed
                        ' for an arc stay in stored order, with the direction flag telling them
                        ' apart.
                        For j As Int32 = segPnts.Count - 1 To 0 Step -1
                            If ringPnts.Count > 0 Then
                                If segPnts.Item(j).x = ringPnts.Item(ringPnts.Count - 1).x And segPnts.Item(j).y = ringPnts.Item(ringPnts.Count - 1).y Then
                                ElseIf segPnts.Item(j).pType = 0 Then
                                    ringPnts.Add(segPnts.Item(j))
                                Else
                                    Algorithms.addArcPoints(ringPnts, segPnts.Item(j), segPnts.Item(j - 1), segPnts.Item(j + 1), pEdge.edgeDirection)
                                End If
                            Else
                                If segPnts.Item(j).pType = 0 Then
                                    ringPnts.Add(segPnts.Item(j))
                                Else
                                    Algorithms.addArcPoints(ringPnts, segPnts.Item(j), segPnts.Item(j - 1), segPnts.Item(j + 1), pEdge.edgeDirection)
                                End If
                            End If
                        Next

                    End If

                    pEdge = pEdge.nextE
                    If pEdge Is firstEdge Then
                        noPolyEdges = False
                    End If

                Loop

                ' The walk ends back at the start node, so a closing copy of the first point is
                ' removed before the winding test.
                If ringPnts.Item(0).x = ringPnts.Item(ringPnts.Count - 1).x And ringPnts.Item(0).y = ringPnts.Item(ringPnts.Count - 1).y Then ringPnts.RemoveAt(ringPnts.Count - 1)

                Dim xMin As Double = ringPnts.Item(0).x
                Dim xMax As Double = ringPnts.Item(0).x
                Dim yMin As Double = ringPnts.Item(0).y
                Dim yMax As Double = ringPnts.Item(0).y
                Dim iTop As Int32 = 0

                ' iTop is the first index with the greatest y. The strict > against the
                ' not-yet-updated yMax keeps the earliest of tied maxima.
                For k As Int32 = 0 To ringPnts.Count - 1
                    Dim pnt As clsTopPnt = ringPnts.Item(k)
                    If pnt.y > yMax Then
                        iTop = k
                    End If
                    xMin = Math.Min(xMin, pnt.x)
                    xMax = Math.Max(xMax, pnt.x)
                    yMin = Math.Min(yMin, pnt.y)
                    yMax = Math.Max(yMax, pnt.y)
                Next

                ' iPrev steps backwards, wrapping at 0, past points level with the top, so the
                ' winding test does not use a flat stretch. It stops if it comes back round to
                ' iTop.
                Dim iPrev As Int32 = iTop
                Do
                    iPrev -= 1
                    If iPrev < 0 Then
                        iPrev = ringPnts.Count - 1
                    End If
                Loop While ringPnts.Item(iTop).y = ringPnts.Item(iPrev).y And iPrev <> iTop

                ' iNext does the same going forwards with Mod. For a ring whose points all share
                ' one y, both walks end at iTop.
                Dim iNext As Int32 = iTop
                Do
                    iNext = (iNext + 1) Mod ringPnts.Count
                Loop While ringPnts.Item(iTop).y = ringPnts.Item(iNext).y And iNext <> iTop

                pRing.xMin = xMin
                pRing.xMax = xMax
                pRing.yMin = yMin
                pRing.yMax = yMax

                ' If the two walks meet at the same point, iNext is moved back one. Example: a
                ' two-point ring [A, B] with top A gives iPrev = iNext = 1, so iNext becomes 0.
                If iPrev = iNext Then
                    iNext -= 1
                    If iNext < 0 Then
                        iNext = ringPnts.Count - 1
                    End If
                End If

                ' The turn at the topmost vertex gives the ring's winding. Rings with -1 are later
                ' written as outer boundaries and rings with 1 are matched to a parent as holes.
                Dim iOrient As Int32 = Algorithms.orientation(ringPnts.Item(iPrev), ringPnts.Item(iTop), ringPnts.Item(iNext))
                pRing.ringOrientation = iOrient

                If iOrient = 1 Then
                    nPositive += 1
                ElseIf iOrient = -1 Then
                    nNegative += 1
                Else
                    nZero += 1
                End If

                pntCount += 1
            Next

            If blnHideProg Then
                frmProg.Hide()
            End If

            If blnHideProg Then
                ComputeProgressSteps(_pList.Count, step1, step2)
                frmProg.initStep("Orienting polygons ... ", "", 0, step1, step2)
                frmProg.Show()
                Application.DoEvents()
            End If

            pntCount = 0
            Dim nOuter As Int32 = 0, nInner As Int32 = 0

            ' The fourth pass: only rings with orientation 1 are sent to findParentRing, which
            ' adds each one to its parent's innerRingList. A ring with no parent is written by
            ' neither output method.
            For Each clsTR As clsTopRing In _pList

                If blnHideProg Then
                    If pntCount Mod step2 = 0 Then
                        If frmProg.cancelPressed Then
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", pntCount)
                        End If
                    End If
                End If

                If clsTR.ringOrientation = 1 Then

                    Dim pTR As clsTopRing = findParentRing(clsTR)
                    nOuter += 1
                    If pTR Is Nothing Then

                    Else
                        nInner += 1
                    End If

                End If

                pntCount += 1
            Next

            If blnHideProg Then
                frmProg.Hide()
            End If

            ' -1 is success. Each cancel check above returns 1000001 with the form still shown.
            Return -1

        Catch ex As Exception

            ' Any exception, including a Nothing nextE met during a walk or too short a point
            ' list, is reported and mapped to 1000099.
            MsgBox(ex.Message & "  Error in constructPolygons()", MsgBoxStyle.OkOnly)
            Return 1000099

        End Try

    End Function


    ''' <summary>
    ''' Writes each outer ring (orientation -1) and its holes to outFileName. The file holds an
    ''' Int32 polygon count, then for each polygon an Int32 point count and its points as x, y and
    ''' pType. Returns -1 on success, 1000001 on cancel and 1000099 on error.
    ''' </summary>
    Public Function createPolygons(ByVal outFileName As String, ByRef frmProg As frmRun) As Int32

        Dim step1 As Int32
        Dim step2 As Int32

        'Open output binary file
        Dim oWriter As BinaryWriter = New BinaryWriter(File.Open(outFileName, FileMode.Create))

        Dim hasInnerRing As Boolean

        Dim prePoints As New List(Of clsTopPnt)
        Dim postPoints As New List(Of clsTopPnt)
        Dim pntsTemp As List(Of clsTopPnt)

        Dim noPolyEdges As Boolean = False
        Dim outerRingCnt As Int32 = 0
        Dim blnHideProg As Boolean = False

        ' The file is opened above, outside this Try, so a failure to create it reaches the
        ' caller. The Finally closes the writer on every exit after this, leaving a partial file
        ' on cancel or error.
        Try

            ' The header count is worked out before any ring is written, so it must count exactly
            ' the rings the loop below writes, namely those with orientation -1.
            For Each rng As clsTopRing In _pList
                If rng.ringOrientation = -1 Then outerRingCnt += 1
            Next

            'first write out the number of polygons

            oWriter.Write(outerRingCnt)

            If Not frmProg Is Nothing Then
                blnHideProg = True
            End If

            If blnHideProg Then

                ComputeProgressSteps(_pList.Count, step1, step2)

                frmProg.initStep("Creating polygons ... ", "", 0, step1, step2)
                frmProg.Show()
                Application.DoEvents()

            End If


            Dim pntCnt As Int32 = 0, outCnt As Int32 = 0
            For Each pRing As clsTopRing In _pList

                If blnHideProg Then
                    If pntCnt Mod step2 = 0 Then
                        If frmProg.cancelPressed Then
                            Return 1000001
                        Else
                            frmProg.updateProgress("", "", pntCnt)
                        End If
                    End If
                End If

                postPoints.Clear()
                prePoints.Clear()

                ' Rings with orientation 1 or 0 are skipped here; holes come out only through
                ' their parent's innerRingList.
                If pRing.ringOrientation = -1 Then

                    Dim pE As clsTopEdge = pRing.startEdge
                    Dim firstEdge As clsTopEdge = pE

                    'outer boundary

                    noPolyEdges = True
                    hasInnerRing = False

                    Do While noPolyEdges

                        pntsTemp = _segDict.Item(pE.segmentID)

                        ' Unlike the winding pass, arcs are not expanded here: arc points are
                        ' written with their type code for the reader to handle.
                        If pE.edgeDirection Then

                            'for a +orientation pick the points as in the segDict structure
                            For j As Int32 = 0 To pntsTemp.Count - 1

                                If prePoints.Count > 0 Then
                                    ' Only a point equal to the previous one is skipped, so the
                                    ' ring ends by repeating its first point; the closing copy is
                                    ' not removed here.
                                    If pntsTemp.Item(j).x = prePoints.Item(prePoints.Count - 1).x And pntsTemp.Item(j).y = prePoints.Item(prePoints.Count - 1).y Then
                                    Else
                                        prePoints.Add(pntsTemp.Item(j))
                                        If pntsTemp.Item(j).pType <> 0 Then hasInnerRing = True
                                    End If
                                Else
                                    prePoints.Add(pntsTemp.Item(j))
                                    If pntsTemp.Item(j).pType <> 0 Then hasInnerRing = True
                                End If

                            Next j
                        Else
                            'for a -orientation pick the points in the reverse order of the segDict structure

                            For j As Int32 = pntsTemp.Count - 1 To 0 Step -1
                                ' Walking a segment backwards turns each arc type 1 into 2 and 2
                                ' into 1, so the type stays correct for the reversed order. Types
                                ' other than 0, 1 or 2 are not copied in this branch.
                                If prePoints.Count > 0 Then
                                    If pntsTemp.Item(j).x = prePoints.Item(prePoints.Count - 1).x And pntsTemp.Item(j).y = prePoints.Item(prePoints.Count - 1).y Then
                                    ElseIf pntsTemp.Item(j).pType <> 0 Then
                                        hasInnerRing = True
                                        If pntsTemp.Item(j).pType = 1 Then
                                            Dim pInArc As clsTopPnt = New clsTopPnt(pntsTemp.Item(j).x, pntsTemp.Item(j).y, 2)
                                            prePoints.Add(pInArc)
                                        ElseIf pntsTemp.Item(j).pType = 2 Then
                                            Dim pOutArc As clsTopPnt = New clsTopPnt(pntsTemp.Item(j).x, pntsTemp.Item(j).y, 1)
                                            prePoints.Add(pOutArc)
                                        End If
                                    Else
                                        prePoints.Add(pntsTemp.Item(j))
                                    End If
                                Else
                                    If pntsTemp.Item(j).pType = 0 Then
                                        prePoints.Add(pntsTemp.Item(j))
                                    Else
                                        hasInnerRing = True
                                        If pntsTemp.Item(j).pType = 1 Then
                                            Dim pInArc As clsTopPnt = New clsTopPnt(pntsTemp.Item(j).x, pntsTemp.Item(j).y, 2)
                                            prePoints.Add(pInArc)
                                        ElseIf pntsTemp.Item(j).pType = 2 Then
                                            Dim pOutArc As clsTopPnt = New clsTopPnt(pntsTemp.Item(j).x, pntsTemp.Item(j).y, 1)
                                            prePoints.Add(pOutArc)
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' The loop ends when nextE comes back to the same object as startEdge.
                        pE = pE.nextE

                        If pE Is firstEdge Then
                            noPolyEdges = False
                        End If
                    Loop

                    For i As Int32 = 0 To prePoints.Count - 1
                        postPoints.Add(prePoints.Item(i))
                    Next

                    ' The (0, 0, -1) marker ends the outer ring; the loaders drop points of this
                    ' form.
                    postPoints.Add(New clsTopPnt(dZero, dZero, iMinusOne))

                    'inner rings
                    If pRing.innerRingList.Count > 0 Then
                        ' Each hole is walked in its own edge order with the same rules, and only
                        ' consecutive duplicates are dropped.
                        For Each clsT As clsTopRing In pRing.innerRingList

                            prePoints.Clear()
                            hasInnerRing = False

                            Dim clsE As clsTopEdge = clsT.startEdge, eFirst As clsTopEdge
                            eFirst = clsE
                            noPolyEdges = True

                            Do While noPolyEdges

                                pntsTemp = _segDict.Item(clsE.segmentID)

                                If clsE.edgeDirection Then

                                    For j As Int32 = 0 To pntsTemp.Count - 1
                                        If prePoints.Count > 0 Then
                                            ' Continue For moves to the next point, leaving out
                                            ' the joint shared by two segments.
                                            If pntsTemp.Item(j).x = prePoints.Item(prePoints.Count - 1).x And pntsTemp.Item(j).y = prePoints.Item(prePoints.Count - 1).y Then Continue For
                                            prePoints.Add(pntsTemp.Item(j))
                                            If pntsTemp.Item(j).pType <> 0 Then hasInnerRing = True
                                        Else
                                            prePoints.Add(pntsTemp.Item(j))
                                            If pntsTemp.Item(j).pType <> 0 Then hasInnerRing = True
                                        End If
                                    Next

                                Else
                                    For j As Int32 = pntsTemp.Count - 1 To 0 Step -1
                                        If prePoints.Count > 0 Then
                                            ' The same type swap as for the outer ring applies
                                            ' when a hole's edge runs against its stored order.
                                            If pntsTemp.Item(j).x = prePoints.Item(prePoints.Count - 1).x And pntsTemp.Item(j).y = prePoints.Item(prePoints.Count - 1).y Then
                                                Continue For
                                            ElseIf pntsTemp.Item(j).pType <> 0 Then
                                                hasInnerRing = True
                                                If pntsTemp.Item(j).pType = 1 Then
                                                    Dim pInArc As clsTopPnt = New clsTopPnt(pntsTemp.Item(j).x, pntsTemp.Item(j).y, 2)
                                                    prePoints.Add(pInArc)
                                                ElseIf pntsTemp.Item(j).pType = 2 Then
                                                    Dim pOutArc As clsTopPnt = New clsTopPnt(pntsTemp.Item(j).x, pntsTemp.Item(j).y, 1)
                                                    prePoints.Add(pOutArc)
                                                End If
                                            Else
                                                prePoints.Add(pntsTemp.Item(j))
                                            End If
                                        Else
                                            If pntsTemp.Item(j).pType <> 0 Then
                                                hasInnerRing = True
                                                If pntsTemp.Item(j).pType = 1 Then
                                                    Dim pInArc As clsTopPnt = New clsTopPnt(pntsTemp.Item(j).x, pntsTemp.Item(j).y, 2)
                                                    prePoints.Add(pInArc)
                                                ElseIf pntsTemp.Item(j).pType = 2 Then
                                                    Dim pOutArc As clsTopPnt = New clsTopPnt(pntsTemp.Item(j).x, pntsTemp.Item(j).y, 1)
                                                    prePoints.Add(pOutArc)
                                                End If
                                            Else
                                                prePoints.Add(pntsTemp.Item(j))
                                            End If
                                        End If

                                    Next

                                End If

                                clsE = clsE.nextE

                                If clsE Is eFirst Then
                                    noPolyEdges = False
                                End If

                            Loop

                            For i As Int32 = 0 To prePoints.Count - 1
                                postPoints.Add(prePoints.Item(i))
                            Next

                            ' Each hole also ends with a marker point.
                            postPoints.Add(New clsTopPnt(dZero, dZero, iMinusOne))

                        Next
                    End If

                    ' An extra marker ends the polygon, so a polygon without holes ends with two
                    ' markers in a row.
                    postPoints.Add(New clsTopPnt(dZero, dZero, iMinusOne))

                    ' The count written includes every marker point, so a reader can read this
                    ' many x, y, type records.
                    oWriter.Write(postPoints.Count)

                    ' The bytes written for pType depend on clsTopPnt's declared type of pType.
                    For i As Int32 = 0 To postPoints.Count - 1
                        oWriter.Write(postPoints.Item(i).x)
                        oWriter.Write(postPoints.Item(i).y)
                        oWriter.Write(postPoints.Item(i).pType)
                    Next

                    outCnt += 1

                End If

                pntCnt += 1

            Next

            If blnHideProg Then
                frmProg.Hide()
            End If

            ' -1 is success; the Finally still closes the writer.
            Return -1

        Catch ex As Exception

            ' Any exception is reported and mapped to 1000099, and the writer is still closed.
            Dim msgReply As MsgBoxResult = MsgBox(ex.Message & "  Error in createOutputPolys() sub.", MsgBoxStyle.OkOnly)
            Return 1000099

        Finally

            ' Closing the writer also closes the FileStream it wraps.
            oWriter.Close()

        End Try

    End Function


    ''' <summary>
    ''' Builds the same outer rings and holes as createPolygons, but returns them as clsET_Polygon
    ''' objects numbered from 0, without marker points. It returns Nothing both on cancel and on
    ''' error.
    ''' </summary>
    Public Function createPolygonsM(ByRef frmProg As frmRun) As List(Of clsET_Polygon)
        'memory version of createPolygons

        Dim step1 As Int32
        Dim step2 As Int32

        Dim hasInnerRing As Boolean
        Dim blnHideProg As Boolean

        Dim polyList As New List(Of clsET_Polygon)

        Dim noPolyEdges As Boolean = False

        Dim plyID As Int32 = 0

        blnHideProg = False

        Try

            If Not frmProg Is Nothing Then
                blnHideProg = True
            End If

            If blnHideProg Then

                ComputeProgressSteps(_pList.Count, step1, step2)

                frmProg.initStep("Creating polygons ... ", "", 0, step1, step2)
                frmProg.Show()
                Application.DoEvents()

            End If

            Dim pntCnt As Int32 = 0
            For Each pRing As clsTopRing In _pList

                If blnHideProg Then
                    If pntCnt Mod step2 = 0 Then
                        If frmProg.cancelPressed Then
                            ' Cancel returns Nothing, the same as an error, so callers cannot tell
                            ' the two apart.
                            Return Nothing
                        Else
                            frmProg.updateProgress("", "", pntCnt)
                        End If
                    End If
                End If

                ' Fresh lists are created for each ring because the polygon keeps references to
                ' them rather than to copies.
                Dim postPoints As New List(Of clsET_Point)
                Dim innerRingList As New List(Of List(Of clsET_Point))
                Dim pntsTemp As List(Of clsTopPnt)

                ' Only rings with orientation -1 become polygons; holes reach the output through
                ' innerRingList.
                If pRing.ringOrientation = -1 Then

                    Dim pE As clsTopEdge = pRing.startEdge
                    Dim firstEdge As clsTopEdge = pE

                    'outer boundary

                    noPolyEdges = True
                    hasInnerRing = False

                    Do While noPolyEdges

                        pntsTemp = _segDict.Item(pE.segmentID)

                        If pE.edgeDirection Then

                            'for a +orientation pick the points in the original order

                            For j As Int32 = 0 To pntsTemp.Count - 1
                                If postPoints.Count > 0 Then
                                    If pntsTemp.Item(j).x = postPoints.Item(postPoints.Count - 1).x And pntsTemp.Item(j).y = postPoints.Item(postPoints.Count - 1).y Then
                                    Else
                                        ' Each point is copied into a clsET_Point, taking
                                        ' _zNotANumber as its z and keeping the stored type.
                                        postPoints.Add(New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, pntsTemp.Item(j).pType))
                                        If pntsTemp.Item(j).pType <> 0 Then hasInnerRing = True
                                    End If
                                Else
                                    postPoints.Add(New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, pntsTemp.Item(j).pType))
                                    If pntsTemp.Item(j).pType <> 0 Then hasInnerRing = True
                                End If

                            Next j
                        Else
                            'for a -orientation pick the points in the reverse order

                            For j As Int32 = pntsTemp.Count - 1 To 0 Step -1
                                If postPoints.Count > 0 Then
                                    ' As in the file version, reversed arcs swap type 1 and type
                                    ' 2, and a point equal to the one before it is dropped.
                                    If pntsTemp.Item(j).x = postPoints.Item(postPoints.Count - 1).x And pntsTemp.Item(j).y = postPoints.Item(postPoints.Count - 1).y Then
                                    Else
                                        If pntsTemp.Item(j).pType <> 0 Then
                                            hasInnerRing = True
                                            If pntsTemp.Item(j).pType = 1 Then
                                                Dim pInArc As clsET_Point = New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, 2)
                                                postPoints.Add(pInArc)
                                            ElseIf pntsTemp.Item(j).pType = 2 Then
                                                Dim pOutArc As clsET_Point = New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, 1)
                                                postPoints.Add(pOutArc)
                                            End If

                                        Else
                                            postPoints.Add(New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, pntsTemp.Item(j).pType))

                                        End If
                                    End If
                                Else
                                    If pntsTemp.Item(j).pType <> 0 Then
                                        hasInnerRing = True
                                        If pntsTemp.Item(j).pType = 1 Then
                                            Dim pInArc As clsET_Point = New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, 2)
                                            postPoints.Add(pInArc)
                                        ElseIf pntsTemp.Item(j).pType = 2 Then
                                            Dim pOutArc As clsET_Point = New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, 1)
                                            postPoints.Add(pOutArc)
                                        End If
                                    Else
                                        postPoints.Add(New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, pntsTemp.Item(j).pType))
                                    End If

                                End If
                            Next
                        End If

                        pE = pE.nextE

                        If pE Is firstEdge Then
                            noPolyEdges = False
                        End If
                    Loop

                    ' The polygon gets the outer point list now, and plyID goes up only for rings
                    ' that become polygons.
                    Dim eRing As New clsET_Polygon(plyID, postPoints)
                    plyID += 1

                    'inner rings
                    If pRing.innerRingList.Count > 0 Then
                        For Each clsT As clsTopRing In pRing.innerRingList

                            ' postPoints is given a new list here, so the outer list already
                            ' passed to eRing is not changed.
                            postPoints = New List(Of clsET_Point)
                            hasInnerRing = False

                            Dim clsE As clsTopEdge = clsT.startEdge, eFirst As clsTopEdge
                            eFirst = clsE
                            noPolyEdges = True

                            Do While noPolyEdges

                                pntsTemp = _segDict.Item(clsE.segmentID)

                                If clsE.edgeDirection Then

                                    For j As Int32 = 0 To pntsTemp.Count - 1
                                        If postPoints.Count > 0 Then
                                            If pntsTemp.Item(j).x = postPoints.Item(postPoints.Count - 1).x And pntsTemp.Item(j).y = postPoints.Item(postPoints.Count - 1).y Then
                                                Continue For
                                            Else
                                                postPoints.Add(New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, pntsTemp.Item(j).pType))
                                                If pntsTemp.Item(j).pType <> 0 Then hasInnerRing = True

                                            End If
                                        Else
                                            postPoints.Add(New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, pntsTemp.Item(j).pType))
                                            If pntsTemp.Item(j).pType <> 0 Then
                                                hasInnerRing = True
                                            End If
                                        End If

                                    Next
                                Else

                                    For j As Int32 = pntsTemp.Count - 1 To 0 Step -1
                                        If postPoints.Count > 0 Then
                                            If pntsTemp.Item(j).x = postPoints.Item(postPoints.Count - 1).x And pntsTemp.Item(j).y = postPoints.Item(postPoints.Count - 1).y Then
                                                Continue For
                                            Else
                                                If pntsTemp.Item(j).pType <> 0 Then
                                                    hasInnerRing = True
                                                    If pntsTemp.Item(j).pType = 1 Then
                                                        Dim pInArc As clsET_Point = New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, 2)
                                                        postPoints.Add(pInArc)
                                                    ElseIf pntsTemp.Item(j).pType = 2 Then
                                                        Dim pOutArc As clsET_Point = New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, 1)
                                                        postPoints.Add(pOutArc)
                                                    End If

                                                Else
                                                    postPoints.Add(New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, pntsTemp.Item(j).pType))
                                                End If
                                            End If
                                        Else
                                            If pntsTemp.Item(j).pType <> 0 Then
                                                hasInnerRing = True
                                                If pntsTemp.Item(j).pType = 1 Then
                                                    Dim pInArc As clsET_Point = New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, 2)
                                                    postPoints.Add(pInArc)
                                                ElseIf pntsTemp.Item(j).pType = 2 Then
                                                    Dim pOutArc As clsET_Point = New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, 1)
                                                    postPoints.Add(pOutArc)
                                                End If
                                            Else
                                                postPoints.Add(New clsET_Point(pntsTemp.Item(j).x, pntsTemp.Item(j).y, _zNotANumber, pntsTemp.Item(j).pType))
                                            End If

                                        End If
                                    Next

                                End If

                                clsE = clsE.nextE

                                If clsE Is eFirst Then
                                    noPolyEdges = False
                                End If

                            Loop

                            ' Each hole's point list is kept in order, with no marker between
                            ' holes.
                            innerRingList.Add(postPoints)

                        Next
                    End If

                    ' innerRings is set even when it is empty.
                    eRing.innerRings = innerRingList
                    polyList.Add(eRing)

                End If

                pntCnt += 1

            Next

            If blnHideProg Then
                frmProg.Hide()
            End If

            ' The list is returned after the progress form is hidden.
            Return polyList

        Catch ex As Exception

            MsgBox(ex.Message & "  Error in createPolygonsM().", MsgBoxStyle.OkOnly)
            ' The caught exception is reported and Nothing is returned.
            Return Nothing

        Finally

        End Try

    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Removes the only edge at nodeKey, its twin at the far node and the segment's points, and
    ''' records nodeKey for later removal from _nDict. If the far node is left with exactly one
    ''' edge, it recurses on that node. Returns True, or False if any lookup throws.
    ''' </summary>
    Private Function removeDangleChain(ByRef nodeKey As String, ByRef dangleKeys As List(Of String)) As Boolean

        Try
            ' The caller passes a node whose list holds exactly one edge; item 0 is that edge.
            Dim aEdges As List(Of clsTopEdge) = _nDict.Item(nodeKey)
            Dim secID As Int32
            Dim stEdge As clsTopEdge = aEdges.Item(0)
            Dim alEdge As clsTopEdge = stEdge.twinE

            secID = stEdge.segmentID

            Dim revEdges As List(Of clsTopEdge)
            ' The twin leaves from the segment's other end, so alEdge.n1 is the far node's key.
            Dim secStep As String = alEdge.n1
            revEdges = _nDict.Item(secStep)

            ' Both half-edges and the segment data go together, so no leftover half-edge still
            ' refers to a removed segment ID.
            aEdges.Remove(stEdge)
            Dim s1 As Boolean = revEdges.Remove(alEdge)
            Dim b1 As Boolean = _segDict.Remove(secID)

            ' nodeKey is only recorded here; removeDangles removes the keys after its enumeration
            ' of _nDict has ended.
            dangleKeys.Add(nodeKey)

            ' Example: a chain A-B-C, where only C joins other edges, removes A-B, then recurses
            ' at B to remove B-C, and stops because C still has two or more edges.
            If revEdges.Count = 1 Then
                removeDangleChain(secStep, dangleKeys)
            End If

            Return True
        Catch ex As Exception

            ' A failed lookup ends the chain and returns False; removeDangles does not check this
            ' result.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Looks for the outer ring (orientation -1) that contains innerRing. When found, it appends
    ''' innerRing to that ring's innerRingList and returns the ring; otherwise it returns Nothing,
    ''' including when any step throws.
    ''' </summary>
    Private Function findParentRing(ByRef innerRing As clsTopRing) As clsTopRing

        Dim retR As clsTopRing = Nothing

        Dim pListTemp As New List(Of clsTopRing)

        Dim res As Boolean = False

        Try

            For Each kv As clsTopRing In _pList

                If kv.ringOrientation = -1 Then

                    ' Candidates must strictly enclose the inner ring's bounding box on all four
                    ' sides; a box that touches or shares an edge does not qualify.
                    If kv.xMin < innerRing.xMin And kv.xMax > innerRing.xMax And kv.yMin < innerRing.yMin And kv.yMax > innerRing.yMax Then

                        res = False
                        ' Each candidate is inserted in front of listed rings with a larger
                        ' extentArea, or appended if none is larger, so that smaller enclosing
                        ' extents are tested first.
                        For i As Int32 = 0 To pListTemp.Count - 1
                            If kv.extentArea < pListTemp.Item(i).extentArea Then
                                pListTemp.Insert(i, kv)
                                res = True
                            End If
                        Next

                        If res Then
                        Else
                            pListTemp.Add(kv)
                        End If

                    End If

                End If

            Next

            ' The test point is point 0 of the segment under the inner ring's start edge, a
            ' segment endpoint that lies on the inner ring itself.
            Dim pointTemp As clsTopPnt = _segDict.Item(innerRing.startEdge.segmentID).Item(0)

            ' The first candidate whose contains test accepts the point becomes the parent, and
            ' the search stops there.
            For Each clsT As clsTopRing In pListTemp
                Dim bTrue As Boolean = clsT.contains(pointTemp, _segDict)
                If bTrue Then
                    retR = clsT
                    retR.innerRingList.Add(innerRing)
                    Exit For
                End If
            Next

            Return retR

        Catch ex As Exception

            ' On an exception, such as a missing segment ID, the ring is left unattached.
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Sets rngStep1 to the count and rngStep2 to the interval between progress updates, one tenth
    ''' of the count's largest power of ten. Example: 5000 gives Log10 3.69, so step2 = 10^2 = 100.
    ''' </summary>
    Friend Sub ComputeProgressSteps(ByRef lngFeatCount As Integer, ByRef rngStep1 As Integer, ByRef rngStep2 As Integer)

        rngStep1 = lngFeatCount

        ' A count of 0 gives Log10 = negative infinity, which falls into the else branch below.
        Dim lngStepBase As Double = Math.Floor(Math.Log10(lngFeatCount))

        ' Counts below 100 have a base of 1 or less, so step2 is 1 and every item updates the
        ' form.
        If lngStepBase > 1 Then

            rngStep2 = CInt(Math.Pow(10, lngStepBase - 1))

        Else
            rngStep2 = 1
        End If

    End Sub

#End Region

#Region "Nested Classes"

    ''' <summary>
    ''' Orders half-edges by ascending segAngle in degrees, which gives the counterclockwise order
    ''' used in constructPolygons.
    ''' </summary>
    Friend Class EdgeAngleComparer
        Implements IComparer(Of clsTopEdge)

        Public Function Compare(ByVal e1 As clsTopEdge, ByVal e2 As clsTopEdge) As Int32 Implements System.Collections.Generic.IComparer(Of clsTopEdge).Compare

            Dim retVal As Int32

            ' Equal angles return 0, so List.Sort may leave such edges in any order.
            If e1.segAngle = e2.segAngle Then
                retVal = 0
            ElseIf e1.segAngle < e2.segAngle Then
                retVal = -1
            Else
                retVal = 1
            End If

            Return retVal

        End Function

    End Class

#End Region

End Class

End Namespace
