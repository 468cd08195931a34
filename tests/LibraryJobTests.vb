Imports WindowsAppJwwPlanCHK

' 002 の仕事を 001 の Form1 と同じ順に呼ぶ（ダイアログが決める値はテストが入れる）
Public Class LibraryJobTests

    ''' <summary>
    ''' A single TextWork is shared by every step of a test, so the state that TextIn reads stays
    ''' available to the later HatchSolidOut, TextOutTest and TextOutAll calls.
    ''' </summary>
    Private ReadOnly tw As New TextWork

    ''' <summary>
    ''' xUnit runs the constructor before each test. Hairetsu's settings are reached through the
    ''' type, so they persist between tests; resetting layer, colour, line type, fill colour and the
    ''' nesting flag here keeps one test's choices out of the next.
    ''' </summary>
    Public Sub New()
        Jw.Reset()
        Hairetsu.sCngLayerG = "0" : Hairetsu.sCngLayerY = "0"
        Hairetsu.iCngLnClr = 1 : Hairetsu.iCngLnTyp = 1
        Hairetsu.LineClrFlg = False : Hairetsu.ClrStr = "255" : Hairetsu.IrkFlg = False
    End Sub

    ''' <summary>
    ''' Reads the prepared file with all five TextIn switches off, then returns the number of kinds
    ''' that DetectKinds finds. Ireko and CrtAng let a test ask for nested outlines or an angle
    ''' tolerance.
    ''' </summary>
    Private Function Detect(name As String, Optional Ireko As Boolean = False, Optional CrtAng As Single = 0) As Integer
        Jw.Prepare(name)
        tw.TextIn(False, False, False, False, False)
        Dim lw = Jw.NewLineWork()
        lw.Ireko = Ireko
        Return Jw.DetectKinds(lw, CrtAng)
    End Function

    <Fact>
    Public Sub HatchWritesLinesInsideTheWallAtTheSetAngleAndPitches()
        Assert.Equal(1, Detect("WALL.TXT"))
        Hairetsu.LnAngl = 45 : Hairetsu.GrpPtch = 100 : Hairetsu.LnPtch = 20 : Hairetsu.HtchType = 2
        Jw.NewLineWork().HatchMake()
        ' AreaFlg = 1 makes the output start with the outline's four sides, so the hatch lines
        ' begin at segment index 4.
        tw.AreaFlg = 1
        tw.HtchSolidOut(1)
        Dim out = Jw.Output()
        Assert.Equal({"cn0", "hs 100 100 100 100 100 100 100 100 100 100 100 100 100 100 100 1", "lg0", "ly0", "lc1", "lt1"}, out.Take(6))
        Assert.Equal("#", out.Last())
        Dim segs = Jw.Segments(out)
        ' 外形の4辺、続いてハッチ線
        Assert.Equal({1000.0, 1000, 5000, 1000}, segs(0))
        Dim hatch = segs.Skip(4).ToArray()
        Assert.True(hatch.Length > 40)
        For Each h In hatch
            ' Equal dx and dy, to 6 places, means every hatch line runs at 45°.
            Assert.Equal(h(2) - h(0), h(3) - h(1), 6)
            ' Every end must stay inside the 4000 × 150 wall at x 1000–5000, y 1000–1150, allowing
            ' 0.001 for rounding.
            Assert.InRange(h(0), 1000 - 0.001, 5000.001) : Assert.InRange(h(2), 1000 - 0.001, 5000.001)
            Assert.InRange(h(1), 1000 - 0.001, 1150.001) : Assert.InRange(h(3), 1000 - 0.001, 1150.001)
        Next
        ' 1組2本：直線の間隔は 20、80、20、… （組ピッチ 100）
        Dim c = hatch.Select(Function(h) Math.Round((h(1) - h(0)) / Math.Sqrt(2), 3)).Distinct().OrderBy(Function(v) v).ToArray()
        For i = 1 To c.Length - 1
            ' The odd gaps equal the line pitch of 20, and the even gaps are the rest of the group
            ' pitch: 100 − 20 = 80.
            Assert.Equal(If(i Mod 2 = 1, 20.0, 80.0), Math.Abs(c(i) - c(i - 1)), 3)
        Next
    End Sub

    <Fact>
    Public Sub FillWritesTrianglesThatCoverTheOutline()
        Assert.Equal(1, Detect("WALL.TXT"))
        tw.AreaFlg = 0
        tw.HtchSolidOut(2)
        Dim out = Jw.Output()
        ' Because LineClrFlg is False, the fill colour line is built from ClrStr "255", which the
        ' constructor set.
        Assert.Equal({"lg0", "ly0", "lc1", "lt1", "lc10 255"}, out.Skip(2).Take(5))
        ' The triangles' areas must add up to the wall rectangle exactly: 4000 × 150 = 600000.
        Assert.Equal(4000.0 * 150, Jw.SolidArea(out), 3)
        ' 線色番号で塗る場合（Form3 の "lcN"）
        Assert.Equal(1, Detect("WALL.TXT"))
        Hairetsu.LineClrFlg = True : Hairetsu.iLnClr = 5
        tw.HtchSolidOut(2)
        ' Index 6 is the slot that held "lc10 255" above, and it now holds the numbered colour.
        Assert.Equal("lc5", Jw.Output()(6))
    End Sub

    <Fact>
    Public Sub NestedFillCoversTheRingAndNotTheHole()
        ' Registers an OK reply for the notice dialog so that the nested run cannot block the test
        ' on it.
        Jw.Answer("通知", Sub(f) Jw.Click(f, "OK"))
        Assert.Equal(1, Detect("RING.TXT", Ireko:=True))
        Assert.True(Hairetsu.IrkFlg)
        tw.HtchSolidOut(2)
        Dim out = Jw.Output()
        ' Outer area 12,000,000 minus hole area 9,990,000 gives a ring of 2,010,000.
        Assert.Equal(4000.0 * 3000 - 3700.0 * 2700, Jw.SolidArea(out), 3)
        For Each t In Jw.Solids(out)
            Dim cx = (t(0) + t(2) + t(4)) / 3, cy = (t(1) + t(3) + t(5)) / 3
            ' A triangle whose centroid lies strictly inside the hole would mean the hole had been
            ' filled.
            Assert.False(cx > 1150 And cx < 4850 And cy > 1150 And cy < 3850)
        Next
        ' TextOutTest は入れ子の内側の外形を X に 10000 ずらして書く
        tw.TextOutTest(False)
        ' Only the inner outline is written: four sides, one of them starting at the shifted
        ' corner (11150, 1150).
        Dim segs = Jw.Segments(Jw.Output())
        Assert.Equal(4, segs.Length)
        Assert.Contains(segs, Function(s) s(0) = 11150 And s(1) = 1150)
    End Sub

    '外形を一つ置いて塗り潰す
    Private Sub FillOutline(ParamArray xy As Double())
        Jw.Prepare("WALL.TXT")
        tw.TextIn(False, False, False, False, False)
        ' Index n repeats point 0 through i Mod n, which closes the outline. For example, 8 pairs
        ' fill slots 0–8, and slot 8 gets (xy(0), xy(1)).
        Dim n = xy.Length \ 2
        ReDim Hairetsu.stPolylineRng(0, n)
        For i = 0 To n
            Hairetsu.stPolylineRng(0, i).ptX = xy(2 * (i Mod n))
            Hairetsu.stPolylineRng(0, i).ptY = xy(2 * (i Mod n) + 1)
        Next
        tw.AreaFlg = 0
        tw.HtchSolidOut(2)
    End Sub

    <Fact>
    Public Sub FillRetriesInRandomOrderAndAsksWhenThatFails()
        Dim asked = False
        ' Two replies are registered for the notice title. The first just clicks OK; the second
        ' sets asked and clicks Yes.
        Dim answer = Sub()
                         Jw.Answer("通知", Sub(d) Jw.Click(d, "OK"))
                         Jw.Answer("通知", Sub(d)
                                             asked = True
                                             Jw.Click(d, "Yes")
                                         End Sub)
                     End Sub
        ' 最初の順では途中で分けられない外形：元の外形から順を変えて分け直す
        answer()
        FillOutline(8000, 5000, 7000, 4000, 6000, 2000, 4000, 3000, 4000, 5000, 3000, 6000, 5000, 6000, 6000, 6000)
        Assert.False(asked)
        ' The shoelace formula on these eight points gives 11,000,000, so the retried split still
        ' covers the whole outline.
        Assert.Equal(11000000.0, Jw.SolidArea(Jw.Output()), 3)
        ' どの順でも分けられなければ、続けるかを尋ねる
        Jw.Reset()
        answer()
        FillOutline(7000, 4000, 6000, 5000, 6000, 6000, 5000, 5000, 4000, 5000, 3000, 3000, 5000, 4000)
        Assert.True(asked)
    End Sub

    <Fact>
    Public Sub ParaLineMakeWithZeroTracesOnlyTheChosenKind()
        Assert.Equal(2, Detect("EXAMPLE.TXT"))
        Dim n As Integer
        Dim lw = Jw.NewLineWork()
        Hairetsu.iCngLnClr = 1
        ' n is passed by reference and comes back as the number of outlines traced for line colour
        ' 1.
        lw.ParaLineMake(0, True, 0, n)
        Assert.Equal(1, n)
        ' The traced outline lies on the wall's y of 1000, and row 1 stays at 0 because only one
        ' outline was traced.
        Assert.Equal(1000.0, Hairetsu.stPolylineRng(0, 0).ptY)
        Assert.Equal(0.0, Hairetsu.stPolylineRng(1, 0).ptX)
        Hairetsu.iCngLnClr = 3
        lw.ParaLineMake(0, True, 0, n)
        Assert.Equal(0, n)
    End Sub

    <Fact>
    Public Sub JunctionLinesAreNotMergedInLaterPasses()
        ' 4本が1点で交わる。lc2 の線があるので2回目の結合が走る
        Jw.Prepare("CROSS.TXT")
        tw.TextIn(False, False, False, False, False)
        Jw.NewLineWork().ParaLineMake(1, True, 0, 0)
        ' An upper bound of 3 means four entries remain, one for each line meeting at the
        ' junction.
        Assert.Equal(3, UBound(Hairetsu.stEnterLineCnct))
    End Sub

    <Fact>
    Public Sub AWallWithAMiddleLineFormsTwoPairs()
        Assert.Equal(1, Detect("MID.TXT"))
        ' An upper bound of 7 leaves eight entries.
        Assert.Equal(7, UBound(Hairetsu.stPreLine))
    End Sub

    <Fact>
    Public Sub CrtAngPairsLinesThatMeetAtASmallAngle()
        ' Without an angle tolerance the taper pairs nothing; with CrtAng 5 it yields one kind.
        Assert.Equal(0, Detect("TAPER.TXT"))
        Assert.Equal(1, Detect("TAPER.TXT", CrtAng:=5))
    End Sub

    <Fact>
    Public Sub WidthLimitsDecideWhichPairsCount()
        Jw.Prepare("WALL.TXT")
        tw.TextIn(False, False, False, False, False)
        Dim lw = Jw.NewLineWork()
        lw.MaxColumnWidth = 100
        ' The wall is 150 wide (y 1000–1150). It is not counted under MaxColumnWidth 100, nor
        ' under MinWallWdth 200, which exceeds 150. It is counted once the minimum drops to 50.
        Assert.Equal(0, Jw.DetectKinds(lw))
        lw.MaxColumnWidth = 3000 : lw.MinWallWdth = 200
        Assert.Equal(0, Jw.DetectKinds(lw))
        lw.MinWallWdth = 50
        Assert.Equal(1, Jw.DetectKinds(lw))
    End Sub

    <Fact>
    Public Sub RoundTripWritesEveryElementBack()
        ' ALL.TXT は最後の ch 行の後に4項目の cn 行を持つ
        Jw.Prepare("ALL.TXT")
        ' All five switches on reads every element type, so that TextOutAll can write each of them
        ' back.
        tw.TextIn(True, True, True, True, True)
        Hairetsu.iCngTxtType = 0
        tw.TextOprtn()
        ' TextOprtn with type 0 loads that text type's width, height and spacing: 2, 12 and 22.
        Assert.Equal({2.0!, 12.0!, 22.0!}, {Hairetsu.siTxtTypeW, Hairetsu.siTxtTypeH, Hairetsu.siTxtTypeD})
        tw.TextOutAll(False)
        Dim out = Jw.Output()
        Assert.Equal("cn0", out(0))
        Assert.Equal("#", out.Last())
        ' 点：lg/ly/pn と、X を 1000 / 縮尺（グループ1 は 1/50）ずらした座標
        Dim i = Array.IndexOf(out, "pt 50100 200")
        Assert.Equal({"lg1", "ly2", "pn3"}, out.Skip(i - 3).Take(3))
        Assert.Contains("51000 1000 52000 1000", out)
        ' ポリラインは最後の線の後で閉じる
        Assert.Equal("#", out(Array.IndexOf(out, "54000 3000 54000 4000") + 1))
        Assert.Contains("lc3", out) : Assert.Contains("lt2", out)
        ' Counting each line confirms that the circle, text and solid are each written exactly
        ' once.
        Assert.Equal(1, out.Count(Function(s) s.StartsWith("ci 55000 5000 100")))
        Assert.Equal(1, out.Count(Function(s) s.StartsWith("ch 50100 100 1 0") And s.EndsWith("ABC")))
        Assert.Equal(1, out.Count(Function(s) s.StartsWith("sl 50010 10 50020 10 50020 20")))
        Assert.Contains("lc10 255", out)
    End Sub

End Class
