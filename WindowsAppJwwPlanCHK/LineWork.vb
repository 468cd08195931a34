' Turns the shared stEnterLine segments into paired wall outlines, traces those outlines into
' closed regions, and lays hatch lines across the regions. ParaLineMake is the entry point and
' runs in stages, each reading the array the previous stage wrote. It merges line pieces that
' MyCal's overlap and gap tests accept, pairs each line with a near-parallel partner at wall
' spacing, and adds end caps. It then removes duplicate segments, walks the rest into closed point
' rows in stPolylineRng, and copies them in a fixed direction into stPolylineRngIrk; when Ireko is
' set, it hands the first region that encloses others to ModelWork. HatchMake reads stPolylineRng,
' so it needs ParaLineMake to have run; it sets BaseLine and calls EachSepMake1 or EachSepMake2,
' which call HtchSepMake to cut each hatch line against the region edges, and every method treats
' the first (0,0) point of a row as its end.
Imports ClassLibraryThings

''' <summary>
''' Holds the wall-width limits and the Ireko switch used by the methods below. Most inputs and
''' outputs live in shared arrays and settings such as stEnterLine, stPolylineRng, LnAngl and
''' HtchType, so an instance carries no geometry of its own and the methods pass results to each
''' other only through that shared state.
''' </summary>
Public Class LineWork
    ''' <summary>
    ''' Upper limit for a wall's thickness. A pair spaced farther apart than this plus BumpVal gets
    ''' no end caps. In the fallback partner search, a line shorter than this is paired even when
    ''' neither of its ends maps onto the partner.
    ''' </summary>
    Public Property MaxWallWdth As Single

    ''' <summary>
    ''' Upper limit of the spacing accepted when pairing two lines, applied with a 0.0001 tolerance.
    ''' It can exceed MaxWallWdth, so a pair can be accepted as a wall and still be too deep for end
    ''' caps.
    ''' </summary>
    Public Property MaxColumnWidth As Single

    ''' <summary>
    ''' Lower limit of pair spacing. In the merge passes it is also the largest gap between two
    ''' lined-up pieces that still lets them join into one line, and in WlineCHK it is the lower
    ''' bound of the accepted edge spacing.
    ''' </summary>
    Public Property MinWallWdth As Single

    ''' <summary>
    ''' When True, ParaLineMake also looks for a region that fully encloses other regions. For the
    ''' first such region it fills stPolylineOt and stPolylineIn and runs the ModelWork retry loop.
    ''' When False, the method ends after orienting the regions.
    ''' </summary>
    Public Property Ireko As Boolean

    ''' <summary>
    ''' Runs the whole pipeline from input lines to closed regions. iLcNum picks the layer to keep,
    ''' with 0 meaning the current iCngLnClr. bWallMake decides whether stWall records are filled or
    ''' only stPreLine. CrtAng is the angle in degrees below which two lines count as parallel, and
    ''' a positive value also widens the end-cap tolerance. iRgnNum receives the number of closed
    ''' regions traced, or 0 when the layer is not in LcLst.
    ''' </summary>
    Public Sub ParaLineMake(iLcNum As Integer, bWallMake As Boolean, CrtAng As Single, ByRef iRgnNum As Integer)
        Dim StX1 As Double, StY1 As Double, EnX1 As Double, EnY1 As Double
        Dim StX2 As Double, StY2 As Double, EnX2 As Double, EnY2 As Double
        Dim StX3 As Double, StY3 As Double, EnX3 As Double, EnY3 As Double
        Dim DBData(5) As Double
        Dim Depth As Double, TmpDepth As Double
        Dim Max As Double
        Dim LNum1 As Integer, LNum2 As Integer, Max1 As Double
        ' Slack added to the width limits so that spacings equal to a limit survive rounding. For
        ' example, with MinWallWdth 50 a spacing of 49.99995 is accepted but 49.9 is not.
        Const BumpVal = 0.0001
        Dim i As Integer, ii As Integer, [ENum] As Integer
        Dim k As Integer, ObjCnt As Integer
        Dim l1 As Integer, ObjNum As Integer
        Dim ArCnt1 As Integer, ArCnt2 As Integer, MaxArCnt As Integer
        Dim e As Integer, c As Integer
        Dim jj As Integer, kk As Integer, l As Integer
        Dim xCrsPnt As Integer
        Dim Cnt As Integer
        Dim PreCnt As Integer
        Dim sx As Double, sy As Double
        Dim idx As Integer
        Dim pAndW As Single
        Dim SegAng As Single
        Dim px1 As Double, py1 As Double, px2 As Double, py2 As Double
        Dim Flg1 As Integer, Flg2 As Integer
        Dim RltWidth As Double
        Dim Cal As Double, Cal1 As Double
        Dim intAr As New List(Of Integer)
        Dim intCurRgn As Integer
        Dim stPreLineRng() As Line
        Dim cCondition As Boolean
        Dim RoopCnt As Integer
        Dim RgnFlg As Integer
        Dim int3() As Integer

        ' A layer number of 0 means the currently selected layer held in iCngLnClr. Only lines
        ' whose lc equals intCurRgn and whose lt is 1 survive the first merge pass.
        If iLcNum = 0 Then
            intCurRgn = iCngLnClr
        Else
            intCurRgn = iLcNum
        End If

        ' A layer that is not in LcLst ends the call before any shared array is touched, so
        ' stWall, stPreLine and stPolylineRng keep whatever an earlier call left in them.
        If LcLst.Contains(intCurRgn) = False Then
            iRgnNum = 0
            Exit Sub
        End If

        [ENum] = UBound(stEnterLine)

        ' Sized to the input count because every merge pass writes at most one entry for each line
        ' it reads. The write index k therefore never passes the read index i, which lets later
        ' passes compact this array in place while still reading it.
        ReDim stEnterLineCnct([ENum])

        ' First stage: mark lines whose start or end is shared by two or more other lines as
        ' junction lines (YFlg). Ends count as shared when they are within 0.01 in both x and y,
        ' and either end of the other line may be the shared one.
        For i = 0 To [ENum]
            StX1 = stEnterLine(i).Line.StPoint.ptX
            StY1 = stEnterLine(i).Line.StPoint.ptY
            EnX1 = stEnterLine(i).Line.EnPoint.ptX
            EnY1 = stEnterLine(i).Line.EnPoint.ptY

            Flg1 = 0
            Flg2 = 0

            For ii = 0 To [ENum]
                If i = ii Then GoTo LoopEnd
                StX2 = stEnterLine(ii).Line.StPoint.ptX
                StY2 = stEnterLine(ii).Line.StPoint.ptY
                EnX2 = stEnterLine(ii).Line.EnPoint.ptX
                EnY2 = stEnterLine(ii).Line.EnPoint.ptY

                If (Math.Abs(StX2 - StX1) < 0.01 And Math.Abs(StY2 - StY1) < 0.01) Or (Math.Abs(EnX2 - StX1) < 0.01 And Math.Abs(EnY2 - StY1) < 0.01) Then
                    ' A touching line is not counted when JdgLineIncruding2 accepts the pair, so
                    ' such a pair never makes a junction on its own.
                    If Not MyCal.JdgLineIncruding2(StX1, StY1, EnX1, EnY1, StX2, StY2, EnX2, EnY2) Then
                        Flg1 += 1
                    End If
                End If

                If (Math.Abs(StX2 - EnX1) < 0.01 And Math.Abs(StY2 - EnY1) < 0.01) Or (Math.Abs(EnX2 - EnX1) < 0.01 And Math.Abs(EnY2 - EnY1) < 0.01) Then
                    If Not MyCal.JdgLineIncruding2(StX1, StY1, EnX1, EnY1, StX2, StY2, EnX2, EnY2) Then
                        Flg2 += 1
                    End If
                End If
LoopEnd:
            Next

            ' One neighbour at an end is a plain corner or continuation. Two or more neighbours at
            ' the same end set YFlg to True, and junction lines are never merged in the passes
            ' below.
            If Flg1 > 1 Or Flg2 > 1 Then
                stEnterLine(i).YFlg = True
            Else
                stEnterLine(i).YFlg = False
            End If

        Next

        ' gg counts merge passes. Pass 0 reads stEnterLine and filters by layer; later passes
        ' re-read the compacted stEnterLineCnct. ff starts at 1 so at least one pass runs, and any
        ' pass that changes something sets it back to 1.
        Dim gg As Integer = 0
        Dim ff As Integer = 1

        ' Repeats until a pass neither merges two lines nor drops one. Each merge or drop removes
        ' a line, so the count shrinks on every repeated pass and the loop ends. For example,
        ' three joinable pieces in a row merge two into one in pass 0, merge the result with the
        ' third in pass 1, and pass 2 confirms that nothing more joins.
        Do While ff = 1
            k = 0
            ff = 0

            If gg = 0 Then
                [ENum] = UBound(stEnterLine)
            Else
                [ENum] = UBound(stEnterLineCnct)
            End If

            For i = 0 To [ENum]
                ' Lines already absorbed by an earlier merge in this pass are skipped. intAr holds
                ' their indices and is cleared at the end of every pass.
                If intAr.Contains(i) = True Then GoTo LoopEnd1

                Flg2 = 0
                If gg = 0 Then
                    StX1 = stEnterLine(i).Line.StPoint.ptX
                    StY1 = stEnterLine(i).Line.StPoint.ptY
                    EnX1 = stEnterLine(i).Line.EnPoint.ptX
                    EnY1 = stEnterLine(i).Line.EnPoint.ptY
                    Max1 = stEnterLine(i).lt
                    LNum1 = stEnterLine(i).lc
                    ' VB converts True to -1, so negating YFlg gives 1 for a junction line and 0
                    ' otherwise. A junction line never enters the inner scan below and is copied
                    ' through unchanged.
                    Flg2 = -stEnterLine(i).YFlg
                    Cal1 = stEnterLine(i).Scale
                Else
                    StX1 = stEnterLineCnct(i).Line.StPoint.ptX
                    StY1 = stEnterLineCnct(i).Line.StPoint.ptY
                    EnX1 = stEnterLineCnct(i).Line.EnPoint.ptX
                    EnY1 = stEnterLineCnct(i).Line.EnPoint.ptY
                    Flg2 = -stEnterLineCnct(i).YFlg
                    Cal1 = stEnterLineCnct(i).Scale
                End If

                ' Pass 0 keeps only lt = 1 lines on the chosen layer. Later passes accept every
                ' line, because stEnterLineCnct then holds only such lines. A line that fails the
                ' test is not copied, and ff is set so the pass counts as a change.
                If (Max1 = 1 And LNum1 = intCurRgn) Or gg > 0 Then    '最大、最小分離
                    Flg1 = 0
                    For ii = 0 To [ENum]
                        ' Only later lines are tried as partners, so each unordered pair is tested
                        ' once. Flg2 is overwritten with each candidate's own junction flag, so
                        ' once a junction candidate has been read, the remaining candidates for
                        ' this line are not examined.
                        If Flg2 = 0 And i < ii Then
                            If gg = 0 Then
                                StX2 = stEnterLine(ii).Line.StPoint.ptX
                                StY2 = stEnterLine(ii).Line.StPoint.ptY
                                EnX2 = stEnterLine(ii).Line.EnPoint.ptX
                                EnY2 = stEnterLine(ii).Line.EnPoint.ptY
                                Max = stEnterLine(ii).lt
                                LNum2 = stEnterLine(ii).lc
                                Flg2 = -stEnterLine(ii).YFlg
                            Else
                                StX2 = stEnterLineCnct(ii).Line.StPoint.ptX
                                StY2 = stEnterLineCnct(ii).Line.StPoint.ptY
                                EnX2 = stEnterLineCnct(ii).Line.EnPoint.ptX
                                EnY2 = stEnterLineCnct(ii).Line.EnPoint.ptY
                                Flg2 = -stEnterLineCnct(ii).YFlg
                            End If

                            ' Two lines with the same endpoints, in either direction, are not
                            ' merged here, so both copies of a duplicate are kept by this stage.
                            If Not ((Math.Abs(StX2 - StX1) < 0.01 And Math.Abs(StY2 - StY1) < 0.01 And (Math.Abs(EnX2 - EnX1) < 0.01 And Math.Abs(EnY2 - EnY1) < 0.01)) Or
                                (Math.Abs(EnX2 - StX1) < 0.01 And Math.Abs(EnY2 - StY1) < 0.01 And (Math.Abs(StX2 - EnX1) < 0.01 And Math.Abs(StY2 - EnY1) < 0.01))) Then
                                ' The partner must not be a junction line and, in pass 0, must
                                ' also be an lt = 1 line on the chosen layer.
                                If Flg2 = 0 And ((Max = 1 And LNum2 = intCurRgn) Or gg > 0) Then    '一線に重なり点があれば消す、但し逆側には対応しない
                                    ' When JdgLineIncruding accepts the pair, the two lines are
                                    ' replaced by one line spanning the two endpoints that lie
                                    ' farthest apart.
                                    If MyCal.JdgLineIncruding(StX1, StY1, EnX1, EnY1, StX2, StY2, EnX2, EnY2) Then
                                        DBData(0) = Math.Sqrt((StX1 - EnX1) ^ 2 + (StY1 - EnY1) ^ 2)
                                        DBData(1) = Math.Sqrt((StX1 - StX2) ^ 2 + (StY1 - StY2) ^ 2)
                                        DBData(2) = Math.Sqrt((StX1 - EnX2) ^ 2 + (StY1 - EnY2) ^ 2)
                                        DBData(3) = Math.Sqrt((EnX1 - StX2) ^ 2 + (EnY1 - StY2) ^ 2)
                                        DBData(4) = Math.Sqrt((EnX1 - EnX2) ^ 2 + (EnY1 - EnY2) ^ 2)
                                        DBData(5) = Math.Sqrt((StX2 - EnX2) ^ 2 + (StY2 - EnY2) ^ 2)

                                        ' DBData holds all six endpoint distances: 0 is line i's
                                        ' length, 5 is line ii's length, and 1 to 4 are the cross
                                        ' distances. The largest picks the ends of the merged
                                        ' span. For example, pieces (0,0)-(10,0) and (5,0)-(20,0)
                                        ' give 10, 5, 20, 5, 10 and 15, so idx is 2 and the result
                                        ' runs from (0,0) to (20,0). On ties the first largest
                                        ' wins.
                                        Max = 0
                                        For c = 0 To 5
                                            If DBData(c) > Max Then
                                                Max = DBData(c)
                                                idx = c
                                            End If
                                        Next

                                        ' idx names the two endpoints of the span: 0 is line i
                                        ' itself, 1 runs from i start to ii start, 2 from i start
                                        ' to ii end, 3 from i end to ii start, 4 from i end to ii
                                        ' end, and 5 is line ii itself. The merged line takes line
                                        ' i's Scale and is written as a non-junction lt = 1 line
                                        ' on the current layer.
                                        If idx = 0 Then
                                            stEnterLineCnct(k).Line.StPoint.ptX = StX1
                                            stEnterLineCnct(k).Line.StPoint.ptY = StY1
                                            stEnterLineCnct(k).Line.EnPoint.ptX = EnX1
                                            stEnterLineCnct(k).Line.EnPoint.ptY = EnY1
                                            stEnterLineCnct(k).lt = 1
                                            stEnterLineCnct(k).lc = intCurRgn
                                            stEnterLineCnct(k).Scale = Cal1
                                            stEnterLineCnct(k).YFlg = False
                                            k = k + 1
                                            Flg1 = 1
                                            ' The absorbed partner is recorded so it is skipped
                                            ' when its turn comes in this pass. Flg1 = 1 tells the
                                            ' code after the scan that line i was used by a merge
                                            ' and needs no separate copy.
                                            intAr.Add(ii)
                                            Exit For
                                        ElseIf idx = 1 Then
                                            stEnterLineCnct(k).Line.StPoint.ptX = StX1
                                            stEnterLineCnct(k).Line.StPoint.ptY = StY1
                                            stEnterLineCnct(k).Line.EnPoint.ptX = StX2
                                            stEnterLineCnct(k).Line.EnPoint.ptY = StY2
                                            stEnterLineCnct(k).lt = 1
                                            stEnterLineCnct(k).lc = intCurRgn
                                            stEnterLineCnct(k).Scale = Cal1
                                            stEnterLineCnct(k).YFlg = False
                                            k = k + 1
                                            Flg1 = 1
                                            intAr.Add(ii)
                                            Exit For
                                        ElseIf idx = 2 Then
                                            stEnterLineCnct(k).Line.StPoint.ptX = StX1
                                            stEnterLineCnct(k).Line.StPoint.ptY = StY1
                                            stEnterLineCnct(k).Line.EnPoint.ptX = EnX2
                                            stEnterLineCnct(k).Line.EnPoint.ptY = EnY2
                                            stEnterLineCnct(k).lt = 1
                                            stEnterLineCnct(k).lc = intCurRgn
                                            stEnterLineCnct(k).Scale = Cal1
                                            stEnterLineCnct(k).YFlg = False
                                            k = k + 1
                                            Flg1 = 1
                                            intAr.Add(ii)
                                            Exit For
                                        ElseIf idx = 3 Then
                                            stEnterLineCnct(k).Line.StPoint.ptX = EnX1
                                            stEnterLineCnct(k).Line.StPoint.ptY = EnY1
                                            stEnterLineCnct(k).Line.EnPoint.ptX = StX2
                                            stEnterLineCnct(k).Line.EnPoint.ptY = StY2
                                            stEnterLineCnct(k).lt = 1
                                            stEnterLineCnct(k).lc = intCurRgn
                                            stEnterLineCnct(k).Scale = Cal1
                                            stEnterLineCnct(k).YFlg = False
                                            k = k + 1
                                            Flg1 = 1
                                            intAr.Add(ii)
                                            Exit For
                                        ElseIf idx = 4 Then
                                            stEnterLineCnct(k).Line.StPoint.ptX = EnX1
                                            stEnterLineCnct(k).Line.StPoint.ptY = EnY1
                                            stEnterLineCnct(k).Line.EnPoint.ptX = EnX2
                                            stEnterLineCnct(k).Line.EnPoint.ptY = EnY2
                                            stEnterLineCnct(k).lt = 1
                                            stEnterLineCnct(k).lc = intCurRgn
                                            stEnterLineCnct(k).Scale = Cal1
                                            stEnterLineCnct(k).YFlg = False
                                            k = k + 1
                                            Flg1 = 1
                                            intAr.Add(ii)
                                            Exit For
                                        ElseIf idx = 5 Then
                                            stEnterLineCnct(k).Line.StPoint.ptX = StX2
                                            stEnterLineCnct(k).Line.StPoint.ptY = StY2
                                            stEnterLineCnct(k).Line.EnPoint.ptX = EnX2
                                            stEnterLineCnct(k).Line.EnPoint.ptY = EnY2
                                            stEnterLineCnct(k).lt = 1
                                            stEnterLineCnct(k).lc = intCurRgn
                                            stEnterLineCnct(k).Scale = Cal1
                                            stEnterLineCnct(k).YFlg = False
                                            k = k + 1
                                            Flg1 = 1
                                            intAr.Add(ii)
                                            Exit For
                                        End If
                                    End If

                                    If Flg1 = 0 Then
                                        ' If the overlap test fails, pieces that JdgLineHolizon
                                        ' accepts are still joined when their nearest ends are
                                        ' closer than MinWallWdth. This closes small gaps in a
                                        ' line that was drawn in parts.
                                        If JdgLineHolizon(StX1, StY1, EnX1, EnY1, StX2, StY2, EnX2, EnY2) = True Then
                                            DBData(0) = Math.Sqrt((StX1 - EnX1) ^ 2 + (StY1 - EnY1) ^ 2)
                                            DBData(1) = Math.Sqrt((StX1 - StX2) ^ 2 + (StY1 - StY2) ^ 2)
                                            DBData(2) = Math.Sqrt((StX1 - EnX2) ^ 2 + (StY1 - EnY2) ^ 2)
                                            DBData(3) = Math.Sqrt((EnX1 - StX2) ^ 2 + (EnY1 - StY2) ^ 2)
                                            DBData(4) = Math.Sqrt((EnX1 - EnX2) ^ 2 + (EnY1 - EnY2) ^ 2)
                                            DBData(5) = Math.Sqrt((StX2 - EnX2) ^ 2 + (StY2 - EnY2) ^ 2)

                                            Max = 0
                                            For c = 0 To 5
                                                If DBData(c) > Max Then
                                                    Max = DBData(c)
                                                    idx = c
                                                End If
                                            Next

                                            ' Max1 becomes the smallest cross distance (DBData 1
                                            ' to 4), which is the gap between the nearest ends.
                                            ' For example, (0,0)-(10,0) and (12,0)-(30,0) have a
                                            ' gap of 2, so with MinWallWdth 50 they become
                                            ' (0,0)-(30,0); a gap of 60 would keep them apart.
                                            Max1 = 1000000
                                            For c = 1 To 4
                                                If DBData(c) < Max1 Then
                                                    Max1 = DBData(c)
                                                End If
                                            Next

                                            If Max1 < MinWallWdth Then
                                                If idx = 0 Then
                                                    stEnterLineCnct(k).Line.StPoint.ptX = StX1
                                                    stEnterLineCnct(k).Line.StPoint.ptY = StY1
                                                    stEnterLineCnct(k).Line.EnPoint.ptX = EnX1
                                                    stEnterLineCnct(k).Line.EnPoint.ptY = EnY1
                                                    stEnterLineCnct(k).lt = 1
                                                    stEnterLineCnct(k).lc = intCurRgn
                                                    stEnterLineCnct(k).Scale = Cal1
                                                    stEnterLineCnct(k).YFlg = False
                                                    k = k + 1
                                                    Flg1 = 1
                                                    intAr.Add(ii)
                                                    Exit For
                                                ElseIf idx = 1 Then
                                                    stEnterLineCnct(k).Line.StPoint.ptX = StX1
                                                    stEnterLineCnct(k).Line.StPoint.ptY = StY1
                                                    stEnterLineCnct(k).Line.EnPoint.ptX = StX2
                                                    stEnterLineCnct(k).Line.EnPoint.ptY = StY2
                                                    stEnterLineCnct(k).lt = 1
                                                    stEnterLineCnct(k).lc = intCurRgn
                                                    stEnterLineCnct(k).Scale = Cal1
                                                    stEnterLineCnct(k).YFlg = False
                                                    k = k + 1
                                                    Flg1 = 1
                                                    intAr.Add(ii)
                                                    Exit For
                                                ElseIf idx = 2 Then
                                                    stEnterLineCnct(k).Line.StPoint.ptX = StX1
                                                    stEnterLineCnct(k).Line.StPoint.ptY = StY1
                                                    stEnterLineCnct(k).Line.EnPoint.ptX = EnX2
                                                    stEnterLineCnct(k).Line.EnPoint.ptY = EnY2
                                                    stEnterLineCnct(k).lt = 1
                                                    stEnterLineCnct(k).lc = intCurRgn
                                                    stEnterLineCnct(k).Scale = Cal1
                                                    stEnterLineCnct(k).YFlg = False
                                                    k = k + 1
                                                    Flg1 = 1
                                                    intAr.Add(ii)
                                                    Exit For
                                                ElseIf idx = 3 Then
                                                    stEnterLineCnct(k).Line.StPoint.ptX = EnX1
                                                    stEnterLineCnct(k).Line.StPoint.ptY = EnY1
                                                    stEnterLineCnct(k).Line.EnPoint.ptX = StX2
                                                    stEnterLineCnct(k).Line.EnPoint.ptY = StY2
                                                    stEnterLineCnct(k).lt = 1
                                                    stEnterLineCnct(k).lc = intCurRgn
                                                    stEnterLineCnct(k).Scale = Cal1
                                                    stEnterLineCnct(k).YFlg = False
                                                    k = k + 1
                                                    Flg1 = 1
                                                    intAr.Add(ii)
                                                    Exit For
                                                ElseIf idx = 4 Then
                                                    stEnterLineCnct(k).Line.StPoint.ptX = EnX1
                                                    stEnterLineCnct(k).Line.StPoint.ptY = EnY1
                                                    stEnterLineCnct(k).Line.EnPoint.ptX = EnX2
                                                    stEnterLineCnct(k).Line.EnPoint.ptY = EnY2
                                                    stEnterLineCnct(k).lt = 1
                                                    stEnterLineCnct(k).lc = intCurRgn
                                                    stEnterLineCnct(k).Scale = Cal1
                                                    stEnterLineCnct(k).YFlg = False
                                                    k = k + 1
                                                    Flg1 = 1
                                                    intAr.Add(ii)
                                                    Exit For
                                                ElseIf idx = 5 Then
                                                    stEnterLineCnct(k).Line.StPoint.ptX = StX2
                                                    stEnterLineCnct(k).Line.StPoint.ptY = StY2
                                                    stEnterLineCnct(k).Line.EnPoint.ptX = EnX2
                                                    stEnterLineCnct(k).Line.EnPoint.ptY = EnY2
                                                    stEnterLineCnct(k).lt = 1
                                                    stEnterLineCnct(k).lc = intCurRgn
                                                    stEnterLineCnct(k).Scale = Cal1
                                                    stEnterLineCnct(k).YFlg = False
                                                    k = k + 1
                                                    Flg1 = 1
                                                    intAr.Add(ii)
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    Next
                    ' A line that found no partner is carried into the compacted array at position
                    ' k unchanged, keeping its junction flag. It may still merge on a later pass
                    ' with a line that grew during this pass.
                    If Flg1 = 0 Then
                        stEnterLineCnct(k).Line.StPoint.ptX = StX1
                        stEnterLineCnct(k).Line.StPoint.ptY = StY1
                        stEnterLineCnct(k).Line.EnPoint.ptX = EnX1
                        stEnterLineCnct(k).Line.EnPoint.ptY = EnY1
                        stEnterLineCnct(k).lt = 1
                        stEnterLineCnct(k).lc = intCurRgn
                        stEnterLineCnct(k).Scale = Cal1
                        stEnterLineCnct(k).YFlg = If(gg = 0, stEnterLine(i).YFlg, stEnterLineCnct(i).YFlg)
                        k += 1
                    ElseIf Flg1 = 1 Then
                        ff = 1
                    End If
                Else
                    ' Lines of other layers or other line types are dropped here and never reach
                    ' pairing.
                    ff = 1
                End If
LoopEnd1:
            Next

            ' Trims the array to the k lines written. If no line was written it becomes empty, and
            ' the next pass ends at once.
            ReDim Preserve stEnterLineCnct(k - 1)

            intAr.Clear()
            gg += 1
        Loop

        ' Second stage: classify each end of every merged line as free (1) or connected (2) to
        ' another line's end within 0.1. These flags decide below whether a wall end gets a new
        ' cap or takes an existing connecting line.
        [ENum] = UBound(stEnterLineCnct)

        For i = 0 To [ENum]
            StX1 = stEnterLineCnct(i).Line.StPoint.ptX
            StY1 = stEnterLineCnct(i).Line.StPoint.ptY
            EnX1 = stEnterLineCnct(i).Line.EnPoint.ptX
            EnY1 = stEnterLineCnct(i).Line.EnPoint.ptY
            stEnterLineCnct(i).StFlg = 1
            stEnterLineCnct(i).EnFlg = 1

            For ii = 0 To [ENum]
                If ii <> i Then
                    StX2 = stEnterLineCnct(ii).Line.StPoint.ptX
                    StY2 = stEnterLineCnct(ii).Line.StPoint.ptY
                    EnX2 = stEnterLineCnct(ii).Line.EnPoint.ptX
                    EnY2 = stEnterLineCnct(ii).Line.EnPoint.ptY

                    ' The 0.1 tolerance here is ten times the one used by the junction test, so
                    ' ends that count as apart there can count as connected here.
                    If (Math.Abs(StX1 - StX2) < 0.1 And Math.Abs(StY1 - StY2) < 0.1) Or (Math.Abs(StX1 - EnX2) < 0.1 And Math.Abs(StY1 - EnY2) < 0.1) Then
                        stEnterLineCnct(i).StFlg = 2
                    End If

                    If (Math.Abs(EnX1 - StX2) < 0.1 And Math.Abs(EnY1 - StY2) < 0.1) Or (Math.Abs(EnX1 - EnX2) < 0.1 And Math.Abs(EnY1 - EnY2) < 0.1) Then
                        stEnterLineCnct(i).EnFlg = 2
                    End If

                    ' Stops scanning once both ends are known to be connected.
                    If stEnterLineCnct(i).StFlg = 2 And stEnterLineCnct(i).EnFlg = 2 Then
                        Exit For
                    End If
                End If
            Next

        Next

        ' stWall and stPreLine are sized here and trimmed to the filled counts after pairing. Each
        ' pair can add up to four stPreLine entries: two sides and two end caps, and every line but
        ' one can start a pair. A single line (ENum = 0) falls to the last branch and gets one slot.
        If [ENum] = -1 Then
            ReDim stWall(-1)
            ReDim stPreLine(-1)
        ElseIf [ENum] = 1 Then
            ReDim stWall(3)
            ReDim stPreLine(3)
        ElseIf [ENum] = 2 Then
            ReDim stWall(7)
            ReDim stPreLine(7)
        Else
            ReDim stWall(Math.Max([ENum] * [ENum], [ENum] * 4 - 1))
            ReDim stPreLine(Math.Max([ENum] * [ENum], [ENum] * 4 - 1))
        End If

        ' Tolerance factor for end caps: the gap between a free end and the partner's nearest end
        ' must differ from the wall depth by less than depth times pAndW. For example, depth 120
        ' allows gaps from 60 to 180 with 0.5, and any gap below 360 with 2.0 when CrtAng is
        ' positive.
        If CrtAng > 0 Then
            pAndW = 2.0
        Else
            pAndW = 0.5
        End If

        ' k counts walls and PreCnt counts outline segments in stPreLine. Both arrays were sized
        ' above and are trimmed to these counts after the loop.
        k = 0
        PreCnt = 0

        ' Third stage: pair each line not yet used as a partner with its nearest acceptable
        ' partner. intAr, emptied at the end of the last merge pass, now collects partner indices
        ' so that a partner does not start a pair of its own later.
        For i = 0 To [ENum]
            If Not intAr.Contains(i) Then
                StX1 = stEnterLineCnct(i).Line.StPoint.ptX
                StY1 = stEnterLineCnct(i).Line.StPoint.ptY
                EnX1 = stEnterLineCnct(i).Line.EnPoint.ptX
                EnY1 = stEnterLineCnct(i).Line.EnPoint.ptY
                Flg1 = stEnterLineCnct(i).StFlg
                Flg2 = stEnterLineCnct(i).EnFlg
                RltWidth = stEnterLineCnct(i).Scale
                LNum1 = stEnterLineCnct(i).lt

                Cnt = -1

                Max1 = 1000000

                For ii = 0 To [ENum]
                    If i <> ii Then   '自分自身は対象外
                        Cal = stEnterLineCnct(ii).Scale
                        LNum2 = stEnterLineCnct(ii).lt

                        StX2 = stEnterLineCnct(ii).Line.StPoint.ptX
                        StY2 = stEnterLineCnct(ii).Line.StPoint.ptY
                        EnX2 = stEnterLineCnct(ii).Line.EnPoint.ptX
                        EnY2 = stEnterLineCnct(ii).Line.EnPoint.ptY

                        ' SegAng is folded into 0 to 90 degrees so it measures the deviation from
                        ' parallel whatever the two directions are. For example, 200 becomes 160
                        ' and then 20, and 100 becomes 80.
                        SegAng = MyCal.RadToDeg(Math.Abs(MyCal.SegAngle(StX1, StY1, EnX1, EnY1, StX2, StY2, EnX2, EnY2)))
                        If SegAng > 180 Then SegAng = 360 - SegAng
                        If SegAng > 90 Then SegAng = 180 - SegAng

                        ' Partners must have exactly the same Scale and both be lt = 1 lines.
                        ' After merging every line has lt = 1, so in practice the Scale test is
                        ' the one that separates lines.
                        If Cal = RltWidth And LNum1 = 1 And LNum2 = 1 Then
                            If MyCal.JdgParallelL(StX1, StY1, EnX1, EnY1, StX2, StY2, EnX2, EnY2) = True Or SegAng < CrtAng Then
                                ' TmpDepth is the LineSegDst distance measured from line i's start
                                ' point to line ii. Only that one point is measured, so for a
                                ' slightly skewed pair the spacing depends on which end is the
                                ' start.
                                TmpDepth = MyCal.LineSegDst(StX1, StY1, StX2, StY2, EnX2, EnY2)

                                ' The spacing must lie between MinWallWdth and MaxColumnWidth,
                                ' each widened by BumpVal.
                                If TmpDepth >= MinWallWdth - BumpVal And TmpDepth <= MaxColumnWidth + BumpVal Then
                                    Cal1 = (StX1 + EnX1) / 2
                                    Cal = (StY1 + EnY1) / 2
                                    ' Strict test: the midpoint of line i, mapped onto line ii by
                                    ' NormalPntToSegLineC, must be accepted by JdgLineSegPointL as
                                    ' lying on ii. px1 to py2 are computed but this test does not
                                    ' read them.
                                    sx = MyCal.NormalPntToSegLineC(Cal1, Cal, StX2, StY2, EnX2, EnY2).ptX
                                    sy = MyCal.NormalPntToSegLineC(Cal1, Cal, StX2, StY2, EnX2, EnY2).ptY

                                    px1 = MyCal.NormalPntToSegLineC(StX1, StY1, StX2, StY2, EnX2, EnY2).ptX
                                    py1 = MyCal.NormalPntToSegLineC(StX1, StY1, StX2, StY2, EnX2, EnY2).ptY
                                    px2 = MyCal.NormalPntToSegLineC(EnX1, EnY1, StX2, StY2, EnX2, EnY2).ptX
                                    py2 = MyCal.NormalPntToSegLineC(EnX1, EnY1, StX2, StY2, EnX2, EnY2).ptY
                                    If MyCal.JdgLineSegPointL(sx, sy, StX2, StY2, EnX2, EnY2) = True Then
                                        ' Among the accepted candidates the nearest one wins. A
                                        ' spacing of exactly 0 is excluded, so a line whose start
                                        ' lies on the candidate is never paired with it.
                                        If TmpDepth <> 0 And TmpDepth < Max1 Then
                                            Max1 = TmpDepth
                                            Cnt = ii
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Fallback when the strict test found no partner. It applies the same angle, scale
                ' and spacing tests, but accepts the candidate if either end of line i maps onto
                ' ii, or if line i is shorter than MaxWallWdth, which lets short end pieces pair.
                If Max1 = 1000000 Then
                    Cnt = -1
                    For ii = 0 To [ENum]
                        If i <> ii Then   '自分自身は対象外
                            Cal = stEnterLineCnct(ii).Scale
                            LNum2 = stEnterLineCnct(ii).lt

                            StX2 = stEnterLineCnct(ii).Line.StPoint.ptX
                            StY2 = stEnterLineCnct(ii).Line.StPoint.ptY
                            EnX2 = stEnterLineCnct(ii).Line.EnPoint.ptX
                            EnY2 = stEnterLineCnct(ii).Line.EnPoint.ptY
                            SegAng = MyCal.RadToDeg(Math.Abs(MyCal.SegAngle(StX1, StY1, EnX1, EnY1, StX2, StY2, EnX2, EnY2)))
                            If SegAng > 180 Then SegAng = 360 - SegAng
                            If SegAng > 90 Then SegAng = 180 - SegAng

                            If Cal = RltWidth And LNum1 = 1 And LNum2 = 1 Then
                                If (MyCal.JdgParallelL(StX1, StY1, EnX1, EnY1, StX2, StY2, EnX2, EnY2) = True Or SegAng < CrtAng) Then
                                    TmpDepth = MyCal.LineSegDst(StX1, StY1, StX2, StY2, EnX2, EnY2)

                                    If TmpDepth >= MinWallWdth - BumpVal And TmpDepth <= MaxColumnWidth + BumpVal Then
                                        Cal1 = (StX1 + EnX1) / 2
                                        Cal = (StY1 + EnY1) / 2
                                        sx = MyCal.NormalPntToSegLineC(Cal1, Cal, StX2, StY2, EnX2, EnY2).ptX
                                        sy = MyCal.NormalPntToSegLineC(Cal1, Cal, StX2, StY2, EnX2, EnY2).ptY

                                        px1 = MyCal.NormalPntToSegLineC(StX1, StY1, StX2, StY2, EnX2, EnY2).ptX
                                        py1 = MyCal.NormalPntToSegLineC(StX1, StY1, StX2, StY2, EnX2, EnY2).ptY
                                        px2 = MyCal.NormalPntToSegLineC(EnX1, EnY1, StX2, StY2, EnX2, EnY2).ptX
                                        py2 = MyCal.NormalPntToSegLineC(EnX1, EnY1, StX2, StY2, EnX2, EnY2).ptY
                                        ' Max is reused here as line i's length.
                                        Max = Math.Sqrt((EnX1 - StX1) ^ 2 + (EnY1 - StY1) ^ 2)

                                        If MyCal.JdgLineSegPointL(px1, py1, StX2, StY2, EnX2, EnY2) = True Or MyCal.JdgLineSegPointL(px2, py2, StX2, StY2, EnX2, EnY2) = True Or Max < MaxWallWdth Then
                                            If TmpDepth <> 0 And TmpDepth < Max1 Then
                                                Max1 = TmpDepth
                                                Cnt = ii
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' Max1 below its starting value of 1000000 means one of the two searches found a
                ' partner, whose index is in Cnt. A line with no partner adds no wall and no
                ' outline segment.
                If Max1 < 1000000 Then
                    ii = Cnt
                    ' Recording the partner keeps it from starting a pair later. It can still be
                    ' chosen again as another line's partner, because candidates are not checked
                    ' against intAr.
                    intAr.Add(ii)

                    StX2 = stEnterLineCnct(ii).Line.StPoint.ptX
                    StY2 = stEnterLineCnct(ii).Line.StPoint.ptY
                    EnX2 = stEnterLineCnct(ii).Line.EnPoint.ptX
                    EnY2 = stEnterLineCnct(ii).Line.EnPoint.ptY
                    ' Depth is recomputed with the same measurement as TmpDepth and becomes the
                    ' wall width.
                    Depth = MyCal.LineSegDst(StX1, StY1, StX2, StY2, EnX2, EnY2)

                    ' Line1 is line i as read and Line2 is the partner as read. The cap branches
                    ' below may reverse Line2 so that it runs the same way as Line1.
                    If bWallMake = True Then
                        stWall(k).Scale = RltWidth

                        stWall(k).Width = Depth
                        stWall(k).Line1.StPoint.ptX = StX1
                        stWall(k).Line1.StPoint.ptY = StY1
                        stWall(k).Line1.EnPoint.ptX = EnX1
                        stWall(k).Line1.EnPoint.ptY = EnY1
                        stWall(k).Line2.StPoint.ptX = StX2
                        stWall(k).Line2.StPoint.ptY = StY2
                        stWall(k).Line2.EnPoint.ptX = EnX2
                        stWall(k).Line2.EnPoint.ptY = EnY2

                    End If

                    ' Both sides of the wall always go into stPreLine, even when bWallMake is
                    ' False, because region tracing works from stPreLine alone.
                    stPreLine(PreCnt).StPoint.ptX = StX1
                    stPreLine(PreCnt).StPoint.ptY = StY1
                    stPreLine(PreCnt).EnPoint.ptX = EnX1
                    stPreLine(PreCnt).EnPoint.ptY = EnY1

                    PreCnt += 1

                    stPreLine(PreCnt).StPoint.ptX = StX2
                    stPreLine(PreCnt).StPoint.ptY = StY2
                    stPreLine(PreCnt).EnPoint.ptX = EnX2
                    stPreLine(PreCnt).EnPoint.ptY = EnY2

                    PreCnt += 1

                    ' Free start (Flg1 = 1) on a wall no deeper than MaxWallWdth: close it with a
                    ' new cap from i's start to the nearer end of the partner, provided that gap
                    ' is close enough to the depth under pAndW.
                    If Flg1 = 1 And Depth <= MaxWallWdth + BumpVal Then
                        Cal = Math.Sqrt((StX1 - StX2) ^ 2 + (StY1 - StY2) ^ 2)
                        Cal1 = Math.Sqrt((StX1 - EnX2) ^ 2 + (StY1 - EnY2) ^ 2)
                        ' Cal is the distance to the partner's start and Cal1 the distance to its
                        ' end. For example, depth 100, Cal 110, Cal1 400 and pAndW 0.5 give |110 -
                        ' 100| = 10 < 50, so the cap runs to the partner's start. Equal distances
                        ' match neither branch, and the start is marked open.
                        If Cal < Cal1 And Math.Abs(Cal - Depth) < Depth * pAndW Then
                            If bWallMake = True Then
                                stWall(k).StEdge = 2
                                stWall(k).StEdgeLine.StPoint.ptX = StX1
                                stWall(k).StEdgeLine.StPoint.ptY = StY1
                                stWall(k).StEdgeLine.EnPoint.ptX = StX2
                                stWall(k).StEdgeLine.EnPoint.ptY = StY2
                            End If

                            stPreLine(PreCnt).StPoint.ptX = StX1
                            stPreLine(PreCnt).StPoint.ptY = StY1
                            stPreLine(PreCnt).EnPoint.ptX = StX2
                            stPreLine(PreCnt).EnPoint.ptY = StY2

                            ' The partner index is added to intAr again. The list allows repeats,
                            ' and Contains gives the same answer either way.
                            intAr.Add(ii)

                            PreCnt += 1
                        ElseIf Cal > Cal1 And Math.Abs(Cal1 - Depth) < Depth * pAndW Then
                            If bWallMake = True Then
                                stWall(k).StEdge = 2
                                stWall(k).StEdgeLine.StPoint.ptX = StX1
                                stWall(k).StEdgeLine.StPoint.ptY = StY1
                                stWall(k).StEdgeLine.EnPoint.ptX = EnX2
                                stWall(k).StEdgeLine.EnPoint.ptY = EnY2

                                stWall(k).Line2.StPoint.ptX = EnX2
                                stWall(k).Line2.StPoint.ptY = EnY2
                                stWall(k).Line2.EnPoint.ptX = StX2
                                stWall(k).Line2.EnPoint.ptY = StY2
                            End If

                            stPreLine(PreCnt).StPoint.ptX = StX1
                            stPreLine(PreCnt).StPoint.ptY = StY1
                            stPreLine(PreCnt).EnPoint.ptX = EnX2
                            stPreLine(PreCnt).EnPoint.ptY = EnY2

                            intAr.Add(ii)

                            PreCnt += 1

                        Else
                            ' StEdge 1 marks a free start left open because no partner end lay at
                            ' a fitting distance; StEdge 2 marks a capped start.
                            If bWallMake = True Then
                                stWall(k).StEdge = 1
                            End If
                        End If
                    ElseIf Flg1 = 2 And Depth <= MaxWallWdth + BumpVal Then
                        Cal = Math.Sqrt((StX1 - StX2) ^ 2 + (StY1 - StY2) ^ 2)
                        Cal1 = Math.Sqrt((StX1 - EnX2) ^ 2 + (StY1 - EnY2) ^ 2)

                        For xCrsPnt = 0 To [ENum]
                            StX3 = stEnterLineCnct(xCrsPnt).Line.StPoint.ptX
                            StY3 = stEnterLineCnct(xCrsPnt).Line.StPoint.ptY
                            EnX3 = stEnterLineCnct(xCrsPnt).Line.EnPoint.ptX
                            EnY3 = stEnterLineCnct(xCrsPnt).Line.EnPoint.ptY

                            ' The two wall sides themselves are excluded from the search, and the
                            ' first matching line ends it.
                            If i <> xCrsPnt And ii <> xCrsPnt Then
                                If Cal < Cal1 Then
                                    If Math.Abs(StX1 - StX3) < 0.1 And Math.Abs(StY1 - StY3) < 0.1 And (Math.Abs(StX2 - EnX3) < 0.1 And Math.Abs(StY2 - EnY3) < 0.1) Then
                                        If bWallMake = True Then
                                            stWall(k).StEdgeLine.StPoint.ptX = StX3
                                            stWall(k).StEdgeLine.StPoint.ptY = StY3
                                            stWall(k).StEdgeLine.EnPoint.ptX = EnX3
                                            stWall(k).StEdgeLine.EnPoint.ptY = EnY3
                                        End If

                                        stPreLine(PreCnt).StPoint.ptX = StX3
                                        stPreLine(PreCnt).StPoint.ptY = StY3
                                        stPreLine(PreCnt).EnPoint.ptX = EnX3
                                        stPreLine(PreCnt).EnPoint.ptY = EnY3

                                        intAr.Add(ii)

                                        PreCnt += 1

                                        Exit For
                                    ElseIf Math.Abs(StX1 - EnX3) < 0.1 And Math.Abs(StY1 - EnY3) < 0.1 And (Math.Abs(StX2 - StX3) < 0.1 And Math.Abs(StY2 - StY3) < 0.1) Then
                                        If bWallMake = True Then
                                            stWall(k).StEdgeLine.StPoint.ptX = StX3
                                            stWall(k).StEdgeLine.StPoint.ptY = StY3
                                            stWall(k).StEdgeLine.EnPoint.ptX = EnX3
                                            stWall(k).StEdgeLine.EnPoint.ptY = EnY3
                                        End If

                                        stPreLine(PreCnt).StPoint.ptX = StX3
                                        stPreLine(PreCnt).StPoint.ptY = StY3
                                        stPreLine(PreCnt).EnPoint.ptX = EnX3
                                        stPreLine(PreCnt).EnPoint.ptY = EnY3

                                        intAr.Add(ii)

                                        PreCnt += 1

                                        Exit For
                                    End If
                                Else
                                    If Math.Abs(StX1 - StX3) < 0.1 And Math.Abs(StY1 - StY3) < 0.1 And (Math.Abs(EnX2 - EnX3) < 0.1 And Math.Abs(EnY2 - EnY3) < 0.1) Then
                                        If bWallMake = True Then
                                            stWall(k).StEdgeLine.StPoint.ptX = StX3
                                            stWall(k).StEdgeLine.StPoint.ptY = StY3
                                            stWall(k).StEdgeLine.EnPoint.ptX = EnX3
                                            stWall(k).StEdgeLine.EnPoint.ptY = EnY3
                                        End If
                                        stPreLine(PreCnt).StPoint.ptX = StX3
                                        stPreLine(PreCnt).StPoint.ptY = StY3
                                        stPreLine(PreCnt).EnPoint.ptX = EnX3
                                        stPreLine(PreCnt).EnPoint.ptY = EnY3

                                        intAr.Add(ii)

                                        PreCnt += 1

                                        Exit For
                                    ElseIf Math.Abs(StX1 - EnX3) < 0.1 And Math.Abs(StY1 - EnY3) < 0.1 And (Math.Abs(EnX2 - StX3) < 0.1 And Math.Abs(EnY2 - StY3) < 0.1) Then
                                        If bWallMake = True Then
                                            stWall(k).StEdgeLine.StPoint.ptX = StX3
                                            stWall(k).StEdgeLine.StPoint.ptY = StY3
                                            stWall(k).StEdgeLine.EnPoint.ptX = EnX3
                                            stWall(k).StEdgeLine.EnPoint.ptY = EnY3
                                        End If
                                        stPreLine(PreCnt).StPoint.ptX = StX3
                                        stPreLine(PreCnt).StPoint.ptY = StY3
                                        stPreLine(PreCnt).EnPoint.ptX = EnX3
                                        stPreLine(PreCnt).EnPoint.ptY = EnY3

                                        intAr.Add(ii)

                                        PreCnt += 1

                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' End side, mirroring the start side. Cal is the distance from i's end to the
                    ' partner's start and Cal1 the distance to the partner's end. A free end (Flg2
                    ' = 1) gets a cap when the nearer gap fits the depth.
                    If Flg2 = 1 And Depth <= MaxWallWdth + BumpVal Then
                        Cal = Math.Sqrt((EnX1 - StX2) ^ 2 + (EnY1 - StY2) ^ 2)
                        Cal1 = Math.Sqrt((EnX1 - EnX2) ^ 2 + (EnY1 - EnY2) ^ 2)
                        If Cal < Cal1 And Math.Abs(Cal - Depth) < Depth * pAndW Then
                            If bWallMake = True Then
                                stWall(k).EnEdge = 2
                                stWall(k).EnEdgeLine.StPoint.ptX = EnX1
                                stWall(k).EnEdgeLine.StPoint.ptY = EnY1
                                stWall(k).EnEdgeLine.EnPoint.ptX = StX2
                                stWall(k).EnEdgeLine.EnPoint.ptY = StY2

                                ' The partner's start is nearer i's end, so Line2 is stored from
                                ' the partner's end to its start, which makes it end at the point
                                ' nearest Line1's end.
                                stWall(k).Line2.StPoint.ptX = EnX2
                                stWall(k).Line2.StPoint.ptY = EnY2
                                stWall(k).Line2.EnPoint.ptX = StX2
                                stWall(k).Line2.EnPoint.ptY = StY2
                            End If

                            stPreLine(PreCnt).StPoint.ptX = EnX1
                            stPreLine(PreCnt).StPoint.ptY = EnY1
                            stPreLine(PreCnt).EnPoint.ptX = StX2
                            stPreLine(PreCnt).EnPoint.ptY = StY2

                            intAr.Add(ii)
                            PreCnt += 1

                        ElseIf Cal > Cal1 And Math.Abs(Cal1 - Depth) < Depth * pAndW Then
                            If bWallMake = True Then
                                stWall(k).EnEdge = 2
                                stWall(k).EnEdgeLine.StPoint.ptX = EnX1
                                stWall(k).EnEdgeLine.StPoint.ptY = EnY1
                                stWall(k).EnEdgeLine.EnPoint.ptX = EnX2
                                stWall(k).EnEdgeLine.EnPoint.ptY = EnY2
                            End If

                            stPreLine(PreCnt).StPoint.ptX = EnX1
                            stPreLine(PreCnt).StPoint.ptY = EnY1
                            stPreLine(PreCnt).EnPoint.ptX = EnX2
                            stPreLine(PreCnt).EnPoint.ptY = EnY2

                            intAr.Add(ii)

                            PreCnt += 1

                        Else
                            If bWallMake = True Then
                                stWall(k).EnEdge = 1
                            End If
                        End If

                    ElseIf Flg2 = 2 And Depth <= MaxWallWdth + BumpVal Then
                        ' Connected end (Flg2 = 2): as for the start, search for an existing third
                        ' line that joins i's end to the partner's nearer end, and record it as
                        ' the end edge.
                        Cal = Math.Sqrt((EnX1 - StX2) ^ 2 + (EnY1 - StY2) ^ 2)
                        Cal1 = Math.Sqrt((EnX1 - EnX2) ^ 2 + (EnY1 - EnY2) ^ 2)

                        For xCrsPnt = 0 To [ENum]
                            StX3 = stEnterLineCnct(xCrsPnt).Line.StPoint.ptX
                            StY3 = stEnterLineCnct(xCrsPnt).Line.StPoint.ptY
                            EnX3 = stEnterLineCnct(xCrsPnt).Line.EnPoint.ptX
                            EnY3 = stEnterLineCnct(xCrsPnt).Line.EnPoint.ptY

                            If i <> xCrsPnt And ii <> xCrsPnt Then
                                If Cal < Cal1 Then
                                    If Math.Abs(EnX1 - StX3) < 0.1 And Math.Abs(EnY1 - StY3) < 0.1 And (Math.Abs(StX2 - EnX3) < 0.1 And Math.Abs(StY2 - EnY3) < 0.1) Then
                                        If bWallMake = True Then
                                            stWall(k).EnEdgeLine.StPoint.ptX = StX3
                                            stWall(k).EnEdgeLine.StPoint.ptY = StY3
                                            stWall(k).EnEdgeLine.EnPoint.ptX = EnX3
                                            stWall(k).EnEdgeLine.EnPoint.ptY = EnY3
                                        End If

                                        stPreLine(PreCnt).StPoint.ptX = StX3
                                        stPreLine(PreCnt).StPoint.ptY = StY3
                                        stPreLine(PreCnt).EnPoint.ptX = EnX3
                                        stPreLine(PreCnt).EnPoint.ptY = EnY3

                                        intAr.Add(ii)

                                        PreCnt += 1

                                        Exit For
                                    ElseIf Math.Abs(EnX1 - EnX3) < 0.1 And Math.Abs(EnY1 - EnY3) < 0.1 And (Math.Abs(StX2 - StX3) < 0.1 And Math.Abs(StY2 - StY3) < 0.1) Then
                                        If bWallMake = True Then
                                            stWall(k).EnEdgeLine.StPoint.ptX = StX3
                                            stWall(k).EnEdgeLine.StPoint.ptY = StY3
                                            stWall(k).EnEdgeLine.EnPoint.ptX = EnX3
                                            stWall(k).EnEdgeLine.EnPoint.ptY = EnY3
                                        End If

                                        stPreLine(PreCnt).StPoint.ptX = StX3
                                        stPreLine(PreCnt).StPoint.ptY = StY3
                                        stPreLine(PreCnt).EnPoint.ptX = EnX3
                                        stPreLine(PreCnt).EnPoint.ptY = EnY3

                                        intAr.Add(ii)

                                        PreCnt += 1

                                        Exit For
                                    End If
                                Else
                                    If Math.Abs(EnX1 - StX3) < 0.1 And Math.Abs(EnY1 - StY3) < 0.1 And (Math.Abs(EnX2 - EnX3) < 0.1 And Math.Abs(EnY2 - EnY3) < 0.1) Then
                                        If bWallMake = True Then
                                            stWall(k).EnEdgeLine.StPoint.ptX = StX3
                                            stWall(k).EnEdgeLine.StPoint.ptY = StY3
                                            stWall(k).EnEdgeLine.EnPoint.ptX = EnX3
                                            stWall(k).EnEdgeLine.EnPoint.ptY = EnY3
                                        End If
                                        stPreLine(PreCnt).StPoint.ptX = StX3
                                        stPreLine(PreCnt).StPoint.ptY = StY3
                                        stPreLine(PreCnt).EnPoint.ptX = EnX3
                                        stPreLine(PreCnt).EnPoint.ptY = EnY3

                                        intAr.Add(ii)

                                        PreCnt += 1

                                        Exit For
                                    ElseIf Math.Abs(EnX1 - EnX3) < 0.1 And Math.Abs(EnY1 - EnY3) < 0.1 And (Math.Abs(EnX2 - StX3) < 0.1 And Math.Abs(EnY2 - StY3) < 0.1) Then
                                        If bWallMake = True Then
                                            stWall(k).EnEdgeLine.StPoint.ptX = StX3
                                            stWall(k).EnEdgeLine.StPoint.ptY = StY3
                                            stWall(k).EnEdgeLine.EnPoint.ptX = EnX3
                                            stWall(k).EnEdgeLine.EnPoint.ptY = EnY3
                                        End If
                                        stPreLine(PreCnt).StPoint.ptX = StX3
                                        stPreLine(PreCnt).StPoint.ptY = StY3
                                        stPreLine(PreCnt).EnPoint.ptX = EnX3
                                        stPreLine(PreCnt).EnPoint.ptY = EnY3

                                        intAr.Add(ii)

                                        PreCnt += 1

                                        Exit For
                                    End If
                                End If
                            End If
                        Next

                    End If

                    ' One wall is finished. k also counts pairs when bWallMake is False, so stWall
                    ' then keeps one default entry per pair.
                    k += 1
                End If
            End If
        Next

        ' Trims both arrays to the filled counts. With no pairs both become empty and the region
        ' stages below are skipped.
        ReDim Preserve stWall(k - 1)
        ReDim Preserve stPreLine(PreCnt - 1)

        '同一線、同一点を除去し、閉塞領域を特定
        If PreCnt > 0 Then

            ' Fourth stage: drop repeated and zero-length outline segments. Two pairs can add the
            ' same cap or side, and a segment and its reverse count as the same, so only the first
            ' copy is kept in stPreLineRng.
            max = UBound(stPreLine)

            ReDim stPreLineRng(max)

            intAr.Clear()
            k = 0

            For i = 0 To max
                If intAr.Contains(i) = False Then
                    StX1 = stPreLine(i).StPoint.ptX
                    StY1 = stPreLine(i).StPoint.ptY
                    EnX1 = stPreLine(i).EnPoint.ptX
                    EnY1 = stPreLine(i).EnPoint.ptY
                    ObjNum = 0

                    ' A segment shorter than 0.01 in both axes is not kept, but its duplicates are
                    ' still marked so they are skipped as well.
                    If Math.Abs(EnX1 - StX1) < 0.01 And Math.Abs(EnY1 - StY1) < 0.01 Then
                        ObjNum = 1
                    End If

                    For ii = 0 To max
                        StX2 = stPreLine(ii).StPoint.ptX
                        StY2 = stPreLine(ii).StPoint.ptY
                        EnX2 = stPreLine(ii).EnPoint.ptX
                        EnY2 = stPreLine(ii).EnPoint.ptY

                        If i <> ii Then
                            If Math.Abs(StX1 - StX2) < 0.01 And Math.Abs(StY1 - StY2) < 0.01 And Math.Abs(EnX1 - EnX2) < 0.01 And Math.Abs(EnY1 - EnY2) < 0.01 Then
                                intAr.Add(ii)
                            ElseIf Math.Abs(StX1 - EnX2) < 0.01 And Math.Abs(StY1 - EnY2) < 0.01 And Math.Abs(EnX1 - StX2) < 0.01 And Math.Abs(EnY1 - StY2) < 0.01 Then
                                intAr.Add(ii)

                            End If
                        End If
                    Next

                    If ObjNum = 0 Then
                        stPreLineRng(k).StPoint.ptX = StX1
                        stPreLineRng(k).StPoint.ptY = StY1
                        stPreLineRng(k).EnPoint.ptX = EnX1
                        stPreLineRng(k).EnPoint.ptY = EnY1
                        k += 1
                    End If
                End If
            Next

            ' If every segment was zero-length, stPreLineRng ends up empty and no region row is
            ' traced.
            ReDim Preserve stPreLineRng(k - 1)
            max = UBound(stPreLineRng)

            If max = -1 Then
                ' stPolylineRng has 501 rows, one per traced region, each with room for twice the
                ' segment count plus one points. Unused slots stay (0,0), and every reader takes
                ' the first (0,0) point as the end of a row, so a vertex at exactly (0,0) also
                ' ends a row.
                ReDim stPolylineRng(500, -1)
            Else
                ReDim stPolylineRng(500, max * 2)
            End If

            l1 = 0
            intAr.Clear()
            MaxArCnt = 0
            ArCnt2 = 0
            ' OptRgnNum is the region limit checked while tracing; once 500 regions are closed,
            ' the next trace attempt shows the limit message.
            OptRgnNum = 500

            For i = 0 To max
                ii = 0
                ObjCnt = 0
                ArCnt1 = 0

                If intAr.Contains(i) = False Then

                    ' Fifth stage: trace closed loops. Starting from a seed segment not yet used,
                    ' the walk moves from segment to segment by matching endpoints within 0.1
                    ' until it returns to the seed's start. ArCnt1 counts the points written to
                    ' row l1, ArCnt2 is the last segment used so it is not matched again at once,
                    ' and ObjCnt = 1 means the last scan found a next segment.
                    Do While (l1 < OptRgnNum And ObjCnt = 1) Or ArCnt1 = 0
                        ' The walk takes at most one step per segment, so a walk that never closes
                        ' stops after that many steps.
                        If ii = max + 1 Then Exit Do

                        ' First step: StX1, StY1 is the seed's start, which the walk must return
                        ' to, and EnX2, EnY2 is the current tip, starting at the seed's end.
                        If ArCnt1 = 0 Then
                            StX1 = stPreLineRng(i).StPoint.ptX
                            StY1 = stPreLineRng(i).StPoint.ptY
                            EnX2 = stPreLineRng(i).EnPoint.ptX
                            EnY2 = stPreLineRng(i).EnPoint.ptY

                            ArCnt2 = i

                        ElseIf ObjCnt = 1 Then
                            ' The new tip (StX2, StY2) is back at the seed's start, so the closing
                            ' point is written, the rest of the row is cleared and the region is
                            ' counted. For example, four segments joining (10,10), (20,10),
                            ' (20,20) and (10,20) in that order give a row of five points that
                            ' ends with (10,10) again.
                            If ArCnt1 <> 0 And Math.Abs(StX1 - StX2) < 0.1 And Math.Abs(StY1 - StY2) < 0.1 Then
                                stPolylineRng(l1, ArCnt1).ptX = StX2
                                stPolylineRng(l1, ArCnt1).ptY = StY2

                                For k = ArCnt1 + 1 To max * 2
                                    stPolylineRng(l1, k).ptX = 0
                                    stPolylineRng(l1, k).ptY = 0
                                Next
                                l1 += 1

                                If ArCnt1 > MaxArCnt Then
                                    MaxArCnt = ArCnt1
                                End If

                                If i <> max Then
                                    intAr.Add(e + 1)
                                End If
                                Exit Do
                            Else
                                ' Not closed yet: the tip moves to the far end of the segment just
                                ' appended.
                                EnX2 = StX2
                                EnY2 = StY2
                            End If
                        End If

                        ' Once 500 regions are closed, the next trace attempt shows the limit
                        ' message and ends tracing. Rows already traced are kept and counted.
                        If l1 > OptRgnNum - 1 Then
                            MessageBox.Show("対象領域が規定値の" & OptRgnNum & "を超えています。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit For
                        End If

                        ObjCnt = 0

                        ' Finds the first segment, other than the last one used, whose start or
                        ' failing that whose end lies within 0.1 of the tip. The matched end is
                        ' appended and the other end becomes the next tip. On a walk's first
                        ' match, the seed's start is written first at slot 0 and the seed is
                        ' marked used.
                        For e = 0 To max
                            If e <> ArCnt2 Then
                                EnX1 = stPreLineRng(e).StPoint.ptX
                                EnY1 = stPreLineRng(e).StPoint.ptY
                                If Math.Abs(EnX2 - EnX1) < 0.1 And Math.Abs(EnY2 - EnY1) < 0.1 Then
                                    If ArCnt1 = 0 Then
                                        stPolylineRng(l1, 0).ptX = StX1
                                        stPolylineRng(l1, 0).ptY = StY1
                                        ArCnt1 += 1

                                        intAr.Add(i)
                                    End If
                                    stPolylineRng(l1, ArCnt1).ptX = EnX1
                                    stPolylineRng(l1, ArCnt1).ptY = EnY1
                                    intAr.Add(e)

                                    StX2 = stPreLineRng(e).EnPoint.ptX
                                    StY2 = stPreLineRng(e).EnPoint.ptY

                                    ArCnt1 += 1
                                    ObjCnt = 1
                                    ArCnt2 = e
                                    Exit For
                                Else
                                    ' (0,0) in StX2, StY2 means that no next segment was found. It
                                    ' is reset for every candidate, so after a scan without a
                                    ' match it stays (0,0).
                                    StX2 = 0
                                    StY2 = 0
                                    EnX1 = stPreLineRng(e).EnPoint.ptX
                                    EnY1 = stPreLineRng(e).EnPoint.ptY

                                    If Math.Abs(EnX2 - EnX1) < 0.1 And Math.Abs(EnY2 - EnY1) < 0.1 Then
                                        If ArCnt1 = 0 Then
                                            stPolylineRng(l1, 0).ptX = StX1
                                            stPolylineRng(l1, 0).ptY = StY1
                                            ArCnt1 += 1

                                            intAr.Add(i)
                                        End If
                                        stPolylineRng(l1, ArCnt1).ptX = EnX1
                                        stPolylineRng(l1, ArCnt1).ptY = EnY1
                                        intAr.Add(e)

                                        StX2 = stPreLineRng(e).StPoint.ptX
                                        StY2 = stPreLineRng(e).StPoint.ptY

                                        ArCnt1 += 1
                                        ObjCnt = 1
                                        ArCnt2 = e
                                        Exit For
                                    Else
                                        StX2 = 0
                                        StY2 = 0
                                    End If
                                End If
                            End If
                        Next

                        ' Dead end: the partial row is cleared back to (0,0) so it reads as empty.
                        ' ObjCnt stays 0, so the walk stops, and l1 is unchanged so the next seed
                        ' reuses the row. Segments the walk touched stay marked as used.
                        If StX2 = 0 And StY2 = 0 And ArCnt1 = 0 Then
                            stPolylineRng(l1, 0).ptX = 0
                            stPolylineRng(l1, 0).ptY = 0
                        ElseIf StX2 = 0 And StY2 = 0 And ArCnt1 > 0 Then
                            For e = 0 To ArCnt1 - 1
                                stPolylineRng(l1, e).ptX = 0
                                stPolylineRng(l1, e).ptY = 0
                            Next
                        End If
                        ii += 1
                    Loop

                End If
            Next

        End If

        ' Only fully closed loops are counted.
        iRgnNum = l1

        ' Sixth stage: copy each region into stPolylineRngIrk in an order chosen by
        ' MyCal.ChckLine. The Ireko step below reads only these reordered rows.
        If stPolylineRng IsNot Nothing Then
            'Irekoの作成メソッド 閉塞領域の辺一覧を基に以下の点を考慮、全置換する。
            '１）閉塞領域線の向きを定義
            '３）順不動で外周（一番外にある閉塞領域）を作成する。
            '４）同様に内容領域を順不同に作成し、外周領域にかけ合わせ、内側かを判定する。
            '５）上記にて一番外側を特定し、Irekoを作成してデータ配列に保存する。
            Dim ss1() As Line
            Dim ss3() As POINT

            ii = stPolylineRng.GetLength(0) - 1
            ReDim stPolylineRngIrk(ii, stPolylineRng.GetLength(1) - 1)

            For e = 0 To ii               '閉塞領域線の向きを定義（閉塞の塊毎）
                i = -1
                For c = 0 To stPolylineRng.GetLength(1) - 1
                    ' i ends as the index of the last point before the (0,0) terminator, or -1 for
                    ' an empty row.
                    If stPolylineRng(e, c).ptX = 0 And stPolylineRng(e, c).ptY = 0 Then Exit For
                    i += 1
                Next
                ' Rows with fewer than three points are not copied and stay all (0,0) in
                ' stPolylineRngIrk.
                If i > 1 Then
                    ReDim ss1(i)
                    ReDim ss3(i)

                    ' ss1 turns the point row into segments: each point starts one segment and
                    ' ends the previous one, and the last segment leads back to point 0. ss3 keeps
                    ' the points for the copy.
                    For c = 0 To i
                        ss3(c).ptX = stPolylineRng(e, c).ptX
                        ss3(c).ptY = stPolylineRng(e, c).ptY
                        If c = 0 Then
                            StX1 = stPolylineRng(e, c).ptX
                            StY1 = stPolylineRng(e, c).ptY
                            ss1(0).StPoint.ptX = StX1
                            ss1(0).StPoint.ptY = StY1
                            ss1(i).EnPoint.ptX = StX1
                            ss1(i).EnPoint.ptY = StY1
                        Else
                            StX1 = stPolylineRng(e, c).ptX
                            StY1 = stPolylineRng(e, c).ptY
                            ss1(c - 1).EnPoint.ptX = StX1
                            ss1(c - 1).EnPoint.ptY = StY1
                            ss1(c).StPoint.ptX = StX1
                            ss1(c).StPoint.ptY = StY1
                        End If

                    Next

                    ' LineBoundary(i) is called before the Bound arrays are filled with the i + 1
                    ' segments, and LengthDft is set before ChckLine, which then reads that
                    ' boundary.
                    Calculation2D.LineBoundary(i)

                    For c = 0 To i
                        MyCal.BoundX1(c) = ss1(c).StPoint.ptX
                        MyCal.BoundY1(c) = ss1(c).StPoint.ptY
                        MyCal.BoundX2(c) = ss1(c).EnPoint.ptX
                        MyCal.BoundY2(c) = ss1(c).EnPoint.ptY
                    Next

                    MyCal.LengthDft = 100

                    ' Copies the traced order when ChckLine returns True and the reversed order
                    ' when it returns False.
                    If MyCal.ChckLine() = True Then '向きが逆だったら入れ替え
                        For c = 0 To i
                            StX1 = ss3(c).ptX
                            StY1 = ss3(c).ptY

                            stPolylineRngIrk(e, c).ptX = StX1
                            stPolylineRngIrk(e, c).ptY = StY1
                        Next
                    Else
                        For c = 0 To i
                            StX1 = ss3(c).ptX
                            StY1 = ss3(c).ptY

                            stPolylineRngIrk(e, i - c).ptX = StX1
                            stPolylineRngIrk(e, i - c).ptY = StY1

                        Next
                    End If

                End If
            Next

            ' Seventh stage, run only with Ireko: find a region that contains other whole regions,
            ' store it in stPolylineOt and the contained ones in stPolylineIn, and build the model
            ' from them.
            If Ireko = True Then
                ii = stPolylineRngIrk.GetLength(0) - 1
                For e = 0 To ii               '閉塞領域線の向きを定義（閉塞の塊毎）
                    ' int3 has room for every row index and is trimmed to the nested count below.
                    ReDim int3(ii)
                    i = -1
                    For c = 0 To stPolylineRngIrk.GetLength(1) - 1
                        If stPolylineRngIrk(e, c).ptX = 0 And stPolylineRngIrk(e, c).ptY = 0 Then Exit For
                        i += 1
                    Next
                    ' Counts the row and builds its segments in the same way as the orientation
                    ' step, now for the reordered row of candidate e.
                    If i > 1 Then
                        ReDim ss1(i)
                        For c = 0 To i
                            If c = 0 Then
                                StX1 = stPolylineRngIrk(e, c).ptX
                                StY1 = stPolylineRngIrk(e, c).ptY
                                ss1(0).StPoint.ptX = StX1
                                ss1(0).StPoint.ptY = StY1
                                ss1(i).EnPoint.ptX = StX1
                                ss1(i).EnPoint.ptY = StY1
                            Else
                                StX1 = stPolylineRngIrk(e, c).ptX
                                StY1 = stPolylineRngIrk(e, c).ptY
                                ss1(c - 1).EnPoint.ptX = StX1
                                ss1(c - 1).EnPoint.ptY = StY1
                                ss1(c).StPoint.ptX = StX1
                                ss1(c).StPoint.ptY = StY1
                            End If

                        Next

                        Calculation2D.LineBoundary(i)
                        For c = 0 To i
                            MyCal.BoundX1(c) = ss1(c).StPoint.ptX
                            MyCal.BoundY1(c) = ss1(c).StPoint.ptY
                            MyCal.BoundX2(c) = ss1(c).EnPoint.ptX
                            MyCal.BoundY2(c) = ss1(c).EnPoint.ptY
                        Next
                        ' Region e is loaded as the Bound polygon. Every other region c whose
                        ' points all pass JdgPntInPoly3 against it is recorded in int3 as nested.
                        ' l1 is reused here as the count of nested regions.
                        l1 = 0
                        For c = 0 To ii
                            If c <> e Then
                                max = -1
                                For jj = 0 To stPolylineRngIrk.GetLength(1) - 1
                                    If stPolylineRngIrk(c, jj).ptX = 0 And stPolylineRngIrk(c, jj).ptY = 0 Then Exit For
                                    max += 1
                                Next
                                ' Rows with fewer than two points are ignored, including the rows
                                ' left empty by the orientation step.
                                If max > 0 Then
                                    k = 0
                                    For jj = 0 To max
                                        StX1 = stPolylineRngIrk(c, jj).ptX
                                        StY1 = stPolylineRngIrk(c, jj).ptY
                                        ' A single vertex outside e marks region c as not nested.
                                        If MyCal.JdgPntInPoly3(StX1, StY1) = False Then
                                            If MyCal.JdgPntInPoly3(StX1, StY1) = False Then
                                                k = 1
                                            End If
                                        End If
                                    Next

                                    If k = 0 Then
                                        int3(l1) = c
                                        l1 += 1
                                    End If
                                End If
                            End If
                        Next
                        ' Trimmed to the nested count; with none it becomes empty and region e is
                        ' passed over.
                        ReDim Preserve int3(l1 - 1)
                        ' Only the first region e that contains at least one other region is used;
                        ' the Exit For below ends the search after it.
                        If l1 > 0 Then
                            ' stPolylineOt takes the outer region's points 0 to i, without the
                            ' terminator.
                            ReDim stPolylineOt(i)

                            For c = 0 To i
                                stPolylineOt(c).ptX = stPolylineRngIrk(e, c).ptX
                                stPolylineOt(c).ptY = stPolylineRngIrk(e, c).ptY
                            Next

                            ' stPolylineIn gets one row per nested region, in the order of their
                            ' region indices. Rows are copied at full width, so their (0,0)
                            ' terminators are kept.
                            ReDim stPolylineIn(l1 - 1, stPolylineRngIrk.GetLength(1) - 1)
                            l = 0
                            For c = 0 To ii
                                For kk = 0 To l1 - 1
                                    If int3(kk) = c Then
                                        For jj = 0 To stPolylineRngIrk.GetLength(1) - 1
                                            stPolylineIn(l, jj).ptX = stPolylineRngIrk(c, jj).ptX
                                            stPolylineIn(l, jj).ptY = stPolylineRngIrk(c, jj).ptY
                                        Next
                                        l += 1
                                    End If
                                Next
                            Next
                            MessageBox.Show("入れ子領域を作成しました。", "通知")

                            ' ModelWork.SolidMake is tried up to 20 times (ff 0 to 19), first with
                            ' RgnFlg 0 and then with 1. The loop ends as soon as SolidMake reports
                            ' success and SansyaMain returns RoopCnt = 1. ff is reset here to
                            ' count the attempts.
                            ff = 0
                            IrkFlg = False
                            Do Until (cCondition = True And RoopCnt = 1) Or ff > 19
                                If ff = 0 Then RgnFlg = 0 Else RgnFlg = 1
                                cCondition = False
                                ModelWork.SolidMake(cCondition, RgnFlg, ff)
                                ff += 1
                                ' Before SansyaMain, stRange2 is stripped of repeated points
                                ' within 0.001: a first point equal to the last is dropped, and so
                                ' is any point equal to the one before it. For example, P, Q, Q,
                                ' R, P becomes Q, R, P.
                                If cCondition = True And stRange2 IsNot Nothing Then
                                    ReDim ss3(UBound(stRange2))

                                    l = 0
                                    For i = 0 To UBound(stRange2)
                                        If i = 0 Then
                                            If Math.Abs(stRange2(0).ptX - stRange2(UBound(stRange2)).ptX) < 0.001 And Math.Abs(stRange2(0).ptY - stRange2(UBound(stRange2)).ptY) < 0.001 Then
                                            Else
                                                ss3(l).ptX = stRange2(0).ptX
                                                ss3(l).ptY = stRange2(0).ptY
                                                l += 1
                                            End If
                                        Else
                                            If Math.Abs(stRange2(i).ptX - stRange2(i - 1).ptX) < 0.001 And Math.Abs(stRange2(i).ptY - stRange2(i - 1).ptY) < 0.001 Then
                                            Else
                                                ss3(l).ptX = stRange2(i).ptX
                                                ss3(l).ptY = stRange2(i).ptY
                                                l += 1
                                            End If
                                        End If
                                    Next
                                    ReDim Preserve ss3(l - 1)

                                    RoopCnt = 0
                                    ' RoopCnt is set to 0 before the call and read afterwards as
                                    ' the loop's success signal.
                                    ModelWork.SansyaMain(ss3, RoopCnt)

                                    ' IrkFlg records that SansyaMain was reached at least once,
                                    ' even if the attempt did not end with RoopCnt = 1.
                                    IrkFlg = True

                                End If
                            Loop

                            ' Running out of attempts without success shows the failure message and
                            ' leaves the method.
                            If Not (cCondition = True And RoopCnt = 1) Then
                                MessageBox.Show("内側の領域算出に失敗しました。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                                Exit Sub
                            End If
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Traces one closed loop through the segments in stLine, starting with the seed segment
    ''' stPreLine, and returns its points: the seed's start, each joined endpoint in order, and the
    ''' closing point. FnshCnt is the index of the closing point, or -1 when the walk did not close.
    ''' It uses the same deduplication and endpoint walk as ParaLineMake but writes nothing shared.
    ''' </summary>
    Public Function MakeRng(stPreLine As Line, stLine() As Line, ByRef FnshCnt As Integer) As POINT()

        Dim DBData(5) As Double
        Dim c As Integer, ii As Integer, max As Integer
        Dim StX1 As Double, StY1 As Double, EnX1 As Double, EnY1 As Double
        Dim StX2 As Double, StY2 As Double, EnX2 As Double, EnY2 As Double
        Dim k As Integer, Cal1 As Integer, ObjCnt As Integer
        Dim SelectCnt As Integer, LoopCnt As Integer
        Dim stPreLineRng() As Line
        Dim SelectLineRng() As POINT
        Dim intAr As New List(Of Integer)

        ' Stays -1 unless the walk returns to the seed's start.
        FnshCnt = -1

        max = UBound(stLine)

        ReDim stPreLineRng(max)

        intAr.Clear()
        k = 0

        ' Same deduplication as in ParaLineMake: repeats and reversed repeats within 0.01 are
        ' skipped, and zero-length segments are dropped.
        For c = 0 To max
            If intAr.Contains(c) = False Then
                StX1 = stLine(c).StPoint.ptX
                StY1 = stLine(c).StPoint.ptY
                EnX1 = stLine(c).EnPoint.ptX
                EnY1 = stLine(c).EnPoint.ptY
                Cal1 = 0

                If Math.Abs(EnX1 - StX1) < 0.01 And Math.Abs(EnY1 - StY1) < 0.01 Then
                    Cal1 = 1
                End If

                For ii = 0 To max
                    StX2 = stLine(ii).StPoint.ptX
                    StY2 = stLine(ii).StPoint.ptY
                    EnX2 = stLine(ii).EnPoint.ptX
                    EnY2 = stLine(ii).EnPoint.ptY

                    If c <> ii Then
                        If Math.Abs(StX1 - StX2) < 0.01 And Math.Abs(StY1 - StY2) < 0.01 And Math.Abs(EnX1 - EnX2) < 0.01 And Math.Abs(EnY1 - EnY2) < 0.01 Then
                            intAr.Add(ii)
                        ElseIf Math.Abs(StX1 - EnX2) < 0.01 And Math.Abs(StY1 - EnY2) < 0.01 And Math.Abs(EnX1 - StX2) < 0.01 And Math.Abs(EnY1 - StY2) < 0.01 Then
                            intAr.Add(ii)

                        End If
                    End If
                Next

                If Cal1 = 0 Then
                    stPreLineRng(k).StPoint.ptX = StX1
                    stPreLineRng(k).StPoint.ptY = StY1
                    stPreLineRng(k).EnPoint.ptX = EnX1
                    stPreLineRng(k).EnPoint.ptY = EnY1
                    k += 1
                End If
            End If
        Next

        ReDim Preserve stPreLineRng(k - 1)
        max = UBound(stPreLineRng)

        ' Room for twice the segment count plus one points. With an empty stLine the loop below
        ' does not run, and the result is trimmed to a single (0,0) point with FnshCnt still -1.
        If max = -1 Then
            ReDim SelectLineRng(-1)
        Else
            ReDim SelectLineRng(max * 2)
        End If

        SelectCnt = 0
        LoopCnt = 0
        Cal1 = 0
        ObjCnt = 0

        ' Walks at most one step per segment. Cal1 = 1 means the last scan found a next segment.
        ' ObjCnt is the number of points written and is also the index of the next slot.
        Do While Cal1 = 1 Or ObjCnt = 0      '領域を構成する点を抽出
            If LoopCnt = max + 1 Then Exit Do

            If ObjCnt = 0 Then
                StX1 = stPreLine.StPoint.ptX
                StY1 = stPreLine.StPoint.ptY
                EnX2 = stPreLine.EnPoint.ptX
                EnY2 = stPreLine.EnPoint.ptY

                ' The seed's index is found by exact coordinate equality, not by tolerance. If no
                ' deduplicated segment matches, SelectCnt keeps 0 and segment 0 is the one left
                ' out of the first scan.
                For c = 0 To max
                    If StX1 = stPreLineRng(c).StPoint.ptX And StY1 = stPreLineRng(c).StPoint.ptY And EnX2 = stPreLineRng(c).EnPoint.ptX And EnY2 = stPreLineRng(c).EnPoint.ptY Then
                        SelectCnt = c
                    End If
                Next
            ElseIf Cal1 = 1 Then
                ' Closing: the tip is back within 0.1 of the seed's start, so that point is
                ' written last and its index is reported in FnshCnt.
                If ObjCnt <> 0 And Math.Abs(StX1 - StX2) < 0.1 And Math.Abs(StY1 - StY2) < 0.1 Then
                    SelectLineRng(ObjCnt).ptX = StX2
                    SelectLineRng(ObjCnt).ptY = StY2
                    FnshCnt = ObjCnt
                    Exit Do
                Else
                    EnX2 = StX2
                    EnY2 = StY2
                End If
            End If

            Cal1 = 0

            ' Scans for a segment, other than the last one used, whose start or else whose end
            ' touches the tip within 0.1. The matched end is appended and the other end becomes
            ' the new tip.
            For ii = 0 To max
                If ii <> SelectCnt Then
                    EnX1 = stPreLineRng(ii).StPoint.ptX
                    EnY1 = stPreLineRng(ii).StPoint.ptY
                    If Math.Abs(EnX2 - EnX1) < 0.1 And Math.Abs(EnY2 - EnY1) < 0.1 Then
                        If ObjCnt = 0 Then
                            SelectLineRng(0).ptX = StX1
                            SelectLineRng(0).ptY = StY1
                            ObjCnt += 1
                        End If
                        SelectLineRng(ObjCnt).ptX = EnX1
                        SelectLineRng(ObjCnt).ptY = EnY1

                        StX2 = stPreLineRng(ii).EnPoint.ptX
                        StY2 = stPreLineRng(ii).EnPoint.ptY
                        EnX1 = stPreLineRng(ii).StPoint.ptX
                        EnY1 = stPreLineRng(ii).StPoint.ptY

                        ObjCnt += 1
                        Cal1 = 1
                        SelectCnt = ii
                        Exit For
                    Else
                        StX2 = 0
                        StY2 = 0

                        EnX1 = stPreLineRng(ii).EnPoint.ptX
                        EnY1 = stPreLineRng(ii).EnPoint.ptY
                        If Math.Abs(EnX2 - EnX1) < 0.1 And Math.Abs(EnY2 - EnY1) < 0.1 Then
                            If ObjCnt = 0 Then
                                SelectLineRng(0).ptX = StX1
                                SelectLineRng(0).ptY = StY1
                                ObjCnt += 1
                            End If
                            SelectLineRng(ObjCnt).ptX = EnX1
                            SelectLineRng(ObjCnt).ptY = EnY1

                            StX2 = stPreLineRng(ii).StPoint.ptX
                            StY2 = stPreLineRng(ii).StPoint.ptY

                            ObjCnt += 1
                            Cal1 = 1
                            SelectCnt = ii
                            Exit For
                        Else
                            StX2 = 0
                            StY2 = 0
                        End If
                    End If
                End If
            Next


            ' No next segment: the points written so far are cleared. Because Cal1 is now 0 the
            ' walk ends, unless nothing had been written yet, in which case the same first scan
            ' repeats until the step limit.
            If StX2 = 0 And StY2 = 0 And ObjCnt = 0 Then
                SelectLineRng(0).ptX = 0
                SelectLineRng(0).ptY = 0
            ElseIf StX2 = 0 And StY2 = 0 And ObjCnt > 0 Then
                For ii = 0 To ObjCnt - 1
                    SelectLineRng(ii).ptX = 0
                    SelectLineRng(ii).ptY = 0
                Next
            End If
            LoopCnt += 1
        Loop

        ' The result keeps ObjCnt + 1 entries; after a dead end they are all (0,0).
        ReDim Preserve SelectLineRng(ObjCnt)

        MakeRng = SelectLineRng

    End Function

    ''' <summary>
    ''' Tests whether region row i has an edge parallel to its first edge (point 0 to point 1) at a
    ''' spacing within the wall range, where the first edge's midpoint maps onto that edge. T is the
    ''' index of the last point to use. Edge k runs from point k to point k + 1, and edge T wraps
    ''' back to point 0. Returns False when no edge qualifies.
    ''' </summary>
    Public Function WlineCHK(i As Integer, T As Integer) As Boolean
        Dim StX1 As Double, StY1 As Double
        Dim EnX2 As Double, EnY2 As Double
        Dim EnX1 As Double, EnY1 As Double
        Dim StX2 As Double, StY2 As Double
        Dim Cal1 As Double
        Dim k As Integer
        Dim px1 As Double, py1 As Double, px2 As Double, py2 As Double

        StX1 = stPolylineRng(i, 0).ptX
        StY1 = stPolylineRng(i, 0).ptY
        EnX2 = stPolylineRng(i, 1).ptX
        EnY2 = stPolylineRng(i, 1).ptY

        WlineCHK = False

        ' Edge 0 is the first edge itself. Its spacing is 0, so it passes only if MinWallWdth is
        ' at most 0.0001.
        For k = 0 To T
            If k <> T Then
                EnX1 = stPolylineRng(i, k).ptX
                EnY1 = stPolylineRng(i, k).ptY
                StX2 = stPolylineRng(i, k + 1).ptX
                StY2 = stPolylineRng(i, k + 1).ptY
            Else
                EnX1 = stPolylineRng(i, T).ptX
                EnY1 = stPolylineRng(i, T).ptY
                StX2 = stPolylineRng(i, 0).ptX
                StY2 = stPolylineRng(i, 0).ptY
            End If

            If MyCal.JdgParallelL(StX1, StY1, EnX2, EnY2, EnX1, EnY1, StX2, StY2) Then
                ' The spacing is the LineSegDst distance from point 0 of the region to edge k. It
                ' must lie between MinWallWdth and MaxColumnWidth, each widened by 0.0001.
                Cal1 = MyCal.LineSegDst(StX1, StY1, EnX1, EnY1, StX2, StY2)

                If Cal1 >= MinWallWdth - 0.0001 And Cal1 <= MaxColumnWidth + 0.0001 Then
                    ' px1, py1 is the midpoint of the first edge, which must map onto edge k for
                    ' the test to pass.
                    px1 = (StX1 + EnX2) / 2
                    py1 = (StY1 + EnY2) / 2
                    px2 = MyCal.NormalPntToSegLineC(px1, py1, EnX1, EnY1, StX2, StY2).ptX
                    py2 = MyCal.NormalPntToSegLineC(px1, py1, EnX1, EnY1, StX2, StY2).ptY

                    If MyCal.JdgLineSegPointL(px2, py2, EnX1, EnY1, StX2, StY2) Then
                        Return True
                    End If
                End If

            End If
        Next

    End Function

    ''' <summary>
    ''' Lays a base hatch line for the current LnAngl across a box around all regions in
    ''' stPolylineRng, works out the step between hatch lines and how many are needed, and passes
    ''' these to EachSepMake1 for 0, 90 and 180 degrees or to EachSepMake2 for other angles. GrpPtch
    ''' and LnPtch are measured square to the lines, so slanted cases divide them by the sine or
    ''' cosine of the angle. Angles above 180 match no branch, and an empty stPolylineRng draws
    ''' nothing.
    ''' </summary>
    Public Sub HatchMake()
        Dim CalX1 As Double, CalY1 As Double, CalX2 As Double, CalY2 As Double
        Dim k As Integer, max As Integer
        Dim i As Integer, ii As Integer, i2 As Integer
        Dim TrnsAnglGPtch As Double, TrnsAnglLPtch As Double
        Dim Depth As Double
        Dim ObjFlg As Integer
        Dim StRgnX As Double, StRgnY As Double
        Dim EnRgnX As Double, EnRgnY As Double
        Dim RptNum As Integer

        ObjFlg = 0

        If stPolylineRng IsNot Nothing Then
            max = stPolylineRng.GetLength(0) - 1

            StRgnX = 1000000.0
            EnRgnX = -1000000.0
            StRgnY = 1000000.0
            EnRgnY = -1000000.0

            ' Bounding box of every region. It starts at plus and minus 1000000 so that the first
            ' point sets it.
            For k = 0 To max
                ii = -1
                For i2 = 0 To stPolylineRng.GetLength(1) - 1
                    If stPolylineRng(k, i2).ptX = 0 And stPolylineRng(k, i2).ptY = 0 Then Exit For
                    ii += 1
                Next

                If ii > 0 Then
                    ObjFlg = 1

                    ' Points 0 to ii - 1 are visited. The last point ii repeats point 0 in rows
                    ' traced by ParaLineMake, so the box is still complete. A row of exactly two
                    ' points adds nothing, yet still sets ObjFlg.
                    For i = 1 To ii - 1
                        CalX1 = stPolylineRng(k, i - 1).ptX
                        CalY1 = stPolylineRng(k, i - 1).ptY
                        CalX2 = stPolylineRng(k, i).ptX
                        CalY2 = stPolylineRng(k, i).ptY

                        If CalX1 < StRgnX Then StRgnX = CalX1
                        If CalX2 < StRgnX Then StRgnX = CalX2
                        If CalX1 > EnRgnX Then EnRgnX = CalX1
                        If CalX2 > EnRgnX Then EnRgnX = CalX2

                        If CalY1 < StRgnY Then StRgnY = CalY1
                        If CalY2 < StRgnY Then StRgnY = CalY2
                        If CalY1 > EnRgnY Then EnRgnY = CalY1
                        If CalY2 > EnRgnY Then EnRgnY = CalY2

                    Next
                End If
            Next

            ' The box is widened by uneven margins: 1.0001 on the left, 2.0001 on the right,
            ' 10.0001 below and 12.0001 above.
            StRgnX -= 1.0001
            EnRgnX += 2.0001
            StRgnY -= 10.0001
            EnRgnY += 12.0001

            If ObjFlg = 1 Then
                ' 0 and 180 degrees share the horizontal case because they give the same line
                ' direction.
                If LnAngl = 0 Or LnAngl = 180 Then  '線の角度で分取り
                    BaseLine.StPoint.ptX = StRgnX
                    BaseLine.StPoint.ptY = StRgnY
                    BaseLine.EnPoint.ptX = EnRgnX
                    BaseLine.EnPoint.ptY = StRgnY

                    TrnsAnglGPtch = GrpPtch
                    TrnsAnglLPtch = LnPtch
                    ' Horizontal hatching: lines step upward by GrpPtch from the bottom edge. For
                    ' example, a box 95 high with GrpPtch 10 gives Floor(9.5) + 1 = 10, and
                    ' EachSepMake1 draws indices 0 to 10, eleven lines.
                    RptNum = Math.Floor((EnRgnY - StRgnY) / TrnsAnglGPtch) + 1.0
                    EachSepMake1(RptNum, TrnsAnglGPtch, TrnsAnglLPtch, 0)

                ElseIf LnAngl <= 45 Then
                    ' Up to 45 degrees: the base runs from the bottom-left corner across the full
                    ' box width, rising by the width times tan(LnAngl).
                    BaseLine.StPoint.ptX = StRgnX
                    BaseLine.StPoint.ptY = StRgnY
                    BaseLine.EnPoint.ptX = StRgnX + (EnRgnX - StRgnX)
                    BaseLine.EnPoint.ptY = StRgnY + (EnRgnX - StRgnX) * Math.Tan(MyCal.DegToRad(LnAngl))

                    ' Parallel lines at perpendicular spacing p lie p / cos(angle) apart
                    ' vertically. For example, 30 degrees and GrpPtch 10 give about 11.55.
                    TrnsAnglLPtch = LnPtch / Math.Cos(MyCal.DegToRad(LnAngl))
                    TrnsAnglGPtch = GrpPtch / Math.Cos(MyCal.DegToRad(LnAngl))

                    ' RptNum counts steps over the box height, and the horizontal spacing Depth =
                    ' GrpPtch / sin(angle) counts steps over the width. The larger count is used
                    ' so that the copies shifted both ways from the base reach every corner.
                    RptNum = Math.Abs(Math.Floor((EnRgnY - StRgnY) / TrnsAnglGPtch)) + 1

                    Depth = GrpPtch / Math.Sin(MyCal.DegToRad(LnAngl))
                    If RptNum < Math.Abs(Math.Floor((EnRgnX - StRgnX) / Depth)) + 1 Then
                        RptNum = Math.Abs(Math.Floor((EnRgnX - StRgnX) / Depth)) + 1
                    End If

                    ' EachSepMake2 shifts copies of the base both up and down, because a slanted
                    ' base from a corner leaves part of the box on each side of it.
                    EachSepMake2(RptNum, TrnsAnglGPtch, TrnsAnglLPtch, 0)

                ElseIf LnAngl < 90 Then
                    ' Between 45 and 90 degrees the base rises across the full box height from the
                    ' bottom-left corner, and copies are shifted sideways by the horizontal
                    ' spacing p / sin(angle).
                    BaseLine.StPoint.ptX = StRgnX
                    BaseLine.StPoint.ptY = StRgnY
                    BaseLine.EnPoint.ptX = StRgnX + (EnRgnY - StRgnY) * Math.Tan(MyCal.DegToRad(90 - LnAngl))
                    BaseLine.EnPoint.ptY = StRgnY + (EnRgnY - StRgnY)

                    TrnsAnglLPtch = LnPtch / Math.Sin(MyCal.DegToRad(LnAngl))
                    TrnsAnglGPtch = GrpPtch / Math.Sin(MyCal.DegToRad(LnAngl))  '縦線分取り

                    RptNum = Math.Abs(Math.Floor((EnRgnX - StRgnX) / TrnsAnglGPtch)) + 1

                    Depth = GrpPtch / Math.Cos(MyCal.DegToRad(LnAngl))
                    If RptNum < Math.Abs(Math.Floor((EnRgnY - StRgnY) / Depth)) + 1 Then
                        RptNum = Math.Abs(Math.Floor((EnRgnY - StRgnY) / Depth)) + 1
                    End If

                    EachSepMake2(RptNum, TrnsAnglGPtch, TrnsAnglLPtch, 90)

                ElseIf LnAngl = 90 Then
                    ' Vertical hatching: the base lies on the left edge and copies step right by
                    ' GrpPtch.
                    BaseLine.StPoint.ptX = StRgnX
                    BaseLine.StPoint.ptY = StRgnY
                    BaseLine.EnPoint.ptX = StRgnX
                    BaseLine.EnPoint.ptY = EnRgnY

                    TrnsAnglGPtch = GrpPtch
                    TrnsAnglLPtch = LnPtch

                    RptNum = Math.Floor((EnRgnX - StRgnX) / TrnsAnglGPtch) + 1

                    EachSepMake1(RptNum, TrnsAnglGPtch, TrnsAnglLPtch, 90)

                ElseIf LnAngl <= 135 Then
                    ' From 90 to 135 degrees the base starts at the bottom-right corner and leans
                    ' left across the box height by the height times tan(LnAngl - 90). The spacing
                    ' uses the sine of 180 - LnAngl, and copies shift sideways.
                    BaseLine.StPoint.ptX = StRgnX + (EnRgnX - StRgnX)
                    BaseLine.StPoint.ptY = StRgnY
                    BaseLine.EnPoint.ptX = StRgnX + (EnRgnX - StRgnX) - (EnRgnY - StRgnY) * Math.Tan(MyCal.DegToRad(90 - (180 - LnAngl)))
                    BaseLine.EnPoint.ptY = StRgnY + (EnRgnY - StRgnY)

                    TrnsAnglLPtch = LnPtch / Math.Sin(MyCal.DegToRad(180 - LnAngl))
                    TrnsAnglGPtch = GrpPtch / Math.Sin(MyCal.DegToRad(180 - LnAngl))

                    RptNum = Math.Abs(Math.Floor((EnRgnX - StRgnX) / TrnsAnglGPtch)) + 1

                    Depth = GrpPtch / Math.Cos(MyCal.DegToRad(180 - LnAngl))
                    If RptNum < Math.Abs(Math.Floor((EnRgnY - StRgnY) / Depth)) + 1 Then
                        RptNum = Math.Abs(Math.Floor((EnRgnY - StRgnY) / Depth)) + 1
                    End If
                    EachSepMake2(RptNum, TrnsAnglGPtch, TrnsAnglLPtch, 90)

                ElseIf LnAngl < 180 Then
                    ' Above 135 degrees the base runs from the bottom-right corner to the left
                    ' edge, rising by the width times tan(180 - LnAngl), and copies step
                    ' vertically by p / cos(180 - LnAngl).
                    BaseLine.StPoint.ptX = StRgnX + (EnRgnX - StRgnX)
                    BaseLine.StPoint.ptY = StRgnY
                    BaseLine.EnPoint.ptX = StRgnX
                    BaseLine.EnPoint.ptY = StRgnY + (EnRgnX - StRgnX) * Math.Tan(MyCal.DegToRad(90 - (LnAngl - 90)))

                    TrnsAnglLPtch = LnPtch / Math.Cos(MyCal.DegToRad(180 - LnAngl))
                    TrnsAnglGPtch = GrpPtch / Math.Cos(MyCal.DegToRad(180 - LnAngl))

                    RptNum = Math.Abs(Math.Floor((EnRgnY - StRgnY) / TrnsAnglGPtch)) + 1

                    Depth = GrpPtch / Math.Sin(MyCal.DegToRad(180 - LnAngl))
                    If RptNum < Math.Abs(Math.Floor((EnRgnX - StRgnX) / Depth)) + 1 Then
                        RptNum = Math.Abs(Math.Floor((EnRgnX - StRgnX) / Depth)) + 1
                    End If

                    EachSepMake2(RptNum, TrnsAnglGPtch, TrnsAnglLPtch, 0)

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Cuts the hatch line from (X1, Y1) to (X2, Y2) against every edge of every region in
    ''' stPolylineRng. It returns the start point followed by the crossing points in order of
    ''' distance from the start. The array has one slot per region row, and unused slots stay (0,0),
    ''' which the EachSepMake methods count as empty. With no crossings the whole array is (0,0),
    ''' without even the start point.
    ''' </summary>
    Public Function HtchSepMake(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As POINT()

        Dim i As Integer, ii As Integer, k As Integer, k3 As Integer
        Dim ReD As Integer
        Dim stPolylineOt2(), stPolylineOt4() As POINT
        Dim HD() As Double, NN As Integer
        Dim imax As Integer
        Dim dble1 As Double, dble2 As Double
        Dim dble11 As Double, dble12 As Double
        Dim dbleWrk1 As Double
        Dim MinVal As Double, MinIdx As Integer

        ReDim HD(3)
        imax = stPolylineRng.GetLength(0) - 1

        ReDim stPolylineOt4(imax)
        ReD = stPolylineRng.GetLength(1) - 1
        ' Holds up to 2 x (row count - 1) + 1 crossings, collected over all regions before
        ' sorting.
        ReDim stPolylineOt2(imax * 2)

        NN = 0
        ' Each row is read up to its first (0,0) point. Edge i joins point i - 1 to point i, and
        ' since traced rows end with their start point, the last edge closes the region.
        For ii = 0 To imax           '閉塞領域.Uを構成する一対の点の数を取得
            k = -1

            For i = 0 To ReD
                If stPolylineRng(ii, i).ptX = 0 And stPolylineRng(ii, i).ptY = 0 Then
                    Exit For
                End If
                k += 1
            Next

            If k > 0 Then

                For i = 1 To k
                    dble11 = stPolylineRng(ii, i - 1).ptX
                    dble12 = stPolylineRng(ii, i - 1).ptY
                    dble1 = stPolylineRng(ii, i).ptX
                    dble2 = stPolylineRng(ii, i).ptY

                    k3 = 0
                    ' Only edges that JdgLineIntSecS accepts are intersected. LineIntSec yields
                    ' the crossing's values, and the first two are kept as x and y; HD has room
                    ' for four.
                    If MyCal.JdgLineIntSecS(X1, Y1, X2, Y2, dble11, dble12, dble1, dble2) = True Then
                        For Each dbleWrk1 In MyCal.LineIntSec(X1, Y1, X2, Y2, dble11, dble12, dble1, dble2)
                            HD(k3) = dbleWrk1
                            k3 += 1
                        Next

                        stPolylineOt2(NN).ptX = HD(0)
                        stPolylineOt2(NN).ptY = HD(1)
                        NN += 1
                    End If

                Next
            End If
        Next

        ReDim Preserve stPolylineOt2(NN - 1)

        ' Slot 0 gets the hatch line's start, so each output begins at the line's start and the
        ' crossings follow from slot 1.
        If NN <> 0 Then
            stPolylineOt4(0).ptX = X1
            stPolylineOt4(0).ptY = Y1
            k3 = 1

            ' Sorting by distance: each round takes the remaining crossing nearest the start, then
            ' moves it to (1000000, 1000000) so it is not chosen again. With crossings at
            ' distances 30, 10 and 20, the output is the start followed by 10, 20 and 30. On equal
            ' distances the lower index is taken first.
            For ii = 0 To NN - 1
                MinVal = 1000000.0

                For i = 0 To NN - 1 '始点に近い点を取得
                    dble1 = stPolylineOt2(i).ptX
                    dble2 = stPolylineOt2(i).ptY

                    dbleWrk1 = Math.Sqrt((X1 - dble1) ^ 2 + (Y1 - dble2) ^ 2)
                    If dbleWrk1 < MinVal Then
                        MinVal = dbleWrk1
                        MinIdx = i
                    End If
                Next

                For i = 0 To NN - 1
                    If i = MinIdx Then
                        stPolylineOt4(k3).ptX = stPolylineOt2(i).ptX
                        stPolylineOt4(k3).ptY = stPolylineOt2(i).ptY
                        stPolylineOt2(i).ptX = 1000000.0
                        stPolylineOt2(i).ptY = 1000000.0
                        Exit For
                    End If
                Next

                k3 += 1

            Next
        End If

        Return stPolylineOt4

    End Function

    ''' <summary>
    ''' Builds axis-aligned hatch lines for HatchMake: RptNum + 1 copies of BaseLine stepped by
    ''' TrnsAnglGPtch, up when AnglFlg is 0 and right when it is 90, and cut by HtchSepMake into
    ''' HtchLineSep1. For HtchType 2 and 3 a second set offset by TrnsAnglLPtch goes into HtchLine2
    ''' and HtchLineSep2, and for type 3 a third set offset again goes into HtchLine3 and
    ''' HtchLineSep3.
    ''' </summary>
    Public Sub EachSepMake1(RptNum As Integer, TrnsAnglGPtch As Double, TrnsAnglLPtch As Double, AnglFlg As Integer)

        Dim StX1 As Double, StY1 As Double
        Dim EnX1 As Double, EnY1 As Double
        Dim i As Integer, k As Integer, k1 As Integer
        Dim max As Integer, Cnt As Integer
        Dim imax As Integer
        Dim SepPnt() As POINT

        imax = stPolylineRng.GetLength(0) - 1

        ' Sized before any line is built: RptNum + 1 lines, each with one column per region row,
        ' which matches the length HtchSepMake returns.
        ReDim HtchLine1(RptNum)
        ReDim HtchLine2(RptNum)
        ReDim HtchLine3(RptNum)
        ReDim HtchLineSep1(RptNum, imax)
        ReDim HtchLineSep2(RptNum, imax)
        ReDim HtchLineSep3(RptNum, imax)

        For i = 0 To RptNum
            If i = 0 Then
                HtchLine1(i).StPoint.ptX = BaseLine.StPoint.ptX
                HtchLine1(i).StPoint.ptY = BaseLine.StPoint.ptY
                HtchLine1(i).EnPoint.ptX = BaseLine.EnPoint.ptX
                HtchLine1(i).EnPoint.ptY = BaseLine.EnPoint.ptY
                StX1 = HtchLine1(i).StPoint.ptX
                StY1 = HtchLine1(i).StPoint.ptY
                EnX1 = HtchLine1(i).EnPoint.ptX
                EnY1 = HtchLine1(i).EnPoint.ptY

                SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)
                Cnt = 0

                For k = 0 To UBound(SepPnt)
                    HtchLineSep1(0, k).ptX = SepPnt(k).ptX
                    HtchLineSep1(0, k).ptY = SepPnt(k).ptY
                    ' Points other than (0,0) are counted so the column count can be cut to the
                    ' longest row. HtchSepMake puts all real points first, so trimming keeps them.
                    If HtchLineSep1(0, k).ptX <> 0 Or HtchLineSep1(0, k).ptY <> 0 Then
                        Cnt += 1
                    End If
                Next
            Else
                If AnglFlg = 0 Then
                    HtchLine1(i).StPoint.ptX = BaseLine.StPoint.ptX
                    HtchLine1(i).StPoint.ptY = BaseLine.StPoint.ptY + TrnsAnglGPtch * i
                    HtchLine1(i).EnPoint.ptX = BaseLine.EnPoint.ptX
                    HtchLine1(i).EnPoint.ptY = BaseLine.EnPoint.ptY + TrnsAnglGPtch * i
                ElseIf AnglFlg = 90 Then
                    HtchLine1(i).StPoint.ptX = BaseLine.StPoint.ptX + TrnsAnglGPtch * i
                    HtchLine1(i).StPoint.ptY = BaseLine.StPoint.ptY
                    HtchLine1(i).EnPoint.ptX = BaseLine.EnPoint.ptX + TrnsAnglGPtch * i
                    HtchLine1(i).EnPoint.ptY = BaseLine.EnPoint.ptY
                End If

                StX1 = HtchLine1(i).StPoint.ptX
                StY1 = HtchLine1(i).StPoint.ptY
                EnX1 = HtchLine1(i).EnPoint.ptX
                EnY1 = HtchLine1(i).EnPoint.ptY

                SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)
                k1 = 0
                For k = 0 To UBound(SepPnt)
                    HtchLineSep1(i, k).ptX = SepPnt(k).ptX
                    HtchLineSep1(i, k).ptY = SepPnt(k).ptY
                    If HtchLineSep1(i, k).ptX <> 0 Or HtchLineSep1(i, k).ptY <> 0 Then
                        k1 += 1
                    End If
                Next

                If k1 > Cnt Then Cnt = k1

            End If
        Next

        ' ReDim Preserve may change only the last dimension, which is the one trimmed here. If no
        ' line crossed any region, Cnt is 0 and the upper bound becomes -1.
        ReDim Preserve HtchLineSep1(RptNum, Cnt - 1)

        ' Extra line sets: each line of set two lies TrnsAnglLPtch beyond the matching line of set
        ' one, and set three lies the same distance beyond set two. For example, with steps of 10
        ' and 2 from y = 5, set one is at 5, 15, 25, set two at 7, 17, 27 and set three at 9, 19,
        ' 29.
        If HtchType = 2 Or HtchType = 3 Then
            For i = 0 To RptNum

                If AnglFlg = 0 Then
                    HtchLine2(i).StPoint.ptX = HtchLine1(i).StPoint.ptX
                    HtchLine2(i).StPoint.ptY = HtchLine1(i).StPoint.ptY + TrnsAnglLPtch
                    HtchLine2(i).EnPoint.ptX = HtchLine1(i).EnPoint.ptX
                    HtchLine2(i).EnPoint.ptY = HtchLine1(i).EnPoint.ptY + TrnsAnglLPtch
                ElseIf AnglFlg = 90 Then
                    HtchLine2(i).StPoint.ptX = HtchLine1(i).StPoint.ptX + TrnsAnglLPtch
                    HtchLine2(i).StPoint.ptY = HtchLine1(i).StPoint.ptY
                    HtchLine2(i).EnPoint.ptX = HtchLine1(i).EnPoint.ptX + TrnsAnglLPtch
                    HtchLine2(i).EnPoint.ptY = HtchLine1(i).EnPoint.ptY
                End If

                StX1 = HtchLine2(i).StPoint.ptX
                StY1 = HtchLine2(i).StPoint.ptY
                EnX1 = HtchLine2(i).EnPoint.ptX
                EnY1 = HtchLine2(i).EnPoint.ptY

                SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)

                max = 0

                For k = 0 To UBound(SepPnt)
                    HtchLineSep2(i, k).ptX = SepPnt(k).ptX
                    HtchLineSep2(i, k).ptY = SepPnt(k).ptY
                    If HtchLineSep2(i, k).ptX <> 0 Or HtchLineSep2(i, k).ptY <> 0 Then
                        max += 1
                    End If
                Next

                ' Cnt is not reset between sets, so set two keeps at least as many columns as set
                ' one.
                If max > Cnt Then Cnt = max

            Next

            ReDim Preserve HtchLineSep2(RptNum, Cnt - 1)

            If HtchType = 3 Then
                For i = 0 To RptNum
                    If AnglFlg = 0 Then
                        HtchLine3(i).StPoint.ptX = HtchLine2(i).StPoint.ptX
                        HtchLine3(i).StPoint.ptY = HtchLine2(i).StPoint.ptY + TrnsAnglLPtch
                        HtchLine3(i).EnPoint.ptX = HtchLine2(i).EnPoint.ptX
                        HtchLine3(i).EnPoint.ptY = HtchLine2(i).EnPoint.ptY + TrnsAnglLPtch
                    ElseIf AnglFlg = 90 Then
                        HtchLine3(i).StPoint.ptX = HtchLine2(i).StPoint.ptX + TrnsAnglLPtch
                        HtchLine3(i).StPoint.ptY = HtchLine2(i).StPoint.ptY
                        HtchLine3(i).EnPoint.ptX = HtchLine2(i).EnPoint.ptX + TrnsAnglLPtch
                        HtchLine3(i).EnPoint.ptY = HtchLine2(i).EnPoint.ptY
                    End If

                    StX1 = HtchLine3(i).StPoint.ptX
                    StY1 = HtchLine3(i).StPoint.ptY
                    EnX1 = HtchLine3(i).EnPoint.ptX
                    EnY1 = HtchLine3(i).EnPoint.ptY

                    SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)

                    max = 0

                    For k = 0 To UBound(SepPnt)
                        HtchLineSep3(i, k).ptX = SepPnt(k).ptX
                        HtchLineSep3(i, k).ptY = SepPnt(k).ptY
                        If HtchLineSep3(i, k).ptX <> 0 Or HtchLineSep3(i, k).ptY <> 0 Then
                            max += 1
                        End If
                    Next

                    If max > Cnt Then Cnt = max

                Next

                ReDim Preserve HtchLineSep3(RptNum, Cnt - 1)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Does the same work as EachSepMake1 for slanted hatching, but steps copies of BaseLine both
    ''' ways. Indices 0 to RptNum go up or right from the base, and indices RptNum + 2 to 2 x RptNum
    ''' + 1 go down or left, covering the part of the box on the far side of the corner-anchored
    ''' base. Index RptNum + 1 is never built and stays a zero line. The second and third sets are
    ''' offset in the positive direction only.
    ''' </summary>
    Public Sub EachSepMake2(RptNum As Integer, TrnsAnglGPtch As Double, TrnsAnglLPtch As Double, AnglFlg As Integer)

        Dim StX1 As Double, StY1 As Double
        Dim EnX1 As Double, EnY1 As Double
        Dim i As Integer, k As Integer, k1 As Integer
        Dim max As Integer, Cnt As Integer
        Dim imax As Integer
        Dim SepPnt() As POINT

        imax = stPolylineRng.GetLength(0) - 1

        ' 2 x RptNum + 2 slots hold both directions. For example, RptNum 3 gives slots 0 to 3 at
        ' offsets of 0 to 3 steps, slot 4 unused, and slots 5 to 7 at offsets of -1 to -3 steps.
        ReDim HtchLine1(RptNum * 2 + 1)
        ReDim HtchLine2(RptNum * 2 + 1)
        ReDim HtchLine3(RptNum * 2 + 1)

        ReDim HtchLineSep1(RptNum * 2 + 1, imax)
        ReDim HtchLineSep2(RptNum * 2 + 1, imax)
        ReDim HtchLineSep3(RptNum * 2 + 1, imax)

        For i = 0 To RptNum     '内側の横線作成

            If i = 0 Then
                HtchLine1(i).StPoint.ptX = BaseLine.StPoint.ptX
                HtchLine1(i).StPoint.ptY = BaseLine.StPoint.ptY
                HtchLine1(i).EnPoint.ptX = BaseLine.EnPoint.ptX
                HtchLine1(i).EnPoint.ptY = BaseLine.EnPoint.ptY
                StX1 = HtchLine1(i).StPoint.ptX
                StY1 = HtchLine1(i).StPoint.ptY
                EnX1 = HtchLine1(i).EnPoint.ptX
                EnY1 = HtchLine1(i).EnPoint.ptY

                SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)
                Cnt = 0

                For k = 0 To UBound(SepPnt)
                    HtchLineSep1(0, k).ptX = SepPnt(k).ptX
                    HtchLineSep1(0, k).ptY = SepPnt(k).ptY
                    If HtchLineSep1(0, k).ptX <> 0 Or HtchLineSep1(0, k).ptY <> 0 Then
                        Cnt += 1
                    End If
                Next
            Else
                If AnglFlg = 0 Then
                    HtchLine1(i).StPoint.ptX = BaseLine.StPoint.ptX
                    HtchLine1(i).StPoint.ptY = BaseLine.StPoint.ptY + TrnsAnglGPtch * i
                    HtchLine1(i).EnPoint.ptX = BaseLine.EnPoint.ptX
                    HtchLine1(i).EnPoint.ptY = BaseLine.EnPoint.ptY + TrnsAnglGPtch * i
                ElseIf AnglFlg = 90 Then
                    HtchLine1(i).StPoint.ptX = BaseLine.StPoint.ptX + TrnsAnglGPtch * i
                    HtchLine1(i).StPoint.ptY = BaseLine.StPoint.ptY
                    HtchLine1(i).EnPoint.ptX = BaseLine.EnPoint.ptX + TrnsAnglGPtch * i
                    HtchLine1(i).EnPoint.ptY = BaseLine.EnPoint.ptY
                End If

                StX1 = HtchLine1(i).StPoint.ptX
                StY1 = HtchLine1(i).StPoint.ptY
                EnX1 = HtchLine1(i).EnPoint.ptX
                EnY1 = HtchLine1(i).EnPoint.ptY

                SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)
                k1 = 0
                For k = 0 To UBound(SepPnt)
                    HtchLineSep1(i, k).ptX = SepPnt(k).ptX
                    HtchLineSep1(i, k).ptY = SepPnt(k).ptY
                    If HtchLineSep1(i, k).ptX <> 0 Or HtchLineSep1(i, k).ptY <> 0 Then
                        k1 += 1
                    End If
                Next

                If k1 > Cnt Then Cnt = k1

            End If
        Next

        ' i = 0 would repeat the base line, so the downward copies start one step away.
        For i = 0 To RptNum '外側の横線作成
            If i <> 0 Then
                If AnglFlg = 0 Then
                    HtchLine1(RptNum + 1 + i).StPoint.ptX = BaseLine.StPoint.ptX
                    HtchLine1(RptNum + 1 + i).StPoint.ptY = BaseLine.StPoint.ptY - TrnsAnglGPtch * i
                    HtchLine1(RptNum + 1 + i).EnPoint.ptX = BaseLine.EnPoint.ptX
                    HtchLine1(RptNum + 1 + i).EnPoint.ptY = BaseLine.EnPoint.ptY - TrnsAnglGPtch * i
                ElseIf AnglFlg = 90 Then
                    HtchLine1(RptNum + 1 + i).StPoint.ptX = BaseLine.StPoint.ptX - TrnsAnglGPtch * i
                    HtchLine1(RptNum + 1 + i).StPoint.ptY = BaseLine.StPoint.ptY
                    HtchLine1(RptNum + 1 + i).EnPoint.ptX = BaseLine.EnPoint.ptX - TrnsAnglGPtch * i
                    HtchLine1(RptNum + 1 + i).EnPoint.ptY = BaseLine.EnPoint.ptY
                End If
                StX1 = HtchLine1(RptNum + 1 + i).StPoint.ptX
                StY1 = HtchLine1(RptNum + 1 + i).StPoint.ptY
                EnX1 = HtchLine1(RptNum + 1 + i).EnPoint.ptX
                EnY1 = HtchLine1(RptNum + 1 + i).EnPoint.ptY

                SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)

                max = 0

                For k = 0 To UBound(SepPnt)
                    HtchLineSep1(RptNum + 1 + i, k).ptX = SepPnt(k).ptX
                    HtchLineSep1(RptNum + 1 + i, k).ptY = SepPnt(k).ptY

                    If Not (HtchLineSep1(RptNum + 1 + i, k).ptX = 0 And HtchLineSep1(RptNum + 1 + i, k).ptY = 0) Then
                        max += 1
                    End If
                Next
                If max > Cnt Then Cnt = max

            End If

        Next

        ReDim Preserve HtchLineSep1(RptNum * 2 + 1, Cnt - 1)

        If HtchType = 2 Or HtchType = 3 Then
            ' Runs over every slot, including the unused one, whose lines are offsets of a zero
            ' line.
            For i = 0 To RptNum * 2 + 1

                If AnglFlg = 0 Then
                    HtchLine2(i).StPoint.ptX = HtchLine1(i).StPoint.ptX
                    HtchLine2(i).StPoint.ptY = HtchLine1(i).StPoint.ptY + TrnsAnglLPtch
                    HtchLine2(i).EnPoint.ptX = HtchLine1(i).EnPoint.ptX
                    HtchLine2(i).EnPoint.ptY = HtchLine1(i).EnPoint.ptY + TrnsAnglLPtch
                ElseIf AnglFlg = 90 Then
                    HtchLine2(i).StPoint.ptX = HtchLine1(i).StPoint.ptX + TrnsAnglLPtch
                    HtchLine2(i).StPoint.ptY = HtchLine1(i).StPoint.ptY
                    HtchLine2(i).EnPoint.ptX = HtchLine1(i).EnPoint.ptX + TrnsAnglLPtch
                    HtchLine2(i).EnPoint.ptY = HtchLine1(i).EnPoint.ptY
                End If

                StX1 = HtchLine2(i).StPoint.ptX
                StY1 = HtchLine2(i).StPoint.ptY
                EnX1 = HtchLine2(i).EnPoint.ptX
                EnY1 = HtchLine2(i).EnPoint.ptY

                SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)

                max = 0

                For k = 0 To UBound(SepPnt)
                    HtchLineSep2(i, k).ptX = SepPnt(k).ptX
                    HtchLineSep2(i, k).ptY = SepPnt(k).ptY
                    If HtchLineSep2(i, k).ptX <> 0 Or HtchLineSep2(i, k).ptY <> 0 Then
                        max += 1
                    End If
                Next
                If max > Cnt Then Cnt = max

            Next

            ReDim Preserve HtchLineSep2(RptNum * 2 + 1, Cnt - 1)

            If HtchType = 3 Then
                For i = 0 To RptNum * 2 + 1
                    If AnglFlg = 0 Then
                        HtchLine3(i).StPoint.ptX = HtchLine2(i).StPoint.ptX
                        HtchLine3(i).StPoint.ptY = HtchLine2(i).StPoint.ptY + TrnsAnglLPtch
                        HtchLine3(i).EnPoint.ptX = HtchLine2(i).EnPoint.ptX
                        HtchLine3(i).EnPoint.ptY = HtchLine2(i).EnPoint.ptY + TrnsAnglLPtch
                    ElseIf AnglFlg = 90 Then
                        HtchLine3(i).StPoint.ptX = HtchLine2(i).StPoint.ptX + TrnsAnglLPtch
                        HtchLine3(i).StPoint.ptY = HtchLine2(i).StPoint.ptY
                        HtchLine3(i).EnPoint.ptX = HtchLine2(i).EnPoint.ptX + TrnsAnglLPtch
                        HtchLine3(i).EnPoint.ptY = HtchLine2(i).EnPoint.ptY
                    End If

                    StX1 = HtchLine3(i).StPoint.ptX
                    StY1 = HtchLine3(i).StPoint.ptY
                    EnX1 = HtchLine3(i).EnPoint.ptX
                    EnY1 = HtchLine3(i).EnPoint.ptY

                    SepPnt = HtchSepMake(StX1, StY1, EnX1, EnY1)

                    max = 0

                    For k = 0 To UBound(SepPnt)
                        HtchLineSep3(i, k).ptX = SepPnt(k).ptX
                        HtchLineSep3(i, k).ptY = SepPnt(k).ptY
                        If HtchLineSep3(i, k).ptX <> 0 Or HtchLineSep3(i, k).ptY <> 0 Then
                            max += 1
                        End If
                    Next
                    If max > Cnt Then Cnt = max

                Next
                ReDim Preserve HtchLineSep3(RptNum * 2 + 1, Cnt - 1)
            End If
        End If

    End Sub

End Class
