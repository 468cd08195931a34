Imports ClassLibraryThings

' ParaLineMake・SolidMake・HatchMake が使う幾何判定
Public Class Calculation2DTests

    ''' <summary>
    ''' Separates touching and overlapping collinear segments, collinear segments with a gap,
    ''' junctions, and parallel lines.
    ''' </summary>
    <Fact>
    Public Sub CollinearPiecesMergeButAJunctionDoesNot()
        ' 重なる・接する同一直線上の線はつながる
        Assert.True(Calculation2D.JdgLineIncruding(0, 0, 5, 0, 3, 0, 9, 0))
        ' The two segments share only the point (5,0) and lie on the same line, which
        ' JdgLineIncruding2 accepts.
        Assert.True(Calculation2D.JdgLineIncruding2(0, 0, 5, 0, 5, 0, 9, 0))
        ' 隙間があると JdgLineIncruding は不可、JdgLineHolizon は同一直線として可
        Assert.False(Calculation2D.JdgLineIncruding(0, 0, 100, 0, 120, 0, 300, 0))
        Assert.True(Calculation2D.JdgLineHolizon(0, 0, 100, 0, 120, 0, 300, 0))
        ' 端点で接する直交線（T・L 接合）はつながらない
        Assert.False(Calculation2D.JdgLineIncruding2(0, 0, 5, 0, 5, 0, 5, 5))
        Assert.False(Calculation2D.JdgLineHolizon(0, 0, 5, 0, 5, 0, 5, 5))
        ' 平行でも別の直線ならつながらない
        Assert.False(Calculation2D.JdgLineIncruding(0, 0, 5, 0, 0, 1, 5, 1))
    End Sub

    <Fact>
    Public Sub SegmentsThatCrossDifferFromSegmentsThatOnlyTouch()
        ' The diagonals of a 10 by 10 square cross at (5,5).
        Assert.True(Calculation2D.JdgLineIntSec(0, 0, 10, 10, 0, 10, 10, 0))
        ' 端点を共有するだけ
        Assert.False(Calculation2D.JdgLineIntSec(0, 0, 10, 0, 10, 0, 10, 10))
        ' 端点が相手の途中に乗るだけ
        Assert.False(Calculation2D.JdgLineIntSec(5, 0, 5, 10, 0, 0, 10, 0))
        ' 延長上で交わるが線分同士は離れている
        Assert.False(Calculation2D.JdgLineIntSec(0, 0, 1, 1, 0, 10, 10, 0))
        ' ハッチ線が頂点を通るとき、連続する2辺のうち1辺だけが交差になる
        Dim a = Calculation2D.JdgLineIntSecS(-10, 5, 30, 5, 10, 0, 10, 5)
        ' The line y=5 passes the vertex (10,5) shared by both edges; Xor requires exactly one
        ' edge to count, so the vertex is not counted twice.
        Dim b = Calculation2D.JdgLineIntSecS(-10, 5, 30, 5, 10, 5, 10, 10)
        Assert.True(a Xor b)
        ' The result is {x, y}: y=5 meets x=20 at (20, 5).
        Dim p = Calculation2D.LineIntSec(-10, 5, 30, 5, 20, 0, 20, 10)
        Assert.Equal({20.0, 5.0}, p)
    End Sub

    <Fact>
    Public Sub PointInsideOutsideAndOnTheEdgeOfAPolygon()
        ' Unit square corners (0,0), (100,0), (100,100), (0,100).
        LoadBoundary({0, 100, 100, 0}, {0, 0, 100, 100})
        Assert.True(Calculation2D.JdgPntInPoly3(50, 50))
        Assert.False(Calculation2D.JdgPntInPoly3(150, 50))
        ' (-1,100) lies on the extension of the top edge, outside the square.
        Assert.False(Calculation2D.JdgPntInPoly3(-1, 100))
        ' A point on the right edge counts as inside.
        Assert.True(Calculation2D.JdgPntInPoly3(100, 30))
        ' 凹多角形のくぼみは外側
        LoadBoundary({0, 100, 100, 50, 0}, {0, 0, 100, 50, 100})
        Assert.False(Calculation2D.JdgPntInPoly3(50, 90))
        Assert.True(Calculation2D.JdgPntInPoly3(50, 20))
    End Sub

    <Fact>
    Public Sub DistanceToALineAndTheFootOfThePerpendicular()
        ' 線分の外側でも直線までの垂直距離
        Assert.Equal(150.0, Calculation2D.LineSegDst(5000, 150, 0, 0, 1000, 0), 6)
        ' The foot (1500,0) lies beyond the end (1000,0), so the segment test rejects it, while
        ' the endpoint itself is accepted.
        Dim foot = Calculation2D.NormalPntToSegLineC(1500, 150, 0, 0, 1000, 0)
        Assert.Equal(1500.0, foot.ptX, 6)
        Assert.Equal(0.0, foot.ptY, 6)
        Assert.False(Calculation2D.JdgLineSegPointL(foot.ptX, foot.ptY, 0, 0, 1000, 0))
        Assert.True(Calculation2D.JdgLineSegPointN(1000, 0, 0, 0, 1000, 0))
    End Sub

    <Fact>
    Public Sub OffsetToTheRightOfTheDirection()
        ' Right of the +x direction is -y, and right of +y is +x; both lines move 100.
        Assert.Equal({0.0, -100.0, 10.0, -100.0}, Calculation2D.VecParaMoveRight(0, 0, 10, 0, 100!))
        Assert.Equal({100.0, 0.0, 100.0, 10.0}, Calculation2D.VecParaMoveRight(0, 0, 0, 10, 100!))
    End Sub

    <Fact>
    Public Sub FoldedAngleBetweenTwoSegments()
        ' 178°は 2°、逆向きの直交は 90°（ParaLineMake の折り返し）
        Assert.Equal(2.0, Folded(0, 0, 10, 0, 0, 0, -10, Math.Tan(Calculation2D.DegToRad(2)) * 10), 6)
        Assert.Equal(90.0, Folded(0, 0, 10, 0, 0, 0, 0, -10), 6)
        ' Opposite directions still count as parallel; a slope of 1/10 does not.
        Assert.True(Calculation2D.JdgParallelL(0, 0, 10, 0, 20, 5, 0, 5))
        Assert.False(Calculation2D.JdgParallelL(0, 0, 10, 0, 0, 5, 10, 6))
    End Sub

    <Fact>
    Public Sub ChckLineTellsTheOrientationOfASquare()
        ' 時計回り（内側が右）は True、反時計回りは False
        LoadBoundary({0, 0, 1000, 1000}, {0, 1000, 1000, 0})
        Assert.True(Calculation2D.ChckLine())
        LoadBoundary({0, 1000, 1000, 0}, {0, 0, 1000, 1000})
        Assert.False(Calculation2D.ChckLine())
        ' 幅 150 の壁：最後の辺は最初の辺とつなぐ
        LoadBoundary({0, 0, 150, 150}, {0, 4000, 4000, 0})
        Assert.True(Calculation2D.ChckLine())
    End Sub

    Private Shared Function Folded(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                   x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Double
        ' The angle is folded into 0–90: 178 gives 2, and 270 gives 90.
        Dim a As Double = Calculation2D.RadToDeg(Math.Abs(Calculation2D.SegAngle(x1, y1, x2, y2, x3, y3, x4, y4)))
        If a > 180 Then a = 360 - a
        If a > 90 Then a = 180 - a
        Return a
    End Function

    '閉じた多角形を境界に読み込む（ParaLineMake と同じ手順）
    Friend Shared Sub LoadBoundary(xs As Double(), ys As Double())
        ' Edge c runs from vertex c to vertex c+1, and Mod wraps the last edge back to vertex 0,
        ' so four vertices give four closed edges.
        Dim n = xs.Length - 1
        Calculation2D.LineBoundary(n)
        For c = 0 To n
            Calculation2D.BoundX1(c) = xs(c)
            Calculation2D.BoundY1(c) = ys(c)
            Calculation2D.BoundX2(c) = xs((c + 1) Mod xs.Length)
            Calculation2D.BoundY2(c) = ys((c + 1) Mod xs.Length)
        Next
    End Sub

End Class
