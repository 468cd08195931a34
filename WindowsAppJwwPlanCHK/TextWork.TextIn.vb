Partial Public Class TextWork

    ''' <summary>
    ''' Loads the export at Hairetsu.sFilePathJ into the shared Hairetsu arrays. Each flag turns on
    ''' points, polylines, circles, texts or solids. Lines and blocks are always loaded. Each entity
    ''' takes the most recent lg, ly, lc and lt rows above it, plus the reciprocal of its group's
    ''' scale from the hs row.
    ''' </summary>
    Public Sub TextIn(
        ByVal bDot As Boolean,
        ByVal bPoly As Boolean,
        ByVal bCircle As Boolean,
        ByVal bChar As Boolean,
        ByVal bSolid As Boolean)

        ' In the duplicate pass, ptKH_M holds the end point, X then Y, of the segment currently
        ' being kept, and ptFC holds the start and end points of the segment it is compared with.
        ' Both are overwritten on every iteration, so neither carries anything between segments.
        Dim ptKH_M(1) As Double '計算基点Ａ、Ｂ M
        Dim ptFC(1) As Hairetsu.POINT
        ' dKyoriA and dKyoriB hold the start X and Y of the segment being kept. They are read once
        ' per outer iteration, so every inner comparison measures against the same fixed start
        ' point.
        Dim dKyoriA As Double
        Dim dKyoriB As Double

        ' iFlg is 1 while rows lie between a "pl" row and the next "#" row. iFlg2 is 1 when the
        ' current segment's two ends lie within 0.01 of each other. idx1 is the upper bound of
        ' stEnter during the duplicate pass.
        Dim i, j, iGyo, iMaxGyo, idx1, iFlg, iFlg2 As Integer
        Dim sGLayerG, sGLayerY As String
        Dim sTT, sTxtPrev As String
        ' iLcMIn and iLcTyp carry the latest colour and type forward to each entity. They are
        ' declared once and never reset, so each later pass starts with the values the previous
        ' pass left. iFcLayerY and iKz0LayerY record whether a counting pass found a matching row,
        ' and iStr is the next free slot in the array being filled.
        Dim iLcMIn, iLcTyp, iCount, iCount2, iStr, iFcLayerY, iKz0LayerY As Integer

        ' iGLayerG is the numeric group index into _layerScales, and dBairitu is its reciprocal.
        ' Both are recomputed on every row of every filling pass. iPrintScale starts at 0, so
        ' points above any accepted pn row store 0.
        Dim iGLayerG, iPrintScale As Integer
        Dim dBairitu As Double

        Dim sTxt As String

        ' strData has nine slots because the widest rows read here split into nine fields: sl with
        ' eight spaces, and sc, se, so and sg. strData2 holds the four numbers of the most recent
        ' four-field cn row. It outlives each row, so later text rows can still copy them.
        Dim strData(8) As String
        Dim strData2(4) As String

        ' iLoc1 holds up to eight 1-based space positions found with InStr. iLoc2 holds ten
        ' 0-based positions found with IndexOf for the hcw, hch and hcd rows. The two bases differ
        ' by one, so a position must not be moved from one array to the other.
        Dim iLoc1(7) As Integer
        Dim iLoc2(9) As Integer
        ' stEnter stages the plain segments with their attributes. Only those that survive the
        ' duplicate pass are copied into Hairetsu.stEnterLine.
        Dim stEnter() As Hairetsu.ENTER_LINE

        Dim iStr1, iStr2 As Integer

        ' DupLineIdx collects the stEnter indices matched by an earlier segment. An index can be
        ' added by more than one earlier segment, and Contains still finds it.
        Dim DupLineIdx As New System.Collections.Generic.List(Of Integer)

        'Jww出力CSVファイル
        Hairetsu.sArrayJ = System.IO.File.ReadAllLines(Hairetsu.sFilePathJ, System.Text.Encoding.Default)

        'CSVﾃﾞｰﾀ
        iMaxGyo = UBound(Hairetsu.sArrayJ)


        ' Only the last lg, ly, lc, lt and cn rows in the file survive this pass, and only their
        ' final character is kept. lc, lt and cn feed Integer fields, so that character must be a
        ' digit for the conversion to succeed.
        For iGyo = 0 To iMaxGyo

            sTxt = Hairetsu.sArrayJ(iGyo)

            If Left(sTxt, 2) = "lg" Then
                ' sLayerG is a String, so any last character is stored as it is. It is turned into
                ' a group number only further down, when the global scale is chosen.
                Hairetsu.sLayerG = Right(sTxt, 1)
            End If

            If Left(sTxt, 2) = "ly" Then
                Hairetsu.sLayerY = Right(sTxt, 1)
            End If

            If Left(sTxt, 2) = "lc" Then
                Hairetsu.iLnClr = Right(sTxt, 1)
            End If

            If Left(sTxt, 2) = "lt" Then
                Hairetsu.iLnTyp = Right(sTxt, 1)
            End If

            If Left(sTxt, 2) = "cn" Then
                ' A four-field cn row counts here as well. Example: "cn 3 3 0.5 1" leaves 1, its
                ' last character.
                Hairetsu.iTxtType = Right(sTxt, 1)
            End If

        Next iGyo


        ' Zero means no cn row was seen or the last one ended in 0; 10 is used instead.
        If Hairetsu.iTxtType = 0 Then
            Hairetsu.iTxtType = 10
        End If



        'ﾚｲﾔ表\示
        sTT = "hs 100 100 100 100 100 100 100 100 100 100 100 100 100 100 100 1"

        ' The last hs row wins. Without one, the default string above is split instead.
        For iGyo = 0 To iMaxGyo

            sTxt = Hairetsu.sArrayJ(iGyo)

            ' hs rows match by their two-letter prefix only, so the whole row, key included, is
            ' passed to LayerSep.
            If Left(sTxt, 2) = "hs" Then
                sTT = sTxt
            End If

        Next iGyo

        '_layerScales
        'hs 100 100 100 100 0 100 100 100 100 100 100 100 100 100 100 1(0:OFF,1ON)
        iGyo = 0
        ' Values from LayerSep are stored in order, so _layerScales(n) is the scale of group n.
        ' Group letters a to f map to 10 to 15 below.
        For Each sLyr As String In LayerSep(sTT)
            _layerScales(iGyo) = Val(sLyr)
            iGyo = iGyo + 1
        Next


        ' A group letter a to f, in either case, maps to 10 to 15. Any other character goes
        ' through Val, so a digit maps to itself and a non-numeric character maps to 0.
        If Hairetsu.sLayerG = "a" Or Hairetsu.sLayerG = "A" Then
            iGLayerG = 10
        ElseIf Hairetsu.sLayerG = "b" Or Hairetsu.sLayerG = "B" Then
            iGLayerG = 11
        ElseIf Hairetsu.sLayerG = "c" Or Hairetsu.sLayerG = "C" Then
            iGLayerG = 12
        ElseIf Hairetsu.sLayerG = "d" Or Hairetsu.sLayerG = "D" Then
            iGLayerG = 13
        ElseIf Hairetsu.sLayerG = "e" Or Hairetsu.sLayerG = "E" Then
            iGLayerG = 14
        ElseIf Hairetsu.sLayerG = "f" Or Hairetsu.sLayerG = "F" Then
            iGLayerG = 15
        Else
            iGLayerG = Val(Hairetsu.sLayerG)
        End If


        ' The global scale uses the group of the last lg row in the file. Example: group 3 with
        ' scale 50 gives 1 / 50 = 0.02.
        Hairetsu.iScale = 1 / _layerScales(iGLayerG)


        ' 4 キーワード
        For iGyo = 0 To iMaxGyo

            sTxt = Hairetsu.sArrayJ(iGyo)

            ' Row "hcw v0 ... v9": IndexOf starts after the three-letter key, so iLoc2 holds the
            ' ten separating spaces (0-based). The row needs at least ten spaces. Example: "hcw 1
            ' 2 3 4 5 6 7 8 9 10" gives "1" to "9" in entries 0 to 8.
            If Left(sTxt, 3) = "hcw" Then
                iCount2 = sTxt.Length
                i = 0
                ' The search starts at index 3, which is the space right after the key, so
                ' iLoc2(0) is 3 in a well-formed row. Each later search begins one character past
                ' the previous space.
                iLoc2(0) = sTxt.IndexOf(" ", 3)
                For i = 1 To 9
                    iLoc2(i) = sTxt.IndexOf(" ", iLoc2(i - 1) + 1)
                Next
                i = 0
                For i = 1 To 9
                    ' The length is the gap between two spaces minus one, so both spaces are left
                    ' out. Example: spaces at 3 and 5 take the single character at index 4.
                    _widthTexts(i - 1) = sTxt.Substring(iLoc2(i - 1) + 1, iLoc2(i) - iLoc2(i - 1) - 1)
                Next

                i = 10
                ' Substring from the tenth space keeps that space, so the example above stores "
                ' 10" in the last entry. hch and hcd below follow the same layout.
                _widthTexts(i - 1) = sTxt.Substring(iLoc2(i - 1))
            End If


            ' hch rows fill _heightTexts with the same ten-field split as hcw. A later row with
            ' the same key overwrites all ten entries, so the last such row in the file wins.
            If Left(sTxt, 3) = "hch" Then
                iCount2 = sTxt.Length
                i = 0
                iLoc2(0) = sTxt.IndexOf(" ", 3)
                For i = 1 To 9
                    iLoc2(i) = sTxt.IndexOf(" ", iLoc2(i - 1) + 1)
                Next
                i = 0
                For i = 1 To 9
                    _heightTexts(i - 1) = sTxt.Substring(iLoc2(i - 1) + 1, iLoc2(i) - iLoc2(i - 1) - 1)
                Next

                i = 10
                _heightTexts(i - 1) = sTxt.Substring(iLoc2(i - 1))
            End If


            ' hcd rows fill _depthTexts the same way. As with hcw and hch, a row with fewer than
            ' ten spaces makes IndexOf return -1, and the substring arithmetic then goes wrong.
            If Left(sTxt, 3) = "hcd" Then
                iCount2 = sTxt.Length
                i = 0
                iLoc2(0) = sTxt.IndexOf(" ", 3)
                For i = 1 To 9
                    iLoc2(i) = sTxt.IndexOf(" ", iLoc2(i - 1) + 1)
                Next
                i = 0
                For i = 1 To 9
                    _depthTexts(i - 1) = sTxt.Substring(iLoc2(i - 1) + 1, iLoc2(i) - iLoc2(i - 1) - 1)
                Next

                i = 10
                _depthTexts(i - 1) = sTxt.Substring(iLoc2(i - 1))
            End If


        Next iGyo


        '   0 データ ポイント

        If bDot = True Then


            '■3 データ ポイントコード
            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            ' The counters start at -1, so after counting they equal the upper bound ReDim needs.
            ' Example: three pt rows leave iStr1 at 2 and give slots 0 to 2.
            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "pt" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' Replacing the array here discards any points from an earlier call, even when this
            ' file has no pt row.
            ReDim Hairetsu.stEnterDot(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                ' Unlike the line, polyline, solid and block passes, this pass starts at row 0. It
                ' therefore visits the same rows as the counter, and the final trim leaves the
                ' size unchanged.
                For iGyo = 0 To iMaxGyo


                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        ' sGLayerG and sGLayerY are declared once and persist between passes. Each
                        ' pass re-reads the lg and ly rows from its own start row, so a value only
                        ' carries over into rows above the first lg or ly row that pass meets.
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    ' The scale is recomputed on every row from the current group, so each entity
                    ' takes the group in force on its own row. A later lg row changes the scale
                    ' only for rows after it.
                    dBairitu = 1 / _layerScales(iGLayerG)

                    ' The layer is kept as the single last character of the ly row. It is stored
                    ' on each entity as text, with no mapping like the one used for groups.
                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If

                    ' pn rows set iPrintScale, which carries forward to every later point until
                    ' the next accepted pn row, just as the group does.
                    If Left(sTxt, 2) = "pn" Then

                        ' Only pn rows of at most five characters are read. Example: "pn 12" gives
                        ' Right(" 12", 3) = 12, while "pn 100" is ignored and the previous value
                        ' stays.
                        iCount = sTxt.Length - 2

                        If iCount <= 3 Then
                            iPrintScale = Right(sTxt, iCount)
                        End If

                    End If


                    ' Point row "pt x y". Example: "pt 10 20" has spaces at 3 and 6, so x = Mid(4,
                    ' 3) = "10 " and y = Right(8 - 6) = "20".
                    If Left(sTxt, 2) = "pt" Then

                        iCount2 = Len(sTxt)

                        i = 0
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 1
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        For i = 1 To 1
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 2
                        strData(2) = Right(sTxt, iCount2 - iLoc1(i - 1))

                        Hairetsu.stEnterDot(iStr).Dot.ptX = Val(strData(1))
                        Hairetsu.stEnterDot(iStr).Dot.ptY = Val(strData(2))
                        Hairetsu.stEnterDot(iStr).lg = sGLayerG
                        Hairetsu.stEnterDot(iStr).ly = sGLayerY
                        ' Each point stores the pn value and scale in force on its row, so points
                        ' in different groups of the same file can carry different Scale values.
                        Hairetsu.stEnterDot(iStr).pn = iPrintScale
                        Hairetsu.stEnterDot(iStr).Scale = dBairitu


                        iStr = iStr + 1

                    End If


                Next iGyo

                ' The trim keeps the size here because the count and this pass test the same
                ' prefix over the same rows.
                ReDim Preserve Hairetsu.stEnterDot(iStr - 1)

            End If

        End If


        '■ 2 データ ライン
        iFcLayerY = 0
        ' Here iFcLayerY flags plain segments and iKz0LayerY flags polyline segments. The counters
        ' iStr1 and iStr2 size stEnter and stEnterPolyLine separately, so one kind can be empty
        ' while the other is not.
        iKz0LayerY = 0
        iMaxGyo = UBound(Hairetsu.sArrayJ)

        iStr1 = -1
        iStr2 = -1
        iFlg = 0

        For iGyo = 0 To iMaxGyo

            sTxt = Hairetsu.sArrayJ(iGyo)

            ' A "pl" row switches later space-led rows to polyline segments until the next "#"
            ' row. The "pl" row itself is not counted as a segment.
            If Left(sTxt, 2) = "pl" Then
                iFlg = 1
            End If

            If iFlg = 1 And Left(sTxt, 1) = "#" Then
                iFlg = 0
            End If

            ' A line segment row starts with a space. Left(sTxt, 2) differs from a single space
            ' for every such row longer than one character, so only a row that is exactly " " is
            ' excluded. Rows between a "pl" row and the next "#" row count as polyline segments;
            ' all other such rows count as plain lines.
            If iFlg = 0 And Left(sTxt, 1) = " " And Left(sTxt, 2) <> " " Then
                iFcLayerY = 1

                iStr1 = iStr1 + 1

            ElseIf iFlg = 1 And Left(sTxt, 1) = " " _
                    And Left(sTxt, 2) <> " " Then
                iKz0LayerY = 1
                iStr2 = iStr2 + 1

            End If


        Next iGyo

        ' Every array in this method is sized by a counting pass and filled by a second pass. Both
        ' passes must use the same row test, or iStr runs past the bound. ReDim to -1, when
        ' nothing was counted, leaves an empty array.
        ReDim stEnter(iStr1)

        If bPoly = True Then
            ' stEnterPolyLine is resized only when bPoly is True. With bPoly False it keeps
            ' whatever an earlier call left in it.
            ReDim Hairetsu.stEnterPolyLine(iStr2)
        End If

        Hairetsu.LcLst.Clear()
        ' iFlg is reset so the filling pass below starts outside any polyline, as the counting
        ' pass did.
        iFlg = 0

        If iFcLayerY = 1 Then
            '-------------------------------------------------------paramater set start-----------------------------------------
            iStr = 0

            ' The filling passes for lines, polylines, solids and blocks start at row 2, while the
            ' counting passes start at row 0. A matching row in the first two rows takes a slot
            ' but is not read, and the Preserve trim at the end drops the unused slot.
            For iGyo = 2 To iMaxGyo


                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "lg" Then
                    sGLayerG = Right(sTxt, 1)
                End If

                ' This mapping runs on every row, even rows that hold no entity, and matches the
                ' one used above for the global scale. A change to one copy has to be made in
                ' every pass.
                If sGLayerG = "a" Or sGLayerG = "A" Then
                    iGLayerG = 10
                ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                    iGLayerG = 11
                ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                    iGLayerG = 12
                ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                    iGLayerG = 13
                ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                    iGLayerG = 14
                ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                    iGLayerG = 15
                Else
                    iGLayerG = Val(sGLayerG)
                End If

                dBairitu = 1 / _layerScales(iGLayerG)

                If Left(sTxt, 2) = "ly" Then
                    sGLayerY = Right(sTxt, 1)
                End If


                ' Every lc value of three characters or fewer after "lc" is appended to LcLst in
                ' file order, whether or not segments follow it. The list is cleared above, so it
                ' reflects only this file.
                If Left(sTxt, 2) = "lc" Then
                    ' Example: "lc5" gives iCount 1 and adds 5, and "lc12" gives 2 and adds 12.
                    ' "lc10 255" gives 6 and is skipped here, so that colour reaches only the
                    ' solid passes.
                    iCount = sTxt.Length - 2

                    If iCount <= 3 Then
                        iLcMIn = Right(sTxt, iCount)
                        Hairetsu.LcLst.Add(iLcMIn)
                    End If
                End If

                If Left(sTxt, 2) = "lt" Then
                    ' lt rows follow the same limit of three characters. An accepted value stays
                    ' in iLcTyp for every later segment, polyline and circle until the next
                    ' accepted lt row.
                    iCount = sTxt.Length - 2

                    If iCount <= 3 Then
                        iLcTyp = Right(sTxt, iCount)
                    End If
                End If


                If Left(sTxt, 2) = "pl" Then
                    iFlg = 1
                End If

                If iFlg = 1 And Left(sTxt, 1) = "#" Then
                    iFlg = 0
                End If

                ' Segment row " x1 y1 x2 y2". InStr positions are 1-based and each Mid keeps its
                ' trailing space, which Val ignores. Example: " 0 0 100 50" has spaces at 1, 3, 5
                ' and 9, giving "0 ", "0 ", "100 " and Right(11 - 9) = "50".
                If iFlg = 0 And Left(sTxt, 1) = " " And Left(sTxt, 2) <> " " Then

                    iCount2 = Len(sTxt)
                    i = 0
                    iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                    For i = 1 To 3
                        iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                    Next
                    i = 0
                    strData(0) = Left(sTxt, iLoc1(0))
                    For i = 1 To 3
                        strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                    Next

                    i = 4
                    strData(4) = Right(sTxt, iCount2 - iLoc1(i - 1))

                    stEnter(iStr).Line.StPoint.ptX = Val(strData(1))
                    stEnter(iStr).Line.StPoint.ptY = Val(strData(2))
                    stEnter(iStr).Line.EnPoint.ptX = Val(strData(3))
                    stEnter(iStr).Line.EnPoint.ptY = Val(strData(4))
                    stEnter(iStr).lg = sGLayerG
                    stEnter(iStr).ly = sGLayerY
                    ' Segments above the first accepted lc and lt rows store 0, the starting value
                    ' of both locals.
                    stEnter(iStr).lc = iLcMIn
                    stEnter(iStr).lt = iLcTyp

                    stEnter(iStr).Scale = dBairitu

                    iStr = iStr + 1

                End If


            Next iGyo

            ReDim Preserve stEnter(iStr - 1)

        End If

        ' Removes repeated segments before publishing them. For each segment not already marked,
        ' every other segment whose endpoints match within 0.01 per coordinate, in the same or
        ' reversed order, is marked and skipped later. The first occurrence survives and keeps its
        ' own lg, ly, lc, lt and Scale. Example: (0,0)-(100,0) is kept and a later
        ' (100,0.005)-(0,0) is dropped. With no segments the upper bound is -1, the loop never
        ' runs and stEnterLine ends up empty.
        idx1 = UBound(stEnter)
        ' stEnterLine is first sized for every staged segment, because the number kept is known
        ' only after the pass. The trim below then shrinks it.
        ReDim Hairetsu.stEnterLine(idx1)

        DupLineIdx.Clear()

        iStr = 0
        For iGyo = 0 To idx1

            ' Marks are never removed, so a segment marked by an earlier one is skipped and does
            ' not mark others in turn. The check plus the inner loop make this pass quadratic in
            ' the number of segments.
            If DupLineIdx.Contains(iGyo) Then

            Else


                dKyoriA = stEnter(iGyo).Line.StPoint.ptX
                dKyoriB = stEnter(iGyo).Line.StPoint.ptY
                ptKH_M(0) = stEnter(iGyo).Line.EnPoint.ptX
                ptKH_M(1) = stEnter(iGyo).Line.EnPoint.ptY

                iFlg2 = 0
                ' A segment whose two ends lie within 0.01 of each other still marks its
                ' duplicates above, but it is not copied into stEnterLine.
                If Math.Abs(ptKH_M(0) - dKyoriA) < 0.01 And Math.Abs(ptKH_M(1) - dKyoriB) < 0.01 Then
                    iFlg2 = 1

                End If


                ' The inner loop runs over all segments, earlier ones included. Marking an index
                ' that the outer loop has already passed has no effect, because that index is
                ' never checked again.
                For j = 0 To idx1


                    ptFC(0).ptX = stEnter(j).Line.StPoint.ptX
                    ptFC(0).ptY = stEnter(j).Line.StPoint.ptY
                    ptFC(1).ptX = stEnter(j).Line.EnPoint.ptX
                    ptFC(1).ptY = stEnter(j).Line.EnPoint.ptY


                    If iGyo <> j Then

                        '完全重複
                        If Math.Abs(dKyoriA - ptFC(0).ptX) < 0.01 And Math.Abs(dKyoriB - ptFC(0).ptY) < 0.01 _
                        And Math.Abs(ptKH_M(0) - ptFC(1).ptX) < 0.01 And Math.Abs(ptKH_M(1) - ptFC(1).ptY) < 0.01 Then
                            ' Same direction: start matches start and end matches end, each
                            ' coordinate within 0.01.
                            DupLineIdx.Add(j)
                            '逆順重複
                        ElseIf Math.Abs(dKyoriA - ptFC(1).ptX) < 0.01 And Math.Abs(dKyoriB - ptFC(1).ptY) < 0.01 _
                        And Math.Abs(ptKH_M(0) - ptFC(0).ptX) < 0.01 And Math.Abs(ptKH_M(1) - ptFC(0).ptY) < 0.01 Then
                            ' Reversed direction: this start matches the other's end, and this end
                            ' matches the other's start. Segments drawn in opposite directions
                            ' therefore count as one.
                            DupLineIdx.Add(j)

                        End If
                    End If

                Next j

                If iFlg2 = 0 Then

                    Hairetsu.stEnterLine(iStr).Line.StPoint.ptX = dKyoriA
                    Hairetsu.stEnterLine(iStr).Line.StPoint.ptY = dKyoriB
                    Hairetsu.stEnterLine(iStr).Line.EnPoint.ptX = ptKH_M(0)
                    Hairetsu.stEnterLine(iStr).Line.EnPoint.ptY = ptKH_M(1)
                    Hairetsu.stEnterLine(iStr).lg = stEnter(iGyo).lg
                    Hairetsu.stEnterLine(iStr).ly = stEnter(iGyo).ly
                    Hairetsu.stEnterLine(iStr).lc = stEnter(iGyo).lc
                    Hairetsu.stEnterLine(iStr).lt = stEnter(iGyo).lt

                    ' Scale comes from the staged entry, so each kept segment keeps its own row's
                    ' group scale rather than the global iScale.
                    Hairetsu.stEnterLine(iStr).Scale = stEnter(iGyo).Scale

                    iStr = iStr + 1

                End If

            End If

        Next iGyo

        ' iStr counts only kept segments, so this shrinks the array to the distinct,
        ' non-degenerate ones.
        ReDim Preserve Hairetsu.stEnterLine(iStr - 1)

        'パスライン
        If bPoly = True Then

            'パスラインがあれば
            If iKz0LayerY = 1 Then
                '-------------------------------------------------------paramater set start-----------------------------------------
                iStr = 0

                ' Because this pass starts at row 2, the previous-row read below is always a valid
                ' index.
                For iGyo = 2 To iMaxGyo


                    sTxt = Hairetsu.sArrayJ(iGyo)
                    ' sTxtPrev tells whether a segment directly follows its pl row.
                    sTxtPrev = Hairetsu.sArrayJ(iGyo - 1)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)

                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If

                    If Left(sTxt, 2) = "lc" Then
                        iCount = sTxt.Length - 2

                        If iCount <= 3 Then
                            iLcMIn = Right(sTxt, iCount)
                        End If
                    End If

                    If Left(sTxt, 2) = "lt" Then
                        iCount = sTxt.Length - 2

                        If iCount <= 3 Then
                            iLcTyp = Right(sTxt, iCount)
                        End If
                    End If


                    ' iFlg is not reset before this pass, so it starts with whatever state the
                    ' segment pass ended in.
                    If Left(sTxt, 2) = "pl" Then
                        iFlg = 1
                    End If

                    If iFlg = 1 And Left(sTxt, 1) = "#" Then
                        iFlg = 0
                    End If

                    If iFlg = 1 And Left(sTxt, 1) = " " And Left(sTxt, 2) <> " " Then

                        'PL直後件
                        If Left(sTxtPrev, 2) = "pl" Then
                            ' StFlg is 1 only when the row directly above is the pl row. Any row
                            ' in between, such as an lc row, leaves the first segment with 0.
                            Hairetsu.stEnterPolyLine(iStr).StFlg = 1
                        Else
                            Hairetsu.stEnterPolyLine(iStr).StFlg = 0

                        End If

                        'PL直前件
                        If iGyo < iMaxGyo AndAlso Left(Hairetsu.sArrayJ(iGyo + 1), 1) = "#" Then
                            ' AndAlso stops the look-ahead on the last row. Example: rows "pl", "
                            ' 0 0 10 0", " 10 0 10 10" and "#" give the first segment StFlg 1 and
                            ' EnFlg 0, and the second StFlg 0 and EnFlg 1. A polyline with one
                            ' segment gets both flags set.
                            Hairetsu.stEnterPolyLine(iStr).EnFlg = 1
                        Else
                            Hairetsu.stEnterPolyLine(iStr).EnFlg = 0

                        End If

                        ' Same four-number layout as plain segments. lc values here are not added
                        ' to LcLst.
                        iCount2 = Len(sTxt)
                        i = 0
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 3
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        i = 0
                        strData(0) = Left(sTxt, iLoc1(0))
                        For i = 1 To 3
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 4
                        strData(4) = Right(sTxt, iCount2 - iLoc1(i - 1))

                        Hairetsu.stEnterPolyLine(iStr).Line.StPoint.ptX = Val(strData(1))
                        Hairetsu.stEnterPolyLine(iStr).Line.StPoint.ptY = Val(strData(2))
                        Hairetsu.stEnterPolyLine(iStr).Line.EnPoint.ptX = Val(strData(3))
                        Hairetsu.stEnterPolyLine(iStr).Line.EnPoint.ptY = Val(strData(4))
                        Hairetsu.stEnterPolyLine(iStr).lg = sGLayerG
                        Hairetsu.stEnterPolyLine(iStr).ly = sGLayerY
                        Hairetsu.stEnterPolyLine(iStr).lc = iLcMIn
                        Hairetsu.stEnterPolyLine(iStr).lt = iLcTyp


                        ' Polyline segments keep their row's group scale and are not checked for
                        ' duplicates, unlike plain segments.
                        Hairetsu.stEnterPolyLine(iStr).Scale = dBairitu

                        iStr = iStr + 1

                    End If


                Next iGyo

                ReDim Preserve Hairetsu.stEnterPolyLine(iStr - 1)

            End If

        End If


        '■4 データ 円
        If bCircle = True Then
            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "ci" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' The circle array is replaced even when the file has no ci row, so circles from an
            ' earlier call do not survive.
            ReDim Hairetsu.stEnterCrcl(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                ' Like the point pass, this one starts at row 0 and increments for every ci row
                ' whatever its spacing, so the trim at its end keeps the size.
                For iGyo = 0 To iMaxGyo


                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)


                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If


                    If Left(sTxt, 2) = "lc" Then
                        iCount = sTxt.Length - 2

                        If iCount <= 3 Then
                            ' Circles take lc and lt values by the same three-character rule as
                            ' segments, and they are not added to LcLst.
                            iLcMIn = Right(sTxt, iCount)
                        End If
                    End If

                    If Left(sTxt, 2) = "lt" Then
                        iCount = sTxt.Length - 2

                        If iCount <= 3 Then
                            iLcTyp = Right(sTxt, iCount)
                        End If
                    End If


                    ' Arc row "ci x y r a b c d" with exactly seven spaces. Fields 3 to 7 go to
                    ' Radius, StArc, EnArc, HnpArc and JikArc.
                    If Left(sTxt, 2) = "ci" Then
                        ' Count with a predicate counts the string's characters, so a doubled or
                        ' trailing space changes which branch is taken.
                        If sTxt.Count(Function(c As Char) c = " ") = 7 Then
                            iCount2 = Len(sTxt)
                            i = 0
                            iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                            ' Example: "ci 1 2 5 0 90 1 0" has seven spaces. It gives centre (1,
                            ' 2), Radius 5, StArc 0, EnArc 90, HnpArc 1 and JikArc 0.
                            For i = 1 To 6
                                iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                            Next
                            For i = 1 To 6
                                strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                            Next

                            i = 7
                            strData(7) = Right(sTxt, iCount2 - iLoc1(i - 1))

                            Hairetsu.stEnterCrcl(iStr).Circle.Radius = Val(strData(3))
                            Hairetsu.stEnterCrcl(iStr).Circle.StArc = Val(strData(4))
                            Hairetsu.stEnterCrcl(iStr).Circle.EnArc = Val(strData(5))
                            Hairetsu.stEnterCrcl(iStr).Circle.HnpArc = Val(strData(6))
                            Hairetsu.stEnterCrcl(iStr).Circle.JikArc = Val(strData(7))

                        ElseIf sTxt.Count(Function(c As Char) c = " ") = 3 Then
                            iCount2 = Len(sTxt)
                            i = 0
                            iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                            For i = 1 To 2
                                iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                            Next
                            For i = 1 To 2
                                strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                            Next
                            i = 3
                            strData(3) = Right(sTxt, iCount2 - iLoc1(i - 1))

                            If InStr(1, strData(3), " ", CompareMethod.Text) = 0 Then
                                Hairetsu.stEnterCrcl(iStr).Circle.Radius = Val(strData(3))
                            End If

                            ' A full circle gets StArc 0 and EnArc 360, with HnpArc 1 and JikArc
                            ' 0.
                            Hairetsu.stEnterCrcl(iStr).Circle.StArc = 0
                            Hairetsu.stEnterCrcl(iStr).Circle.EnArc = 360.0
                            Hairetsu.stEnterCrcl(iStr).Circle.HnpArc = 1
                            Hairetsu.stEnterCrcl(iStr).Circle.JikArc = 0
                        End If

                        ' Any other spacing parses nothing, yet the entry is still filled and
                        ' counted. Its centre then comes from whatever strData(1) and strData(2)
                        ' last held.
                        Hairetsu.stEnterCrcl(iStr).Circle.ptX = Val(strData(1))
                        Hairetsu.stEnterCrcl(iStr).Circle.ptY = Val(strData(2))

                        Hairetsu.stEnterCrcl(iStr).lg = sGLayerG
                        Hairetsu.stEnterCrcl(iStr).ly = sGLayerY
                        ' Circles carry the colour and type from the nearest accepted lc and lt
                        ' rows above them.
                        Hairetsu.stEnterCrcl(iStr).lc = iLcMIn
                        Hairetsu.stEnterCrcl(iStr).lt = iLcTyp
                        Hairetsu.stEnterCrcl(iStr).Scale = dBairitu

                        iStr = iStr + 1

                    End If


                Next iGyo

                ReDim Preserve Hairetsu.stEnterCrcl(iStr - 1)

            End If

        End If

        '■5 データ 文字

        If bChar = True Then

            '■5-1;;横書き
            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "ch" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' stEnterMojiH is replaced here, so horizontal texts from an earlier call are dropped
            ' even when this file has none.
            ReDim Hairetsu.stEnterMojiH(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                For iGyo = 0 To iMaxGyo


                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)

                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If

                    ' A cn row with exactly four spaces carries four numbers kept in strData2. It
                    ' sets iCount to 0, and the next ch rows copy those numbers into cn_f.
                    ' Otherwise, when the fourth character is not "$", the row's last character,
                    ' which must be a digit, becomes iCount. A "$" row leaves the previous values
                    ' unchanged.
                    If Left(sTxt, 2) = "cn" Then


                        ' Example: "cn 3 3 0.5 1" has four spaces and puts "3 ", "3 ", "0.5 " and
                        ' "1" into strData2(1) to strData2(4). Val later reads them as 3, 3, 0.5
                        ' and 1.
                        If sTxt.Count(Function(c As Char) c = " ") = 4 Then
                            iCount2 = Len(sTxt)
                            i = 0
                            iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                            For i = 1 To 3
                                iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                            Next
                            For i = 1 To 3
                                strData2(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                            Next

                            i = 4
                            iCount = 0
                            strData2(4) = Right(sTxt, iCount2 - iLoc1(i - 1))
                            ' The bound check stops a cn row after the last ch row from indexing
                            ' past the array. The slot it clears is written again when the next ch
                            ' row is read.
                            If iStr <= UBound(Hairetsu.stEnterMojiH) Then Hairetsu.stEnterMojiH(iStr).cn = 0

                        ElseIf Right(Left(sTxt, 4), 1) <> "$" Then
                            ' iCount is not reset before this pass. ch rows above the first cn row
                            ' therefore take whatever value the lc, lt or pn parsing of an earlier
                            ' pass left in it.
                            iCount = Right(sTxt, 1)

                        End If

                    End If


                    ' Text row "ch x y a b text". One character after the fifth space is dropped,
                    ' and later spaces stay in the text. Example: "ch 1 2 1 0 xABC" has its fifth
                    ' space at 11, so Right(15 - 11 - 1) = "ABC".
                    If Left(sTxt, 2) = "ch" Then

                        iCount2 = Len(sTxt)

                        i = 0
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 4
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        For i = 1 To 4
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 5
                        strData(5) = Right(sTxt, iCount2 - iLoc1(i - 1) - 1)

                        Hairetsu.stEnterMojiH(iStr).Moji.ptX = Val(strData(1))
                        Hairetsu.stEnterMojiH(iStr).Moji.ptY = Val(strData(2))
                        Hairetsu.stEnterMojiH(iStr).Moji.angX = Val(strData(3))
                        Hairetsu.stEnterMojiH(iStr).Moji.angY = Val(strData(4))
                        Hairetsu.stEnterMojiH(iStr).Moji.EchMoji = strData(5)
                        Hairetsu.stEnterMojiH(iStr).lg = sGLayerG
                        Hairetsu.stEnterMojiH(iStr).ly = sGLayerY
                        Hairetsu.stEnterMojiH(iStr).Scale = dBairitu

                        ' cn = 0 means the entry uses the four numbers from the last four-field cn
                        ' row, stored in cn_f(1) to cn_f(4). Any other value is the single digit
                        ' read from that row.
                        If iCount = 0 Then

                            ' cn_f has five slots. Slot 0 is set to 0 and slots 1 to 4 take the
                            ' four numbers in row order.
                            ReDim Hairetsu.stEnterMojiH(iStr).cn_f(4)
                            Hairetsu.stEnterMojiH(iStr).cn = iCount
                            Hairetsu.stEnterMojiH(iStr).cn_f(0) = 0
                            Hairetsu.stEnterMojiH(iStr).cn_f(1) = Val(strData2(1))
                            Hairetsu.stEnterMojiH(iStr).cn_f(2) = Val(strData2(2))
                            Hairetsu.stEnterMojiH(iStr).cn_f(3) = Val(strData2(3))
                            Hairetsu.stEnterMojiH(iStr).cn_f(4) = Val(strData2(4))
                        Else
                            Hairetsu.stEnterMojiH(iStr).cn = iCount

                        End If

                        iStr = iStr + 1

                    End If


                Next iGyo

                ' This pass starts at row 0 and fills one slot per ch row, so the trim keeps the
                ' size set by the count.
                ReDim Preserve Hairetsu.stEnterMojiH(iStr - 1)

            End If


            '■5-2;;縦書き
            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "cv" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' stEnterMojiV is replaced here even when no cv row exists.
            ReDim Hairetsu.stEnterMojiV(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                ' This pass re-reads the cn rows from row 0, so strData2 and iCount are refreshed
                ' by the cn rows it meets. Above the first one they still hold what the horizontal
                ' pass left.
                For iGyo = 0 To iMaxGyo


                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)


                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If

                    ' Unlike the horizontal pass, a four-field cn row here does not touch the next
                    ' entry's cn. The cv row itself sets it.
                    If Left(sTxt, 2) = "cn" Then


                        If sTxt.Count(Function(c As Char) c = " ") = 4 Then
                            iCount2 = Len(sTxt)
                            i = 0
                            iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                            For i = 1 To 3
                                iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                            Next
                            For i = 1 To 3
                                strData2(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                            Next

                            i = 4
                            iCount = 0
                            strData2(4) = Right(sTxt, iCount2 - iLoc1(i - 1))

                        ElseIf Right(Left(sTxt, 4), 1) <> "$" Then
                            iCount = Right(sTxt, 1)

                        End If

                    End If


                    ' Same layout and cn rules as the ch rows above.
                    If Left(sTxt, 2) = "cv" Then

                        iCount2 = Len(sTxt)

                        i = 0
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 4
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        For i = 1 To 4
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 5
                        strData(5) = Right(sTxt, iCount2 - iLoc1(i - 1) - 1)

                        Hairetsu.stEnterMojiV(iStr).Moji.ptX = Val(strData(1))
                        Hairetsu.stEnterMojiV(iStr).Moji.ptY = Val(strData(2))
                        Hairetsu.stEnterMojiV(iStr).Moji.angX = Val(strData(3))
                        Hairetsu.stEnterMojiV(iStr).Moji.angY = Val(strData(4))
                        Hairetsu.stEnterMojiV(iStr).Moji.EchMoji = strData(5)
                        Hairetsu.stEnterMojiV(iStr).lg = sGLayerG
                        Hairetsu.stEnterMojiV(iStr).ly = sGLayerY
                        Hairetsu.stEnterMojiV(iStr).Scale = dBairitu

                        If iCount = 0 Then

                            ReDim Hairetsu.stEnterMojiV(iStr).cn_f(4)
                            ' This writes a literal 0, the same value iCount holds in this branch.
                            Hairetsu.stEnterMojiV(iStr).cn = 0
                            Hairetsu.stEnterMojiV(iStr).cn_f(0) = 0
                            Hairetsu.stEnterMojiV(iStr).cn_f(1) = Val(strData2(1))
                            Hairetsu.stEnterMojiV(iStr).cn_f(2) = Val(strData2(2))
                            Hairetsu.stEnterMojiV(iStr).cn_f(3) = Val(strData2(3))
                            Hairetsu.stEnterMojiV(iStr).cn_f(4) = Val(strData2(4))
                        Else
                            Hairetsu.stEnterMojiV(iStr).cn = iCount
                        End If


                        iStr = iStr + 1

                    End If


                Next iGyo

                ReDim Preserve Hairetsu.stEnterMojiV(iStr - 1)

            End If

            '■5-3;;その他の文字
            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "cs" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' stEnterMojiS is replaced here even when no cs row exists.
            ReDim Hairetsu.stEnterMojiS(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                ' cs rows are the third kind of text. Their cn state likewise carries over from
                ' the vertical pass until a cn row is met.
                For iGyo = 0 To iMaxGyo


                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)


                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If

                    If Left(sTxt, 2) = "cn" Then


                        If sTxt.Count(Function(c As Char) c = " ") = 4 Then
                            iCount2 = Len(sTxt)
                            i = 0
                            iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                            For i = 1 To 3
                                iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                            Next
                            For i = 1 To 3
                                strData2(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                            Next

                            i = 4
                            iCount = 0
                            strData2(4) = Right(sTxt, iCount2 - iLoc1(i - 1))

                        ElseIf Right(Left(sTxt, 4), 1) <> "$" Then
                            iCount = Right(sTxt, 1)

                        End If

                    End If

                    ' Same layout and cn rules as the ch rows above.
                    If Left(sTxt, 2) = "cs" Then

                        iCount2 = Len(sTxt)

                        i = 0
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 4
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        For i = 1 To 4
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 5
                        strData(5) = Right(sTxt, iCount2 - iLoc1(i - 1) - 1)

                        Hairetsu.stEnterMojiS(iStr).Moji.ptX = Val(strData(1))
                        Hairetsu.stEnterMojiS(iStr).Moji.ptY = Val(strData(2))
                        Hairetsu.stEnterMojiS(iStr).Moji.angX = Val(strData(3))
                        Hairetsu.stEnterMojiS(iStr).Moji.angY = Val(strData(4))
                        Hairetsu.stEnterMojiS(iStr).Moji.EchMoji = strData(5)
                        Hairetsu.stEnterMojiS(iStr).lg = sGLayerG
                        Hairetsu.stEnterMojiS(iStr).ly = sGLayerY
                        Hairetsu.stEnterMojiS(iStr).Scale = dBairitu

                        If iCount = 0 Then

                            ReDim Hairetsu.stEnterMojiS(iStr).cn_f(4)
                            Hairetsu.stEnterMojiS(iStr).cn = iCount
                            Hairetsu.stEnterMojiS(iStr).cn_f(0) = 0
                            Hairetsu.stEnterMojiS(iStr).cn_f(1) = Val(strData2(1))
                            Hairetsu.stEnterMojiS(iStr).cn_f(2) = Val(strData2(2))
                            Hairetsu.stEnterMojiS(iStr).cn_f(3) = Val(strData2(3))
                            Hairetsu.stEnterMojiS(iStr).cn_f(4) = Val(strData2(4))
                        Else
                            Hairetsu.stEnterMojiS(iStr).cn = iCount
                        End If

                        iStr = iStr + 1

                    End If


                Next iGyo

                ReDim Preserve Hairetsu.stEnterMojiS(iStr - 1)

            End If

        End If

        '■６ データ ソリッド
        If bSolid = True Then
            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "sl" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' stEnterSolid is sized by a count from row 0, while the fill below starts at row 2.
            ReDim Hairetsu.stEnterSolid(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                ' This pass, and the sc, se, so and sg passes, start at row 2 like the line pass.
                ' An sl row in the first two rows takes a slot that the trim removes.
                For iGyo = 2 To iMaxGyo


                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)


                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If


                    ' Only rows starting with "lc10 " change the colour in the solid passes,
                    ' taking everything after that prefix. Example: "lc10 255" gives 255. Other lc
                    ' rows are ignored here.
                    If Left(sTxt, 5) = "lc10 " Then
                        iCount = sTxt.Length - 5
                        ' HtchSolidOut writes "lc10 " followed by ClrStr before its triangle rows
                        ' when LineClrFlg is False, so those rows pick up that colour here. The
                        ' rest of the row must convert to Integer. The "lc" & iLnClr form it
                        ' writes otherwise is read here only if it begins with "lc10 ".
                        iLcMIn = Right(sTxt, iCount)

                    End If

                    If Left(sTxt, 2) = "sl" Then

                        ' Eight spaces give four corners, six give three, four give two. Point j
                        ' reads strData(2j+1) and strData(2j+2). PolyLine always has four slots,
                        ' and unused ones keep their defaults. Any other spacing leaves PolyLine
                        ' unset but still counts the entry.
                        If sTxt.Count(Function(c As Char) c = " ") = 8 Then
                            ' Example: "sl 1 2 3 4 5 6 7 8" has eight spaces and gives corners (1,
                            ' 2), (3, 4), (5, 6) and (7, 8).
                            iCount2 = Len(sTxt)
                            i = 0
                            iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                            For i = 1 To 7
                                iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                            Next
                            For i = 1 To 7
                                strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                            Next

                            i = 8
                            strData(8) = Right(sTxt, iCount2 - iLoc1(i - 1))

                            ReDim Hairetsu.stEnterSolid(iStr).PolyLine(3)
                            For j = 0 To 3
                                Hairetsu.stEnterSolid(iStr).PolyLine(j).ptX = Val(strData(j * 2 + 1))
                                Hairetsu.stEnterSolid(iStr).PolyLine(j).ptY = Val(strData(j * 2 + 1 + 1))

                            Next j

                        ElseIf sTxt.Count(Function(c As Char) c = " ") = 6 Then
                            ' HtchSolidOut writes each triangle as "sl " followed by six numbers,
                            ' which makes six spaces, so its rows take this three-corner branch.
                            iCount2 = Len(sTxt)
                            i = 0
                            iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                            For i = 1 To 5
                                iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                            Next
                            For i = 1 To 5
                                strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                            Next

                            i = 6
                            strData(6) = Right(sTxt, iCount2 - iLoc1(i - 1))

                            ReDim Hairetsu.stEnterSolid(iStr).PolyLine(3)
                            For j = 0 To 2
                                Hairetsu.stEnterSolid(iStr).PolyLine(j).ptX = Val(strData(j * 2 + 1))
                                Hairetsu.stEnterSolid(iStr).PolyLine(j).ptY = Val(strData(j * 2 + 1 + 1))

                            Next j


                        ElseIf sTxt.Count(Function(c As Char) c = " ") = 4 Then
                            iCount2 = Len(sTxt)
                            i = 0
                            iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                            For i = 1 To 3
                                iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                            Next
                            For i = 1 To 3
                                strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                            Next

                            i = 4
                            strData(4) = Right(sTxt, iCount2 - iLoc1(i - 1))

                            ReDim Hairetsu.stEnterSolid(iStr).PolyLine(3)
                            ' Example: "sl 1 2 3 4" gives the two points (1, 2) and (3, 4) in
                            ' slots 0 and 1.
                            For j = 0 To 1
                                Hairetsu.stEnterSolid(iStr).PolyLine(j).ptX = Val(strData(j * 2 + 1))
                                Hairetsu.stEnterSolid(iStr).PolyLine(j).ptY = Val(strData(j * 2 + 1 + 1))

                            Next j


                        End If

                        Hairetsu.stEnterSolid(iStr).lg = sGLayerG
                        Hairetsu.stEnterSolid(iStr).ly = sGLayerY
                        ' iLcMIn is not reset between passes. Solids above the first "lc10 " row
                        ' keep the value it last held in an earlier pass, or 0 if none was set.
                        Hairetsu.stEnterSolid(iStr).lc = iLcMIn

                        Hairetsu.stEnterSolid(iStr).Scale = dBairitu

                        iStr = iStr + 1

                    End If

                Next iGyo

                ReDim Preserve Hairetsu.stEnterSolid(iStr - 1)

            End If

            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "sc" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' stEnterSolid_C is sized from a row-0 count, like the other solid kinds.
            ReDim Hairetsu.stEnterSolid_C(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                For iGyo = 2 To iMaxGyo


                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)


                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If


                    If Left(sTxt, 5) = "lc10 " Then
                        iCount = sTxt.Length - 5
                        iLcMIn = Right(sTxt, iCount)

                    End If


                    ' Row "sc" plus eight numbers: x, y, Radius, HnpPcnt, KeiArc, StrArc, ArcAng
                    ' and ArcFlg in that order. The row needs at least eight spaces. se rows use
                    ' the same layout.
                    If Left(sTxt, 2) = "sc" Then

                        iCount2 = Len(sTxt)

                        i = 0
                        ' Seven searches after the first find eight spaces, and the eighth field
                        ' runs from the last space to the end of the row. Example: "sc 1 2 3 4 5 6
                        ' 7 8" gives x 1, y 2, Radius 3 and ArcFlg 8.
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 7
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        For i = 1 To 7
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 8
                        strData(8) = Right(sTxt, iCount2 - iLoc1(i - 1))

                        Hairetsu.stEnterSolid_C(iStr).Crcl_S.ptX = Val(strData(1))
                        Hairetsu.stEnterSolid_C(iStr).Crcl_S.ptY = Val(strData(2))
                        Hairetsu.stEnterSolid_C(iStr).Crcl_S.Radius = Val(strData(3))
                        Hairetsu.stEnterSolid_C(iStr).Crcl_S.HnpPcnt = Val(strData(4))
                        Hairetsu.stEnterSolid_C(iStr).Crcl_S.KeiArc = Val(strData(5))
                        Hairetsu.stEnterSolid_C(iStr).Crcl_S.StrArc = Val(strData(6))
                        Hairetsu.stEnterSolid_C(iStr).Crcl_S.ArcAng = Val(strData(7))
                        Hairetsu.stEnterSolid_C(iStr).Crcl_S.ArcFlg = Val(strData(8))


                        Hairetsu.stEnterSolid_C(iStr).lg = sGLayerG
                        Hairetsu.stEnterSolid_C(iStr).ly = sGLayerY
                        ' The colour comes from the nearest "lc10 " row above, shared with the sl
                        ' rows of the previous pass.
                        Hairetsu.stEnterSolid_C(iStr).lc = iLcMIn

                        Hairetsu.stEnterSolid_C(iStr).Scale = dBairitu

                        iStr = iStr + 1

                    End If

                Next iGyo

                ReDim Preserve Hairetsu.stEnterSolid_C(iStr - 1)

            End If

            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "se" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' stEnterSolid_E is filled exactly like stEnterSolid_C, only from se rows.
            ReDim Hairetsu.stEnterSolid_E(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                For iGyo = 2 To iMaxGyo

                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)

                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If


                    If Left(sTxt, 5) = "lc10 " Then
                        iCount = sTxt.Length - 5
                        iLcMIn = Right(sTxt, iCount)

                    End If


                    If Left(sTxt, 2) = "se" Then

                        iCount2 = Len(sTxt)

                        i = 0
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 7
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        For i = 1 To 7
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 8
                        strData(8) = Right(sTxt, iCount2 - iLoc1(i - 1))


                        ' The field order matches the sc rows above.
                        Hairetsu.stEnterSolid_E(iStr).Crcl_S.ptX = Val(strData(1))
                        Hairetsu.stEnterSolid_E(iStr).Crcl_S.ptY = Val(strData(2))
                        Hairetsu.stEnterSolid_E(iStr).Crcl_S.Radius = Val(strData(3))
                        Hairetsu.stEnterSolid_E(iStr).Crcl_S.HnpPcnt = Val(strData(4))
                        Hairetsu.stEnterSolid_E(iStr).Crcl_S.KeiArc = Val(strData(5))
                        Hairetsu.stEnterSolid_E(iStr).Crcl_S.StrArc = Val(strData(6))
                        Hairetsu.stEnterSolid_E(iStr).Crcl_S.ArcAng = Val(strData(7))
                        Hairetsu.stEnterSolid_E(iStr).Crcl_S.ArcFlg = Val(strData(8))

                        Hairetsu.stEnterSolid_E(iStr).lg = sGLayerG
                        Hairetsu.stEnterSolid_E(iStr).ly = sGLayerY
                        Hairetsu.stEnterSolid_E(iStr).lc = iLcMIn

                        Hairetsu.stEnterSolid_E(iStr).Scale = dBairitu

                        iStr = iStr + 1

                    End If

                Next iGyo

                ReDim Preserve Hairetsu.stEnterSolid_E(iStr - 1)

            End If

            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "so" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' stEnterSolid_O is sized from the count of so rows.
            ReDim Hairetsu.stEnterSolid_O(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                For iGyo = 2 To iMaxGyo

                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)

                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If


                    If Left(sTxt, 5) = "lc10 " Then
                        iCount = sTxt.Length - 5
                        iLcMIn = Right(sTxt, iCount)

                    End If


                    ' Row "so" plus eight numbers; the eighth goes to InnrR instead of ArcFlg. sg
                    ' rows use the same layout.
                    If Left(sTxt, 2) = "so" Then

                        iCount2 = Len(sTxt)

                        i = 0
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 7
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        For i = 1 To 7
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 8
                        strData(8) = Right(sTxt, iCount2 - iLoc1(i - 1))


                        ' Example: "so 1 2 3 4 5 6 7 8" gives centre (1, 2), Radius 3 and InnrR 8.
                        Hairetsu.stEnterSolid_O(iStr).DONUT_S.ptX = Val(strData(1))
                        Hairetsu.stEnterSolid_O(iStr).DONUT_S.ptY = Val(strData(2))
                        Hairetsu.stEnterSolid_O(iStr).DONUT_S.Radius = Val(strData(3))
                        Hairetsu.stEnterSolid_O(iStr).DONUT_S.HnpPcnt = Val(strData(4))
                        Hairetsu.stEnterSolid_O(iStr).DONUT_S.KeiArc = Val(strData(5))
                        Hairetsu.stEnterSolid_O(iStr).DONUT_S.StrArc = Val(strData(6))
                        Hairetsu.stEnterSolid_O(iStr).DONUT_S.ArcAng = Val(strData(7))
                        Hairetsu.stEnterSolid_O(iStr).DONUT_S.InnrR = Val(strData(8))


                        Hairetsu.stEnterSolid_O(iStr).lg = sGLayerG
                        Hairetsu.stEnterSolid_O(iStr).ly = sGLayerY
                        Hairetsu.stEnterSolid_O(iStr).lc = iLcMIn

                        Hairetsu.stEnterSolid_O(iStr).Scale = dBairitu

                        iStr = iStr + 1

                    End If

                Next iGyo

                ReDim Preserve Hairetsu.stEnterSolid_O(iStr - 1)

            End If

            iFcLayerY = 0
            iMaxGyo = UBound(Hairetsu.sArrayJ)

            iStr1 = -1
            For iGyo = 0 To iMaxGyo

                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "sg" Then
                    iStr1 = iStr1 + 1
                    iFcLayerY = 1

                End If

            Next iGyo

            ' stEnterSolid_G is sized from the count of sg rows.
            ReDim Hairetsu.stEnterSolid_G(iStr1)

            If iFcLayerY = 1 Then

                iStr = 0

                For iGyo = 2 To iMaxGyo

                    sTxt = Hairetsu.sArrayJ(iGyo)

                    If Left(sTxt, 2) = "lg" Then
                        sGLayerG = Right(sTxt, 1)
                    End If

                    If sGLayerG = "a" Or sGLayerG = "A" Then
                        iGLayerG = 10
                    ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                        iGLayerG = 11
                    ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                        iGLayerG = 12
                    ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                        iGLayerG = 13
                    ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                        iGLayerG = 14
                    ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                        iGLayerG = 15
                    Else
                        iGLayerG = Val(sGLayerG)
                    End If

                    dBairitu = 1 / _layerScales(iGLayerG)


                    If Left(sTxt, 2) = "ly" Then
                        sGLayerY = Right(sTxt, 1)
                    End If


                    If Left(sTxt, 5) = "lc10 " Then
                        iCount = sTxt.Length - 5
                        iLcMIn = Right(sTxt, iCount)

                    End If


                    If Left(sTxt, 2) = "sg" Then

                        iCount2 = Len(sTxt)

                        i = 0
                        iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                        For i = 1 To 7
                            iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                        Next
                        For i = 1 To 7
                            strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                        Next

                        i = 8
                        strData(8) = Right(sTxt, iCount2 - iLoc1(i - 1))

                        ' The field order matches the so rows above.
                        Hairetsu.stEnterSolid_G(iStr).DONUT_S.ptX = Val(strData(1))
                        Hairetsu.stEnterSolid_G(iStr).DONUT_S.ptY = Val(strData(2))
                        Hairetsu.stEnterSolid_G(iStr).DONUT_S.Radius = Val(strData(3))
                        Hairetsu.stEnterSolid_G(iStr).DONUT_S.HnpPcnt = Val(strData(4))
                        Hairetsu.stEnterSolid_G(iStr).DONUT_S.KeiArc = Val(strData(5))
                        Hairetsu.stEnterSolid_G(iStr).DONUT_S.StrArc = Val(strData(6))
                        Hairetsu.stEnterSolid_G(iStr).DONUT_S.ArcAng = Val(strData(7))
                        Hairetsu.stEnterSolid_G(iStr).DONUT_S.InnrR = Val(strData(8))

                        Hairetsu.stEnterSolid_G(iStr).lg = sGLayerG
                        Hairetsu.stEnterSolid_G(iStr).ly = sGLayerY
                        Hairetsu.stEnterSolid_G(iStr).lc = iLcMIn


                        Hairetsu.stEnterSolid_G(iStr).Scale = dBairitu

                        iStr = iStr + 1

                    End If

                Next iGyo

                ReDim Preserve Hairetsu.stEnterSolid_G(iStr - 1)

            End If

        End If

        '■７ データ ブロック
        iFcLayerY = 0
        iMaxGyo = UBound(Hairetsu.sArrayJ)

        iStr1 = -1
        For iGyo = 0 To iMaxGyo

            sTxt = Hairetsu.sArrayJ(iGyo)

            ' Blocks are loaded regardless of the flags. The prefix is compared in upper case
            ' only.
            If Left(sTxt, 2) = "BL" Then
                iStr1 = iStr1 + 1
                iFcLayerY = 1

            End If

        Next iGyo

        ' stEnterBlock is replaced on every call, whatever flags are passed.
        ReDim Hairetsu.stEnterBlock(iStr1)

        If iFcLayerY = 1 Then

            iStr = 0

            ' Like the other passes from row 2, a BL row in the first two rows takes a slot that
            ' the trim at the end removes.
            For iGyo = 2 To iMaxGyo


                sTxt = Hairetsu.sArrayJ(iGyo)

                If Left(sTxt, 2) = "lg" Then
                    sGLayerG = Right(sTxt, 1)
                End If

                If sGLayerG = "a" Or sGLayerG = "A" Then
                    iGLayerG = 10
                ElseIf sGLayerG = "b" Or sGLayerG = "B" Then
                    iGLayerG = 11
                ElseIf sGLayerG = "c" Or sGLayerG = "C" Then
                    iGLayerG = 12
                ElseIf sGLayerG = "d" Or sGLayerG = "D" Then
                    iGLayerG = 13
                ElseIf sGLayerG = "e" Or sGLayerG = "E" Then
                    iGLayerG = 14
                ElseIf sGLayerG = "f" Or sGLayerG = "F" Then
                    iGLayerG = 15
                Else
                    iGLayerG = Val(sGLayerG)
                End If

                dBairitu = 1 / _layerScales(iGLayerG)

                If Left(sTxt, 2) = "ly" Then
                    sGLayerY = Right(sTxt, 1)
                End If


                ' Row "BL x y name". The name is everything after the third space, so it may
                ' itself contain spaces.
                If Left(sTxt, 2) = "BL" Then

                    iCount2 = Len(sTxt)

                    i = 0
                    iLoc1(0) = InStr(1, sTxt, " ", CompareMethod.Text)
                    For i = 1 To 2
                        iLoc1(i) = InStr(iLoc1(i - 1) + 1, sTxt, " ", CompareMethod.Text)
                    Next
                    For i = 1 To 2
                        strData(i) = Mid(sTxt, iLoc1(i - 1) + 1, iLoc1(i) - iLoc1(i - 1))
                    Next

                    i = 3
                    ' Example: "BL 10 20 door A" has spaces at 3, 6 and 9, so x is "10 ", y is "20
                    ' " and the Name is "door A".
                    strData(3) = Right(sTxt, iCount2 - iLoc1(i - 1))

                    Hairetsu.stEnterBlock(iStr).Point.ptX = Val(strData(1))
                    Hairetsu.stEnterBlock(iStr).Point.ptY = Val(strData(2))
                    Hairetsu.stEnterBlock(iStr).Name = strData(3)
                    Hairetsu.stEnterBlock(iStr).lg = sGLayerG
                    Hairetsu.stEnterBlock(iStr).ly = sGLayerY
                    Hairetsu.stEnterBlock(iStr).Scale = dBairitu

                    iStr = iStr + 1

                End If


            Next iGyo

            ' Blocks carry their group, layer and scale but no colour or type.
            ReDim Preserve Hairetsu.stEnterBlock(iStr - 1)

        End If

        '--------------------------paramater set end-----------------------------------------


    End Sub




End Class
