Imports WindowsAppJwwPlanCHK

Namespace Global.ClassLibraryThings

    ''' <summary>
    ''' 2次元の幾何計算（線分の判定、交点、距離、角度、多角形の内外）
    ''' </summary>
    Public Module Calculation2D

        ''' <summary>境界（閉じた多角形）の辺。辺 k は (BoundX1,BoundY1)→(BoundX2,BoundY2)</summary>
        Public BoundX1() As Double
        ''' <summary>
        ''' All four arrays share one length, and every loop here indexes them together up to
        ''' UBound(BoundX1).
        ''' </summary>
        Public BoundY1() As Double
        Public BoundX2() As Double
        Public BoundY2() As Double

        ''' <summary>向き判定でのオフセット距離</summary>
        Public LengthDft As Double

        '同一点・線上とみなす許容値
        Private Const Tol As Double = 0.001

        ''' <summary>
        ''' 境界の辺配列を 0～n で確保し直す
        ''' </summary>
        Public Sub LineBoundary(n As Integer)
            ' ReDim without Preserve resets every edge to zero, so all n+1 edges must be filled
            ' again after each call.
            ReDim BoundX1(n)
            ReDim BoundY1(n)
            ReDim BoundX2(n)
            ReDim BoundY2(n)
        End Sub

        ''' <summary>
        ''' 点が境界の多角形の内側（辺上を含む）にあるか
        ''' </summary>
        Public Function JdgPntInPoly3(x As Double, y As Double) As Boolean
            Dim inside As Boolean = False
            ' Ray casting to the right: each edge that straddles the horizontal through y and
            ' meets it right of x flips inside. For the square (0,0),(10,0),(10,10),(0,10) and the
            ' point (5,5), only the edge at x=10 flips, giving True.
            For k = 0 To UBound(BoundX1)
                ' A point within Tol of any edge returns True at once, before the crossing count.
                If JdgLineSegPointL(x, y, BoundX1(k), BoundY1(k), BoundX2(k), BoundY2(k)) Then Return True
                ' Strict > on both ends counts a shared vertex once, and a horizontal edge never
                ' passes, so the division below never has a zero denominator.
                If (BoundY1(k) > y) <> (BoundY2(k) > y) Then
                    Dim cx As Double = BoundX1(k) + (y - BoundY1(k)) * (BoundX2(k) - BoundX1(k)) / (BoundY2(k) - BoundY1(k))
                    If cx > x Then inside = Not inside
                End If
            Next
            Return inside
        End Function

        ''' <summary>
        ''' 境界の多角形の向き。右側へずらして面積が減れば（内側が右なら）True
        ''' </summary>
        Public Function ChckLine() As Boolean
            ' Copies are handed over so that changes made through stChckLine do not reach the
            ' Bound arrays.
            stChckLine.X1 = CType(BoundX1.Clone(), Double())
            stChckLine.Y1 = CType(BoundY1.Clone(), Double())
            stChckLine.X2 = CType(BoundX2.Clone(), Double())
            stChckLine.Y2 = CType(BoundY2.Clone(), Double())
            Return ModelWork.ChckLine()
        End Function

        ''' <summary>
        ''' 2線分が同一直線上にあるか（離れていてもよい）
        ''' </summary>
        Public Function JdgLineHolizon(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                       x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            ' Both ends of the second segment must lie within Tol of the line through the first,
            ' so (0,0)-(10,0) and (20,0)-(30,0) give True.
            Return LineSegDst(x3, y3, x1, y1, x2, y2) < Tol And LineSegDst(x4, y4, x1, y1, x2, y2) < Tol
        End Function

        ''' <summary>
        ''' 2線分が同一直線上で重なるか接する（つなげられる）か
        ''' </summary>
        Public Function JdgLineIncruding(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                         x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            If Not JdgLineHolizon(x1, y1, x2, y2, x3, y3, x4, y4) Then Return False
            ' Any end of either segment lying on the other is enough, so end-to-end touching
            ' counts: (0,0)-(10,0) and (10,0)-(20,0) share (10,0).
            Return JdgLineSegPointL(x3, y3, x1, y1, x2, y2) Or JdgLineSegPointL(x4, y4, x1, y1, x2, y2) Or
                   JdgLineSegPointL(x1, y1, x3, y3, x4, y4) Or JdgLineSegPointL(x2, y2, x3, y3, x4, y4)
        End Function

        ''' <summary>
        ''' 2線分が同じ線の続き（同一直線上で重なるか接する）か
        ''' </summary>
        Public Function JdgLineIncruding2(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                          x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            Return JdgLineIncruding(x1, y1, x2, y2, x3, y3, x4, y4)
        End Function

        ''' <summary>
        ''' 2線分が交差するか（端点で接するだけ、重なるだけの場合は False）
        ''' </summary>
        Public Function JdgLineIntSec(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                      x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            Dim l1 As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            Dim l2 As Double = Math.Sqrt((x4 - x3) ^ 2 + (y4 - y3) ^ 2)
            ' A zero-length segment crosses nothing; without this check the divisions below would
            ' divide by zero.
            If l1 = 0 Or l2 = 0 Then Return False
            ' Dividing Side by the length turns it into a signed distance, so Tol below compares
            ' distances.
            Dim d1 As Double = Side(x3, y3, x4, y4, x1, y1) / l2
            Dim d2 As Double = Side(x3, y3, x4, y4, x2, y2) / l2
            Dim d3 As Double = Side(x1, y1, x2, y2, x3, y3) / l1
            Dim d4 As Double = Side(x1, y1, x2, y2, x4, y4) / l1
            ' Each segment's ends must lie on opposite sides of the other's line by more than Tol.
            ' For (0,0)-(10,10) and (0,10)-(10,0), all four distances are about ±7.07, giving
            ' True.
            Return ((d1 > Tol And d2 < -Tol) Or (d1 < -Tol And d2 > Tol)) And
                   ((d3 > Tol And d4 < -Tol) Or (d3 < -Tol And d4 > Tol))
        End Function

        ''' <summary>
        ''' ハッチ線（線分1）が外形の辺（線分2）を横切るか。辺の終点上の交点は数えず、
        ''' 頂点を通る線は一度だけ数える
        ''' </summary>
        Public Function JdgLineIntSecS(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                       x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            Dim d3 As Double = Side(x1, y1, x2, y2, x3, y3)
            Dim d4 As Double = Side(x1, y1, x2, y2, x4, y4)
            ' Zero counts with the negative side, so an edge end exactly on the hatch line belongs
            ' to one side only. When the line crosses through a vertex, just one of its two edges
            ' counts.
            If (d3 > 0) = (d4 > 0) Then Return False
            ' A product of zero accepts a hatch segment that ends exactly on the edge's line.
            Return Side(x3, y3, x4, y4, x1, y1) * Side(x3, y3, x4, y4, x2, y2) <= 0
        End Function

        ''' <summary>
        ''' 2線分の交点（X, Y）
        ''' </summary>
        Public Function LineIntSec(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                   x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Double()
            ' The lines are extended, so the returned point may lie outside either segment.
            Return LineIntSecL(x1, y1, x2, y2, x3, y3, x4, y4)
        End Function

        ''' <summary>
        ''' 2直線の交点（X, Y）。平行なら線1の終点
        ''' </summary>
        Public Function LineIntSecL(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                    x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Double()
            Dim den As Double = (x2 - x1) * (y4 - y3) - (y2 - y1) * (x4 - x3)
            ' den is the cross product of the two directions. Near zero means the lines are
            ' parallel or a segment has zero length.
            If Math.Abs(den) < 0.000000001 Then Return {x2, y2}
            Dim t As Double = ((x3 - x1) * (y4 - y3) - (y3 - y1) * (x4 - x3)) / den
            Return {x1 + t * (x2 - x1), y1 + t * (y2 - y1)}
        End Function

        ''' <summary>
        ''' 線分を進行方向の右へ dist 平行移動した始点X,Y、終点X,Y
        ''' </summary>
        Public Function VecParaMoveRight(x1 As Double, y1 As Double, x2 As Double, y2 As Double, dist As Double) As Double()
            Dim len As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            ' (y2-y1, -(x2-x1)) is the direction turned 90 degrees clockwise. (0,0)-(10,0) with
            ' dist 2 gives (0,-2)-(10,-2), and a negative dist moves the segment left.
            Dim nx As Double = (y2 - y1) / len * dist
            Dim ny As Double = -(x2 - x1) / len * dist
            Return {x1 + nx, y1 + ny, x2 + nx, y2 + ny}
        End Function

        ''' <summary>
        ''' 点が線分上（端点を含む）にあるか
        ''' </summary>
        Public Function JdgLineSegPointL(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Boolean
            Dim len2 As Double = (x2 - x1) ^ 2 + (y2 - y1) ^ 2
            If len2 = 0 Then Return Math.Abs(px - x1) < Tol And Math.Abs(py - y1) < Tol
            Dim t As Double = ((px - x1) * (x2 - x1) + (py - y1) * (y2 - y1)) / len2
            ' The end margin on t is Tol divided by the length, so ends are accepted within a
            ' distance of Tol rather than a fixed fraction.
            Dim tl As Double = Tol / Math.Sqrt(len2)
            ' The distance test is also needed, because t alone only bounds where the point
            ' projects along the segment.
            Return t >= -tl And t <= 1 + tl And LineSegDst(px, py, x1, y1, x2, y2) < Tol
        End Function

        ''' <summary>
        ''' 点が線分上（端点を含む）にあるか
        ''' </summary>
        Public Function JdgLineSegPointN(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Boolean
            Return JdgLineSegPointL(px, py, x1, y1, x2, y2)
        End Function

        ''' <summary>
        ''' 2線分が平行か（向きは問わない）
        ''' </summary>
        Public Function JdgParallelL(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                     x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            Dim l1 As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            Dim l2 As Double = Math.Sqrt((x4 - x3) ^ 2 + (y4 - y3) ^ 2)
            ' The cross product equals l1 times l2 times the sine of the angle, so this tests a
            ' sine below 0.00001 whatever the lengths. A zero-length segment gives False.
            Return Math.Abs((x2 - x1) * (y4 - y3) - (y2 - y1) * (x4 - x3)) < 0.00001 * l1 * l2
        End Function

        ''' <summary>
        ''' 点から線分を通る直線までの垂直距離
        ''' </summary>
        Public Function LineSegDst(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
            Dim len As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            ' A zero-length segment falls back to the distance to its single point.
            If len = 0 Then Return Math.Sqrt((px - x1) ^ 2 + (py - y1) ^ 2)
            ' The distance is measured to the extended line, so (20,3) against (0,0)-(10,0) gives
            ' 3 even though the point lies past the end.
            Return Math.Abs(Side(x1, y1, x2, y2, px, py)) / len
        End Function

        ''' <summary>
        ''' 点から線分を通る直線へ下ろした垂線の足
        ''' </summary>
        Public Function NormalPntToSegLineC(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Hairetsu.POINT
            Dim foot As Hairetsu.POINT
            Dim len2 As Double = (x2 - x1) ^ 2 + (y2 - y1) ^ 2
            ' t is not clamped, so the foot may fall beyond either end. A zero length gives
            ' (x1,y1).
            Dim t As Double = If(len2 = 0, 0, ((px - x1) * (x2 - x1) + (py - y1) * (y2 - y1)) / len2)
            foot.ptX = x1 + t * (x2 - x1)
            foot.ptY = y1 + t * (y2 - y1)
            Return foot
        End Function

        ''' <summary>
        ''' 線分1から線分2への角度（ラジアン、符号付き）
        ''' </summary>
        Public Function SegAngle(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                 x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Double
            ' The result is not normalised: the difference of two Atan2 values lies between -2π
            ' and 2π. For example, going from 170 degrees to -170 degrees gives -340 degrees in
            ' radians rather than 20.
            Return Math.Atan2(y4 - y3, x4 - x3) - Math.Atan2(y2 - y1, x2 - x1)
        End Function

        Public Function RadToDeg(rad As Double) As Double
            Return rad * 180 / Math.PI
        End Function

        Public Function DegToRad(deg As Double) As Double
            Return deg * Math.PI / 180
        End Function

        '点 (px,py) が直線 (x1,y1)→(x2,y2) の左なら正、右なら負（外積）
        Private Function Side(x1 As Double, y1 As Double, x2 As Double, y2 As Double, px As Double, py As Double) As Double
            ' For (0,0)-(10,0) and the point (5,2), this gives 20. Divided by the segment length
            ' it becomes the distance 2 that LineSegDst uses.
            Return (x2 - x1) * (py - y1) - (y2 - y1) * (px - x1)
        End Function

    End Module

End Namespace
