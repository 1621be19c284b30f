Namespace CytaRen
    ''' <summary>
    ''' Plane geometry on the topology points of clsTopology and clsTopRing: the turn of three points
    ''' and the expansion of a circular arc into points along it.
    ''' </summary>
    Friend Module Algorithms

        ''' <summary>
        ''' The largest angle, in radians, between two neighbouring points that addArcPoints puts on
        ''' an arc (5 degrees).
        ''' </summary>
        Private Const ArcStep As Double = Math.PI / 36

        ''' <summary>
        ''' The turn at p2 on the way p1, p2, p3: 1 for a left (counter-clockwise) turn, -1 for a
        ''' right (clockwise) turn and 0 when the three points lie on one line. At the topmost vertex
        ''' of a ring this is the winding of the whole ring, so a clockwise ring gives -1. Example:
        ''' (0,0), (5,10), (10,0) gives -1.
        ''' </summary>
        Friend Function orientation(ByVal p1 As clsTopPnt, ByVal p2 As clsTopPnt, ByVal p3 As clsTopPnt) As Integer
            Dim dCross As Double = (p2.x - p1.x) * (p3.y - p2.y) - (p2.y - p1.y) * (p3.x - p2.x)
            If dCross > 0 Then Return 1
            If dCross < 0 Then Return -1
            Return 0
        End Function

        ''' <summary>
        ''' Adds to pntList the points of the circular arc whose centre is arcPnt and whose ends are
        ''' pFrom (the point stored before the centre) and pTo (the point stored after it), in walking
        ''' order, at most ArcStep apart. The arc runs counter-clockwise from pFrom to pTo when
        ''' arcPnt.pType is 1 and clockwise for any other type; bForward False walks it from pTo back
        ''' to pFrom, which turns the other way. Neither end is added: the walk adds the start before
        ''' the centre and the end after it. Equal ends give a full circle.
        ''' </summary>
        Friend Sub addArcPoints(ByVal pntList As List(Of clsTopPnt), ByVal arcPnt As clsTopPnt, ByVal pFrom As clsTopPnt, _
                                ByVal pTo As clsTopPnt, ByVal bForward As Boolean)
            Dim pStart As clsTopPnt
            Dim pEnd As clsTopPnt
            Dim bCCW As Boolean = (arcPnt.pType = 1)

            If bForward Then
                pStart = pFrom
                pEnd = pTo
            Else
                pStart = pTo
                pEnd = pFrom
                bCCW = Not bCCW
            End If

            Dim dRadius As Double = Math.Sqrt((pStart.x - arcPnt.x) ^ 2 + (pStart.y - arcPnt.y) ^ 2)
            If dRadius = 0 Then Exit Sub

            Dim dA0 As Double = Math.Atan2(pStart.y - arcPnt.y, pStart.x - arcPnt.x)
            Dim dA1 As Double = Math.Atan2(pEnd.y - arcPnt.y, pEnd.x - arcPnt.x)
            ' The sweep is taken in (0, 2 pi] in the direction of travel, so equal ends give a whole
            ' turn.
            Dim dSweep As Double
            If bCCW Then
                dSweep = dA1 - dA0
            Else
                dSweep = dA0 - dA1
            End If
            Do While dSweep <= 0
                dSweep += 2 * Math.PI
            Loop
            Do While dSweep > 2 * Math.PI
                dSweep -= 2 * Math.PI
            Loop

            Dim iSteps As Integer = CInt(Math.Ceiling(dSweep / ArcStep))
            If iSteps < 2 Then iSteps = 2
            Dim dStep As Double = dSweep / iSteps
            If Not bCCW Then dStep = -dStep

            For i As Integer = 1 To iSteps - 1
                Dim dA As Double = dA0 + i * dStep
                pntList.Add(New clsTopPnt(arcPnt.x + dRadius * Math.Cos(dA), arcPnt.y + dRadius * Math.Sin(dA), 0))
            Next
        End Sub

    End Module
End Namespace
