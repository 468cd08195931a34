''' <summary>
''' Splits a plan outline into simpler polygons, passing data through arrays in Hairetsu and MyCal's
''' boundary arrays. AreaCal and AreaCalC give shoelace areas, absolute for point arrays and signed
''' for LineType segment sets. SolidMake carves the outer outline around each inner outline in turn:
''' each accepted region becomes a row of stRange1, and the remainder, stRange2, is the base polygon
''' for the next outline. SansyaMain ear-clips one polygon into stTriAngle, choosing tips first by
''' distance from the origin, then by seeded random draws. ChckLine joins segments of stChckLine and
''' compares its area with that of a copy offset by 100.
''' </summary>
Module ModelWork
    '****************************************************************************************
    '機能     :ポリゴンの面積計算のための関数(一般的な関数)
    '戻り値   :なし
    '引数     :なし
    '機能説明 :Lessonから移入
    '****************************************************************************************
    Public Function AreaCal(PolyLine() As POINT) As Double
        Dim i As Integer
        Dim xx As Double, yy As Double, yyy As Double
        Dim Ar As Double
        ' Shoelace sum in the form x(i) × (y(i+1) − y(i−1)), wrapping at both ends. Example:
        ' (0,0), (10,0), (10,10), (0,10) give terms 0, 100, 100, 0, so Ar = 200 and the area is
        ' 100.
        Ar = 0

        ' At least two points are needed, because i = 0 reads index 1; the first and last steps
        ' handle the wrap so no index leaves 0..UBound.
        For i = 0 To UBound(PolyLine)
            If (i = 0) Then
                xx = PolyLine(i).ptX
                yy = PolyLine(UBound(PolyLine)).ptY
                yyy = PolyLine(i + 1).ptY
            ElseIf (i < UBound(PolyLine)) Then
                xx = PolyLine(i).ptX
                yy = PolyLine(i - 1).ptY
                yyy = PolyLine(i + 1).ptY
            Else
                xx = PolyLine(UBound(PolyLine)).ptX
                yy = PolyLine(UBound(PolyLine) - 1).ptY
                yyy = PolyLine(0).ptY
            End If

            Ar = Ar + xx * (yyy - yy)
        Next i

        ' Abs makes the result the same for either winding direction, unlike AreaCalC, which
        ' returns the signed value.
        AreaCal = Math.Abs(Ar / 2)

    End Function
    '****************************************************************************************
    '機能     :ポリゴンランダムpoint化のための関数(一般的な関数)
    '戻り値   :なし
    '引数     :なし
    '機能説明 :
    '****************************************************************************************
    Public Function RndmAry(num As Integer) As Integer()
        Dim i As Integer, n As Integer
        Dim shuff As Integer
        Dim temp As Integer
        Dim ary() As Integer
        ' The result has num + 1 entries, a shuffled permutation of 0..num; num = 0 gives {0} and
        ' the loop below never runs.
        ReDim ary(num)

        Dim rnd As Random = New Random() 'rndというオブジェクトが生成される

        For i = 0 To num 'AryをとりあえずPointのインデックス順の数暗ルで配列める
            ary(i) = i
        Next

        ' n starts at num + 1 and each loop step lowers it first, so the first swap is made at
        ' index num.
        n = ary.Length 'ary配列の総数numを求める

        ' Fisher–Yates: each step swaps slot n with a random slot in 0..n, so every order is
        ' equally likely.
        Do While n > 1

            ' For num = 2 the loop runs with n = 2 and then n = 1; slot 0 keeps whatever remains.
            n = n - 1 '総数numを-1に

            shuff = rnd.Next(n + 1) '0~nまでの乱数を取得

            temp = ary(shuff) '整数をシャッフいれ替え

            ary(shuff) = ary(n) 'シャッフの対象を後ろから入れる

            ary(n) = temp
        Loop

        RndmAry = ary

    End Function
    '****************************************************************************************
    '機能     :ポリゴン挟み込み手法による組み合わせ数を
    '       　:ランダムに試したときの各座標を計算してみる.
    '戻り値   :なし
    '引数     :なし
    '機能説明 :座標配列の形成
    '****************************************************************************************
    Public Sub SolidMake(ByRef LstFlg As Boolean, RndmFlg As Integer, ChrngCnt As Integer)
        ' LstFlg comes back True or False to report success; RndmFlg picks ordered or shuffled
        ' outline order; ChrngCnt is only shown in the failure message.
        Dim i As Integer, j As Integer, k As Integer, p As Integer
        Dim ra As Integer, rIa As Integer, rJa As Integer
        Dim ix As Integer, ix1 As Integer, jy As Integer
        Dim rx As Integer, ry As Integer
        Dim iTime As Integer
        Dim rx1 As Double, ry1 As Double, rx2 As Double, ry2 As Double
        Dim bx1 As Double, by1 As Double, bx2 As Double, by2 As Double
        ' SFlg counts the lines of the pair being built: 0 while a first line is sought, 1 once it
        ' is found; it reaches 2 when the second is stored and is reset to 0 at once.
        Dim SMax As Integer, SFlg As Integer, ScCnt As Integer, JNum As Integer
        Dim HnBnx As Integer, HnBna As Integer, HnBnb As Integer, HnBnc As Integer, HnBnd As Integer
        ' rngCnt counts accepted regions and is the next free row of stRange1.
        Dim InCnt As Integer, rngCnt As Integer
        Dim Rndmx() As Integer

        Dim BasePolyLine() As POINT
        ' stHnBni holds base vertices barred for the pending pair and is cleared after each pair;
        ' stHnBnk and stHnBnl record every first line's inner index and base index and are cleared
        ' only per outline; stHnBnj serves as a stop marker holding 0.
        Dim stHnBni As New List(Of Integer)
        Dim stHnBnj As New List(Of Integer)
        Dim stHnBnk As New List(Of Integer)
        Dim stHnBnl As New List(Of Integer)

        ' Indices of inner outlines already carved; the list persists across all rx passes of this
        ' call.
        Dim stRangeMadeFlg As New List(Of Integer)
        Dim ChckNum As Integer, fssFlg As Integer, RngeFssFlg As Integer

        ' Used only to pick the starting offset h1.
        Dim rnd As New Random()

        '--- 初期化処理 ---
        '--- 挟み込み設定値の確認 ---
        '--- the initial configuration ---
        '--- Check the pinch setting value ---
        ScCnt = stPolylineIn.GetLength(0) - 1
        ' Here SMax is the capacity of an inner-outline row, not its point count. It is recomputed
        ' for each outline below.
        SMax = stPolylineIn.GetLength(1) - 1
        ' JNum is the last index of the current base polygon; it is reloaded from stPolylineOt or
        ' stRange2 before each outline.
        JNum = UBound(stPolylineOt)
        ' stRange1 holds one carved region per row, with width SMax * JNum + 1000. Rows never
        ' reached keep zero points.
        ReDim stRange1(ScCnt, SMax * JNum + 1000)

        Dim h1 As Integer
        Dim h2 As Integer
        ' RndmFlg = 0 walks the outlines in index order from each offset 0..ScCnt. RndmFlg = 1
        ' starts at a random h1 in 0..ScCnt-1 and reshuffles the order with RndmAry on every rx.
        ' Both give ScCnt + 1 values of rx.
        If RndmFlg = 0 Then
            h1 = 0
            h2 = ScCnt
        ElseIf RndmFlg = 1 Then
            ' Random.Next(ScCnt) returns 0..ScCnt − 1, or 0 when ScCnt is 0. Example: ScCnt = 3
            ' and h1 = 2 give rx = 2..5, and the Mod below keeps every ix in 0..3.
            h1 = rnd.Next(ScCnt)
            h2 = h1 + ScCnt
        End If
        stRangeMadeFlg.Clear()
        ' RngeFssFlg = 1 marks a failed pass; it stays 0 when every outline is carved in the first
        ' pass, and the later rx values then do nothing.
        rngCnt = 0 : RngeFssFlg = 0
        For rx = h1 To h2
            If RndmFlg = 1 Then
                ' A fresh permutation is drawn on every rx, including values whose pass is
                ' skipped.
                ReDim Rndmx(ScCnt)
                rJa = 0
                For Each i In RndmAry(ScCnt)
                    Rndmx(rJa) = i
                    rJa += 1
                Next
            End If

            ' Only the first pass runs unconditionally. A later rx value runs only after a pass
            ' has failed, and it starts the outline order at a different offset.
            If rx = h1 Or RngeFssFlg = 1 Then
                ' Retrying stops once stRangeMadeFlg holds at least ScCnt outlines or rngCnt
                ' exceeds ScCnt.
                If ScCnt <> 0 And (stRangeMadeFlg.Count >= ScCnt Or rngCnt > ScCnt) Then
                    ' On the first pass stRangeMadeFlg is empty and rngCnt is 0, so this test is
                    ' reached only on a retry, with RngeFssFlg already 1; both branches end the rx
                    ' loop.
                    If UBound(stRange2) = ScCnt Then
                        Exit For
                    Else
                        RngeFssFlg = 1
                        Exit For
                    End If
                Else
                    ' Starting a pass clears the failure mark, so only a failure in this pass can
                    ' set it again.
                    RngeFssFlg = 0
                    For i = 0 To ScCnt
                        If RndmFlg = 0 Then
                            p = i
                        ElseIf RndmFlg = 1 Then
                            p = Rndmx(i)
                        End If
                        ' rx rotates the outline order, and a sum past ScCnt wraps to the front.
                        ' Example: ScCnt = 3, p = 2 and rx = 3 give ix = 1.
                        If p + rx > ScCnt Then
                            ix = (p + rx) Mod (ScCnt + 1)
                        Else
                            ix = p + rx
                        End If

                        ' Outlines carved in an earlier pass are skipped, so a retry works only on
                        ' the rest.
                        If stRangeMadeFlg.Contains(ix) = False Then
                            stHnBni.Clear()
                            stHnBnj.Clear()
                            stHnBnk.Clear()
                            stHnBnl.Clear()

                            '一回目の場合は各出力ポイントで【0】 / 二回目の場合前回最後に採用された多角形を使う
                            '距離を測るだけなので座標を配列にする必要なし
                            ReDim stCandiLine(10000)
                            ReDim stCandiRange(10000)

                            ' On the first outline of the first pass, the outer outline is the
                            ' base. Every later outline is cut from stRange2, the part left over
                            ' by the previous cut.
                            If rx = h1 And i = 0 Then '一回目の場合
                                JNum = UBound(stPolylineOt)
                                ReDim BasePolyLine(JNum)
                                ' Array assignment shares stPolylineOt instead of copying it, so
                                ' the ReDim above is discarded. BasePolyLine is only read from
                                ' here on.
                                BasePolyLine = stPolylineOt
                            Else
                                ' If stRange2 is Nothing, BasePolyLine and JNum keep their values
                                ' from the previous outline.
                                If Not stRange2 Is Nothing Then
                                    JNum = UBound(stRange2)
                                    ReDim BasePolyLine(JNum)
                                    ' Copied point by point into a new array, because stRange2 is
                                    ' re-dimensioned and rewritten further down while BasePolyLine
                                    ' is still being read.
                                    For rIa = 0 To JNum
                                        BasePolyLine(rIa).ptX = stRange2(rIa).ptX
                                        BasePolyLine(rIa).ptY = stRange2(rIa).ptY
                                    Next
                                End If
                            End If

                            '内側線の座標点の数を調べる
                            SMax = -1
                            ' A (0,0) point ends an inner outline, so SMax becomes the last real
                            ' index. If the first point is (0,0), SMax is -1 and the outline
                            ' yields no candidates. A genuine vertex at the origin would end the
                            ' outline there.
                            For rIa = 0 To stPolylineIn.GetLength(1) - 1
                                rx1 = stPolylineIn(ix, rIa).ptX
                                ry1 = stPolylineIn(ix, rIa).ptY
                                If rx1 = 0 And ry1 = 0 Then Exit For

                                SMax = SMax + 1
                            Next

                            ra = 0 : SFlg = 0
                            ' The body never reads HnBnx, so this loop only repeats the
                            ' inner-point scan JNum + 1 times; after stHnBni is cleared, a later
                            ' sweep can pair vertices that were barred before.
                            For HnBnx = 0 To JNum
                                For rIa = 0 To SMax
                                    ' Once stHnBnj holds 0, every remaining attempt for this
                                    ' outline is skipped. This lasts until the lists are cleared
                                    ' for the next outline.
                                    If SFlg < 2 And stHnBnj.Contains(0) = False Then
                                        ' Same (0, 0) stop as in the count above; the SMax bound
                                        ' already ends the loop before it.
                                        rx1 = stPolylineIn(ix, rIa).ptX
                                        ry1 = stPolylineIn(ix, rIa).ptY
                                        If rx1 = 0 And ry1 = 0 Then Exit For

                                        '候補線が候補点と接続している場合には飛ばす
                                        For HnBna = 0 To JNum
                                            ' A base vertex already taken by a pending first line
                                            ' is skipped. A vertex is also skipped when its index
                                            ' is among earlier first-line base vertices and rIa is
                                            ' among earlier first-line inner points. These are two
                                            ' separate memberships, not one stored pair.
                                            If stHnBni.Contains(HnBna) = False AndAlso Not (stHnBnk.Contains(rIa) = True And stHnBnl.Contains(HnBna)) Then
                                                rx2 = BasePolyLine(HnBna).ptX
                                                ry2 = BasePolyLine(HnBna).ptY

                                                '条件に合う候補線を抽出して配列に格納

                                                '問題のないラインであるかを確かめる
                                                '1.候補点-候補内側線間の接続線が各多角形の辺と交差しないかどうか
                                                '   (内部で交差が起きていればIIの状態)
                                                ChckNum = 0
                                                ' The candidate runs from inner point (rx1, ry1) to
                                                ' base vertex (rx2, ry2). It is tested against every
                                                ' edge of every inner outline, including the closing
                                                ' edge between the last real point and point 0. Any
                                                ' hit leaves ChckNum non-zero and drops the
                                                ' candidate.
                                                For HnBnb = 0 To ScCnt
                                                    ' InCnt becomes the last real index of outline
                                                    ' HnBnb, found the same way as SMax.
                                                    InCnt = -1
                                                    For HnBnc = 0 To stPolylineIn.GetLength(1) - 1
                                                        bx1 = stPolylineIn(HnBnb, HnBnc).ptX
                                                        by1 = stPolylineIn(HnBnb, HnBnc).ptY
                                                        If bx1 = 0 And by1 = 0 Then Exit For

                                                        InCnt = InCnt + 1 '点の数
                                                    Next

                                                    '2.線上に端点をもつ
                                                    For HnBnc = 0 To InCnt
                                                        ' Edges run from HnBnc to HnBnc + 1; the final index
                                                        ' closes the outline.
                                                        If HnBnc <> InCnt Then
                                                            bx1 = stPolylineIn(HnBnb, HnBnc).ptX
                                                            by1 = stPolylineIn(HnBnb, HnBnc).ptY
                                                            bx2 = stPolylineIn(HnBnb, HnBnc + 1).ptX
                                                            by2 = stPolylineIn(HnBnb, HnBnc + 1).ptY
                                                        Else
                                                            ' For the closing edge the endpoints are given as
                                                            ' point 0 to point InCnt.
                                                            bx1 = stPolylineIn(HnBnb, 0).ptX
                                                            by1 = stPolylineIn(HnBnb, 0).ptY
                                                            bx2 = stPolylineIn(HnBnb, InCnt).ptX
                                                            by2 = stPolylineIn(HnBnb, InCnt).ptY
                                                        End If

                                                        ' Each test only overwrites ChckNum with its own
                                                        ' code; later code only checks whether ChckNum is
                                                        ' still 0.
                                                        If MyCal.JdgLineIntSec(rx1, ry1, rx2, ry2, bx1, by1, bx2, by2) = True Then ChckNum = 1
                                                        If MyCal.JdgLineIncruding2(rx1, ry1, rx2, ry2, bx1, by1, bx2, by2) = True Then ChckNum = 2
                                                        ' The edge that starts at the candidate's own inner
                                                        ' point is exempt here, since that vertex always
                                                        ' lies on the candidate. 0.0001 is the tolerance for
                                                        ' treating two coordinates as the same point.
                                                        If Not (Math.Abs(bx1 - rx1) < 0.0001 And Math.Abs(by1 - ry1) < 0.0001) AndAlso MyCal.JdgLineSegPointN(bx1, by1, rx1, ry1, rx2, ry2) = True Then ChckNum = 3

                                                    Next
                                                Next

                                                '3.候補点-候補点間の線が線上に端点をもつ場合
                                                fssFlg = 0
                                                For HnBnc = 0 To JNum
                                                    If HnBnc <> JNum Then
                                                        bx1 = BasePolyLine(HnBnc).ptX
                                                        by1 = BasePolyLine(HnBnc).ptY
                                                        bx2 = BasePolyLine(HnBnc + 1).ptX
                                                        by2 = BasePolyLine(HnBnc + 1).ptY
                                                    Else
                                                        bx1 = BasePolyLine(JNum).ptX
                                                        by1 = BasePolyLine(JNum).ptY
                                                        bx2 = BasePolyLine(0).ptX
                                                        by2 = BasePolyLine(0).ptY
                                                    End If

                                                    ' The candidate is also tested against every edge of
                                                    ' the current base polygon, including the closing
                                                    ' edge from JNum to 0.
                                                    If MyCal.JdgLineIntSec(rx1, ry1, rx2, ry2, bx1, by1, bx2, by2) = True Then fssFlg = 1
                                                Next

                                                '4.候補線と既に採用されている候補線とは共有点外で交わっていないかどうか
                                                Dim CndCnt As Integer
                                                ' Reset for every candidate; it stays 0 while SFlg
                                                ' is 0, since a first line has no partner to compare
                                                ' with.
                                                CndCnt = 0
                                                ' The second line of a pair must not cross the first
                                                ' line. It also must not share the first line's base
                                                ' vertex or inner point within 0.0001.
                                                If SFlg = 1 Then
                                                    ' While SFlg is 1 the pending first line sits at
                                                    ' stCandiLine(ra), because ra advances only when a
                                                    ' pair completes.
                                                    bx1 = stCandiLine(ra).CnctLine1.StPoint.ptX
                                                    by1 = stCandiLine(ra).CnctLine1.StPoint.ptY
                                                    bx2 = stCandiLine(ra).CnctLine1.EnPoint.ptX
                                                    by2 = stCandiLine(ra).CnctLine1.EnPoint.ptY
                                                    If MyCal.JdgLineIntSec(rx1, ry1, rx2, ry2, bx1, by1, bx2, by2) = True Then CndCnt = 1
                                                    If Math.Abs(rx2 - bx2) < 0.0001 And Math.Abs(ry2 - by2) < 0.0001 Then
                                                        CndCnt = 2
                                                    ElseIf Math.Abs(rx1 - bx1) < 0.0001 And Math.Abs(ry1 - by1) < 0.0001 Then
                                                        CndCnt = 3
                                                    End If
                                                End If

                                                '各確認がなされた後に2回目以降の部分
                                                If ChckNum = 0 And fssFlg = 0 And CndCnt = 0 Then
                                                    ' A candidate that passed every test becomes the
                                                    ' first line when SFlg was 0, or the second when it
                                                    ' was 1.
                                                    SFlg = SFlg + 1
                                                    If SFlg = 1 Then
                                                        stHnBni.Add(HnBna)
                                                        ' At the seam, the vertex across the closing edge is
                                                        ' barred as well: JNum when the first line ends at
                                                        ' 0, and 0 when it ends at JNum.
                                                        If HnBna = 0 Then
                                                            stHnBni.Add(JNum)
                                                        ElseIf HnBna = JNum Then
                                                            stHnBni.Add(0)
                                                        End If
                                                        ' Inum1 and Jnum1 keep the indices and CnctLine1 the
                                                        ' coordinates, running from inner point to base
                                                        ' vertex.
                                                        stCandiLine(ra).Inum1 = rIa
                                                        stCandiLine(ra).Jnum1 = HnBna
                                                        stCandiLine(ra).CnctLine1.StPoint.ptX = rx1
                                                        stCandiLine(ra).CnctLine1.StPoint.ptY = ry1
                                                        stCandiLine(ra).CnctLine1.EnPoint.ptX = rx2
                                                        stCandiLine(ra).CnctLine1.EnPoint.ptY = ry2

                                                        stHnBnk.Add(rIa)
                                                        stHnBnl.Add(HnBna)
                                                        ' Exit For leaves only the base-vertex loop, so the
                                                        ' second line is searched from the next inner point
                                                        ' on. If the first line starts at the last inner
                                                        ' point SMax, there is no next point in this pass.
                                                        ' The 0 added to stHnBnj then blocks every further
                                                        ' attempt for this outline.
                                                        If rIa <> SMax Then '0か最大値に近い場合棄却-閉ベクトル順定義内容確認後解除
                                                            Exit For
                                                        Else
                                                            '=中ヌキができる場合に
                                                            stHnBnj.Add(0)
                                                            Exit For
                                                        End If

                                                    ElseIf SFlg = 2 Then
                                                        ' The second line goes into the same slot,
                                                        ' completing pair ra.
                                                        stCandiLine(ra).Inum2 = rIa
                                                        stCandiLine(ra).Jnum2 = HnBna
                                                        stCandiLine(ra).CnctLine2.StPoint.ptX = rx1
                                                        stCandiLine(ra).CnctLine2.StPoint.ptY = ry1
                                                        stCandiLine(ra).CnctLine2.EnPoint.ptX = rx2
                                                        stCandiLine(ra).CnctLine2.EnPoint.ptY = ry2

                                                        '値を初期化し次の内側候補線提示に移る
                                                        SFlg = 0
                                                        stHnBni.Clear()
                                                        stHnBnj.Clear()
                                                        ' The next pair goes to the next slot; a first line
                                                        ' still pending when the loops end is never counted
                                                        ' and is cut off by the trim below.
                                                        ra = ra + 1
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            Next

                            '配列縮小処理	'余分を0にする
                            ReDim Preserve stCandiLine(ra - 1)
                            ' With no pair at all, ReDim Preserve to −1 leaves an empty array, the
                            ' region loop below does not run, ChckNum stays 0 and the pass ends as
                            ' a failure.
                            If ra = 0 Then
                                RngeFssFlg = 1
                            End If

                            ' ChckNum is reused here as a found flag: it becomes 1 once a region
                            ' is accepted.
                            ChckNum = 0
                            ' The loop reuses ra as its counter. Its bound, ra - 1, is fixed when
                            ' the loop starts. After the Exit For below, ra still points at the
                            ' accepted candidate. ix1, jy, HnBnx, HnBna, CnctLine1 and CnctLine2
                            ' then hold that candidate's values, and the second array below is
                            ' built from them.
                            For ra = 0 To ra - 1
                                ' The capacity SMax * JNum + 10 is trimmed to the 2 + rIa points
                                ' actually written once the region is built.
                                ReDim stCandiRange(ra).Range(SMax * JNum + 10)
                                ' These four reuse loop variables as plain storage for the
                                ' candidate's indices.
                                ix1 = stCandiLine(ra).Inum1
                                jy = stCandiLine(ra).Inum2
                                HnBnx = stCandiLine(ra).Jnum1
                                HnBna = stCandiLine(ra).Jnum2

                                ' rIa counts the points written after the first two, so the region
                                ' ends up with 2 + rIa points.
                                rIa = 0
                                ' Region order: inner point Inum1 to base vertex Jnum1, then the
                                ' base vertices after Jnum1 up to Jnum2, wrapping past JNum when
                                ' Jnum1 >= Jnum2. Then base vertex Jnum2 to inner point Inum2.
                                ' Last come the inner points strictly between Inum1 and Inum2,
                                ' walked downward, and the region closes back at Inum1.
                                stCandiRange(ra).Range(0).ptX = stCandiLine(ra).CnctLine1.StPoint.ptX
                                stCandiRange(ra).Range(0).ptY = stCandiLine(ra).CnctLine1.StPoint.ptY
                                stCandiRange(ra).Range(1).ptX = stCandiLine(ra).CnctLine1.EnPoint.ptX
                                stCandiRange(ra).Range(1).ptY = stCandiLine(ra).CnctLine1.EnPoint.ptY
                                ' Example with JNum = 5: Jnum1 = 1 and Jnum2 = 4 add base vertices
                                ' 2 and 3; Jnum1 = 4 and Jnum2 = 1 add 5, then 0.
                                If HnBnx < HnBna Then
                                    For j = 0 To JNum
                                        If j > HnBnx And j < HnBna Then
                                            stCandiRange(ra).Range(2 + rIa).ptX = BasePolyLine(j).ptX
                                            stCandiRange(ra).Range(2 + rIa).ptY = BasePolyLine(j).ptY
                                            rIa = rIa + 1
                                        End If
                                    Next
                                Else
                                    For j = 0 To JNum
                                        If j > HnBnx Then
                                            stCandiRange(ra).Range(2 + rIa).ptX = BasePolyLine(j).ptX
                                            stCandiRange(ra).Range(2 + rIa).ptY = BasePolyLine(j).ptY
                                            rIa = rIa + 1
                                        End If
                                    Next
                                    For j = 0 To HnBna - 1
                                        stCandiRange(ra).Range(2 + rIa).ptX = BasePolyLine(j).ptX
                                        stCandiRange(ra).Range(2 + rIa).ptY = BasePolyLine(j).ptY
                                        rIa = rIa + 1
                                    Next
                                End If

                                ' CnctLine2.EnPoint is base vertex Jnum2 and its StPoint is inner
                                ' point Inum2, so the region turns back inward here.
                                stCandiRange(ra).Range(2 + rIa).ptX = stCandiLine(ra).CnctLine2.EnPoint.ptX
                                stCandiRange(ra).Range(2 + rIa).ptY = stCandiLine(ra).CnctLine2.EnPoint.ptY
                                rIa = rIa + 1
                                stCandiRange(ra).Range(2 + rIa).ptX = stCandiLine(ra).CnctLine2.StPoint.ptX
                                stCandiRange(ra).Range(2 + rIa).ptY = stCandiLine(ra).CnctLine2.StPoint.ptY
                                rIa = rIa + 1

                                ' Example with SMax = 5: Inum1 = 1 and Inum2 = 4 add points 3 and
                                ' 2. Inum1 = 4 and Inum2 = 1 add point 0, then point 5.
                                If jy > ix1 Then
                                    For ry = 0 To SMax
                                        iTime = SMax - ry
                                        If iTime > ix1 And iTime < jy Then
                                            stCandiRange(ra).Range(2 + rIa).ptX = stPolylineIn(ix, iTime).ptX
                                            stCandiRange(ra).Range(2 + rIa).ptY = stPolylineIn(ix, iTime).ptY
                                            rIa = rIa + 1
                                        End If
                                    Next
                                Else
                                    For ry = 0 To SMax
                                        iTime = SMax - ry
                                        If iTime < jy Then
                                            stCandiRange(ra).Range(2 + rIa).ptX = stPolylineIn(ix, iTime).ptX
                                            stCandiRange(ra).Range(2 + rIa).ptY = stPolylineIn(ix, iTime).ptY
                                            rIa = rIa + 1
                                        End If
                                    Next
                                    For ry = 0 To SMax
                                        iTime = SMax - ry
                                        If iTime > ix1 Then
                                            stCandiRange(ra).Range(2 + rIa).ptX = stPolylineIn(ix, iTime).ptX
                                            stCandiRange(ra).Range(2 + rIa).ptY = stPolylineIn(ix, iTime).ptY
                                            rIa = rIa + 1
                                        End If
                                    Next
                                End If
                                ' Trimmed to its 2 + rIa points before its edges are loaded.
                                ReDim Preserve stCandiRange(ra).Range(2 + rIa - 1)

                                ' HnBnd is the last point index and also the last edge index,
                                ' since the closing edge counts as one.
                                HnBnd = UBound(stCandiRange(ra).Range)

                                ' The closed edge list of the region is loaded into
                                ' MyCal.BoundX1/Y1/X2/Y2 before JdgPntInPoly3 is queried. The last
                                ' edge runs from the final point back to point 0.
                                ClassLibraryThings.Calculation2D.LineBoundary(HnBnd)
                                For j = 0 To HnBnd
                                    If j <> HnBnd Then
                                        bx1 = stCandiRange(ra).Range(j).ptX
                                        by1 = stCandiRange(ra).Range(j).ptY
                                        bx2 = stCandiRange(ra).Range(j + 1).ptX
                                        by2 = stCandiRange(ra).Range(j + 1).ptY
                                    Else
                                        bx1 = stCandiRange(ra).Range(HnBnd).ptX
                                        by1 = stCandiRange(ra).Range(HnBnd).ptY
                                        bx2 = stCandiRange(ra).Range(0).ptX
                                        by2 = stCandiRange(ra).Range(0).ptY
                                    End If

                                    MyCal.BoundX1(j) = bx1
                                    MyCal.BoundY1(j) = by1
                                    MyCal.BoundX2(j) = bx2
                                    MyCal.BoundY2(j) = by2
                                Next
                                ' k = 1 marks the region as containing a point of another outline.
                                k = 0

                                ' The region is rejected when JdgPntInPoly3 reports a point of any
                                ' other inner outline inside it. Only the first candidate, in list
                                ' order, that passes is used.
                                For HnBnb = 0 To ScCnt
                                    ' The outline being carved is skipped, since its own points
                                    ' form part of the region's boundary.
                                    If ix <> HnBnb Then
                                        ' Points 0..SMax of every other row are tested, where SMax
                                        ' is the last index of the current outline, not of row
                                        ' HnBnb.
                                        For HnBnc = 0 To SMax
                                            bx1 = stPolylineIn(HnBnb, HnBnc).ptX
                                            by1 = stPolylineIn(HnBnb, HnBnc).ptY
                                            ' k only moves from 0 to 1, so one enclosed point is
                                            ' enough to reject the region.
                                            If MyCal.JdgPntInPoly3(bx1, by1) = True Then k = 1
                                        Next
                                    End If
                                Next
                                ' The accepted region becomes row rngCnt of stRange1. Outline ix
                                ' is recorded in stRangeMadeFlg, so later passes skip it.
                                If k = 0 Then
                                    '仮の近似多角形を作りだし、それをもとにランダムに条件を満たす最適解の検索を開始
                                    ix1 = stCandiLine(ra).Inum1
                                    jy = stCandiLine(ra).Inum2
                                    HnBnx = stCandiLine(ra).Jnum1
                                    HnBna = stCandiLine(ra).Jnum2
                                    CnctLine1 = stCandiLine(ra).CnctLine1
                                    CnctLine2 = stCandiLine(ra).CnctLine2

                                    ' Copies the 2 + rIa region points into row rngCnt; the rest
                                    ' of the row keeps the (0, 0) it was created with.
                                    For HnBnb = 0 To 2 + rIa - 1
                                        stRange1(rngCnt, HnBnb).ptX = stCandiRange(ra).Range(HnBnb).ptX
                                        stRange1(rngCnt, HnBnb).ptY = stCandiRange(ra).Range(HnBnb).ptY
                                        ' The Contains check keeps ix listed once even though this
                                        ' line runs for every point.
                                        If stRangeMadeFlg.Contains(ix) = False Then stRangeMadeFlg.Add(ix)
                                    Next
                                    rngCnt = rngCnt + 1
                                    ChckNum = 1
                                    ' Leaves the candidate loop; with ChckNum = 1 the remainder is
                                    ' built next.
                                    Exit For
                                End If
                            Next
                            ' When no candidate passed for this outline, the pass stops. The next
                            ' rx value retries the outlines not yet carved, starting from the
                            ' current stRange2.
                            If ChckNum = 0 Then
                                RngeFssFlg = 1
                                Exit For
                            End If

                            '第二次配列の作成
                            rIa = 0
                            ' stRange2 is the part left once the accepted region is cut away. It
                            ' runs from inner point Inum2 along CnctLine2 to base vertex Jnum2,
                            ' then over the base vertices after Jnum2 round to Jnum1, then back
                            ' along CnctLine1 to inner point Inum1. It closes with the inner
                            ' points on the other side of Inum1 and Inum2. The next outline uses
                            ' it as BasePolyLine.
                            ReDim stRange2(SMax * SMax + JNum * 10 + 100)
                            stRange2(0).ptX = CnctLine2.StPoint.ptX
                            stRange2(0).ptY = CnctLine2.StPoint.ptY
                            stRange2(1).ptX = CnctLine2.EnPoint.ptX
                            stRange2(1).ptY = CnctLine2.EnPoint.ptY
                            ' Example with JNum = 5, Jnum1 = 1, Jnum2 = 4: the else branch adds 5,
                            ' then 0, the base vertices the region did not take.
                            If HnBna < HnBnx Then
                                For j = 0 To JNum
                                    If j > HnBna And j < HnBnx Then
                                        stRange2(2 + rIa).ptX = BasePolyLine(j).ptX
                                        stRange2(2 + rIa).ptY = BasePolyLine(j).ptY
                                        rIa = rIa + 1
                                    End If
                                Next
                            Else
                                For j = 0 To JNum
                                    If j > HnBna Then
                                        stRange2(2 + rIa).ptX = BasePolyLine(j).ptX
                                        stRange2(2 + rIa).ptY = BasePolyLine(j).ptY
                                        rIa = rIa + 1
                                    End If
                                Next
                                For j = 0 To HnBnx - 1
                                    stRange2(2 + rIa).ptX = BasePolyLine(j).ptX
                                    stRange2(2 + rIa).ptY = BasePolyLine(j).ptY
                                    rIa = rIa + 1
                                Next
                            End If

                            ' Going back in along CnctLine1: base vertex Jnum1 first, then inner
                            ' point Inum1.
                            stRange2(2 + rIa).ptX = CnctLine1.EnPoint.ptX
                            stRange2(2 + rIa).ptY = CnctLine1.EnPoint.ptY
                            rIa = rIa + 1
                            stRange2(2 + rIa).ptX = CnctLine1.StPoint.ptX
                            stRange2(2 + rIa).ptY = CnctLine1.StPoint.ptY
                            rIa = rIa + 1

                            ' Example with SMax = 5, Inum1 = 1, Inum2 = 4: the else branch adds
                            ' inner point 0, then 5, the points the region did not take.
                            If ix1 > jy Then
                                For ry = 0 To SMax
                                    iTime = SMax - ry
                                    If iTime > jy And iTime < ix1 Then
                                        stRange2(2 + rIa).ptX = stPolylineIn(ix, iTime).ptX
                                        stRange2(2 + rIa).ptY = stPolylineIn(ix, iTime).ptY
                                        rIa = rIa + 1
                                    End If
                                Next
                            Else
                                For ry = 0 To SMax
                                    iTime = SMax - ry
                                    If iTime < ix1 Then
                                        stRange2(2 + rIa).ptX = stPolylineIn(ix, iTime).ptX
                                        stRange2(2 + rIa).ptY = stPolylineIn(ix, iTime).ptY
                                        rIa = rIa + 1
                                    End If
                                Next
                                For ry = 0 To SMax
                                    iTime = SMax - ry
                                    If iTime > jy Then
                                        stRange2(2 + rIa).ptX = stPolylineIn(ix, iTime).ptX
                                        stRange2(2 + rIa).ptY = stPolylineIn(ix, iTime).ptY
                                        rIa = rIa + 1
                                    End If
                                Next
                            End If
                            ' Trimmed to the 2 + rIa points written.
                            ReDim Preserve stRange2(2 + rIa - 1)

                        End If
                    Next
                End If
            End If
        Next

        Dim br As DialogResult
        ' On failure the user is asked whether to retry, with attempt number ChrngCnt + 1 shown.
        ' Application.Exit only requests shutdown and returns, so stRange2 is still reset and
        ' LstFlg still set to False after a No.
        If RngeFssFlg = 1 Then
            ' ChrngCnt is read only here, for the attempt number in the message.
            br = MessageBox.Show("領域が複雑なためパラメーターを変えて再試行します。 " & (ChrngCnt + 1) & "回目",
                   "通知",
                   MessageBoxButtons.YesNo,
                   MessageBoxIcon.Error)
            ' Any answer other than Yes requests shutdown.
            If br <> DialogResult.Yes Then
                Application.Exit()
            End If
            ' A failed run leaves stRange2 as a single (0, 0) point.
            ReDim stRange2(0)
            LstFlg = False
        Else
            ' True only when the last pass that ran ended without marking a failure.
            LstFlg = True

        End If

    End Sub
    '****************************************************************************************
    '機能     :標準線を使用して近似形状の求算
    '戻り値   :なし
    '引数     :なし
    '機能説明 :
    '****************************************************************************************
    Public Sub SansyaMain(stStrtPoly() As POINT, ByRef ChckFlg As Integer)
        ' ChckFlg comes back 1 when the triangles' areas add up to the polygon's area within 1, −1
        ' when they do not, and 0 when fewer than three points were given.
        Dim h As Integer, i As Integer, j As Integer, k As Integer, p As Integer, q As Integer, r As Integer
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, cx As Double, cy As Double
        Dim xx1 As Double, yy1 As Double
        ' nmb is the input's last index, nmp the last triangle index, and nmd the last index of
        ' the polygon being clipped.
        Dim nmb As Integer, nmp As Integer, nmd As Integer
        Dim arefzb As Double, arefzi As Double, arefzy As Double, ComFlg As Double
        Dim stPolylinem() As POINT
        Dim stTriPnt(2) As POINT
        Dim stTopPnt As Integer, Basis2 As Double, ChkNum As Integer, SumAref As Double, ScAref As Double, TriSum As Double
        Dim TopList As New List(Of Integer)
        Dim stAref_t2() As POINT, stAref_t1() As POINT
        Dim stRefTriAngle() As Triangle
        Dim DlgRslt As DialogResult
        ' stOrgPoly shares the input array; stStrtPoly is only ever reassigned to new arrays,
        ' never written element by element, so stOrgPoly still holds the original outline for the
        ' random attempts.
        Dim stOrgPoly() As POINT = stStrtPoly
        ChckFlg = 0


        ' ScAref, the whole polygon's area, is the total the triangle areas must reach.
        ScAref = AreaCal(stStrtPoly) 	'対象外の多角形の総面積
        nmb = UBound(stStrtPoly)
        ' Fewer than three points: the method returns with ChckFlg 0 and stTriAngle untouched.
        If nmb < 2 Then
            Exit Sub
        End If
        ' stAref_t1 is the three-point buffer for measuring each finished triangle.
        ReDim stAref_t1(2)

        If nmb > 2 Then
            ' nmp is the last triangle index. For example, 5 vertices give nmb = 4 and nmp = 2,
            ' which is three triangles.
            nmp = nmb - 2
            ReDim stTriAngle(nmp)
            ' stRefTriAngle holds one random attempt's triangles before they may be copied into
            ' stTriAngle.
            ReDim stRefTriAngle(nmp)

            ' Each j tries to clip one ear, so the polygon loses one vertex per success; when
            ' every earlier clip succeeded, the last j meets three vertices and stores them
            ' directly.
            For j = 0 To nmp
                ' arefzb is the current polygon's area before this clip.
                arefzb = AreaCal(stStrtPoly)
                nmd = UBound(stStrtPoly)
                ' h = 1 asks for a new tip; it stays 0 once a tip passes both tests, and the
                ' remaining r steps then do nothing.
                h = 1
                ' TopList holds the tips already tried for this j, so each vertex is tried once
                ' while untried ones remain.
                TopList.Clear()

                If nmd > 2 Then
                    For r = 0 To nmd
                        If h = 1 Then
                            h = 0
                            Basis2 = 0
                            ' The next tip tried is the untried vertex with the largest x² + y².
                            ' Basis2 starts at 0, so a vertex at the origin is never picked.
                            For k = 0 To nmd
                                ' When every vertex is already in TopList, nothing is chosen and
                                ' stTopPnt keeps its previous value, so that vertex is tested
                                ' again.
                                If TopList.Contains(k) = False Then
                                    x1 = stStrtPoly(k).ptX
                                    y1 = stStrtPoly(k).ptY
                                    ComFlg = x1 ^ 2 + y1 ^ 2
                                    If Basis2 < ComFlg Then
                                        Basis2 = ComFlg
                                        stTopPnt = k
                                    End If
                                End If
                            Next

                            TopList.Add(stTopPnt)
                            ' stAref_t2 is the polygon with the tip removed; its area arefzy feeds
                            ' the ear test.
                            p = 0 : ReDim stAref_t2(nmd)
                            For q = 0 To nmd
                                If q <> stTopPnt Then
                                    stAref_t2(p) = stStrtPoly(q)
                                    p = p + 1
                                End If
                            Next
                            ReDim Preserve stAref_t2(p - 1)
                            arefzy = Math.Abs(AreaCal(stAref_t2))

                            ' The three branches differ only in how the tip's neighbours wrap: tip
                            ' 0 uses nmd and 1, tip nmd uses nmd − 1 and 0.
                            If stTopPnt = 0 Then	'頂点が初めの場合
                                x1 = stStrtPoly(nmd).ptX
                                y1 = stStrtPoly(nmd).ptY
                                x2 = stStrtPoly(0).ptX
                                y2 = stStrtPoly(0).ptY
                                x3 = stStrtPoly(1).ptX
                                y3 = stStrtPoly(1).ptY
                                ' (cx, cy) is the triangle's centroid, the start of the segments
                                ' tested below.
                                cx = (x1 + x2 + x3) / 3
                                cy = (y1 + y2 + y3) / 3
                                stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                arefzi = AreaCal(stTriPnt)
                                ' Ear test: removing a convex tip lowers the area by exactly the
                                ' triangle's area. Removing a reflex tip leaves a larger area than
                                ' before, so the 0.1 tolerance rejects it. Example: a square of
                                ' side 10 has area 100; dropping one corner leaves 50, and that
                                ' corner's triangle is 50.
                                If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                    ' Every other vertex is joined to the triangle's centroid. If
                                    ' one of these segments crosses none of the three sides, h
                                    ' becomes 1 and the tip is rejected; this is how a vertex
                                    ' lying inside the triangle is caught.
                                    For i = 0 To nmd
                                        ' The triangle's own three corners are left out of the
                                        ' test.
                                        If Not (i = 0 Or i = nmd Or i = 1) Then
                                            xx1 = stStrtPoly(i).ptX
                                            yy1 = stStrtPoly(i).ptY
                                            ChkNum = 0
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                            If ChkNum = 0 Then h = 1
                                        End If
                                    Next
                                    ' stTopPnt keeps the accepted tip, which the removal step
                                    ' after these loops drops.
                                    If h = 0 Then
                                        stTriAngle(j).TopPnt = stStrtPoly(0)
                                        stTriAngle(j).BasePntA = stStrtPoly(nmd)
                                        stTriAngle(j).BasePntB = stStrtPoly(1)
                                    End If
                                Else
                                    ' Failing the area test sets h back to 1, so the next r picks
                                    ' another tip.
                                    h = 1
                                End If

                            ElseIf stTopPnt = nmd Then	'頂点が再後の場合

                                x1 = stStrtPoly(nmd - 1).ptX
                                y1 = stStrtPoly(nmd - 1).ptY
                                x2 = stStrtPoly(nmd).ptX
                                y2 = stStrtPoly(nmd).ptY
                                x3 = stStrtPoly(0).ptX
                                y3 = stStrtPoly(0).ptY
                                cx = (x1 + x2 + x3) / 3
                                cy = (y1 + y2 + y3) / 3
                                stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                arefzi = AreaCal(stTriPnt)
                                If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                    For i = 0 To nmd
                                        If Not (i = nmd - 1 Or i = nmd Or i = 0) Then
                                            xx1 = stStrtPoly(i).ptX
                                            yy1 = stStrtPoly(i).ptY
                                            ChkNum = 0
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                            If ChkNum = 0 Then h = 1
                                        End If
                                    Next
                                    If h = 0 Then
                                        stTriAngle(j).TopPnt = stStrtPoly(nmd)
                                        stTriAngle(j).BasePntA = stStrtPoly(nmd - 1)
                                        stTriAngle(j).BasePntB = stStrtPoly(0)
                                    End If
                                Else
                                    h = 1
                                End If

                            Else		'タテ内円の中間頂点である場合
                                x1 = stStrtPoly(stTopPnt - 1).ptX			'複数の基部点がある場合何番目かを記録し次の動作での基点移動に備える
                                y1 = stStrtPoly(stTopPnt - 1).ptY
                                x2 = stStrtPoly(stTopPnt).ptX
                                y2 = stStrtPoly(stTopPnt).ptY
                                x3 = stStrtPoly(stTopPnt + 1).ptX
                                y3 = stStrtPoly(stTopPnt + 1).ptY
                                cx = (x1 + x2 + x3) / 3
                                cy = (y1 + y2 + y3) / 3
                                stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                arefzi = AreaCal(stTriPnt)
                                If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                    For i = 0 To nmd
                                        If Not (i = stTopPnt - 1 Or i = stTopPnt Or i = stTopPnt + 1) Then
                                            xx1 = stStrtPoly(i).ptX
                                            yy1 = stStrtPoly(i).ptY
                                            ChkNum = 0
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                            If ChkNum = 0 Then h = 1
                                        End If
                                    Next
                                    If h = 0 Then
                                        stTriAngle(j).TopPnt = stStrtPoly(stTopPnt)
                                        stTriAngle(j).BasePntA = stStrtPoly(stTopPnt - 1)
                                        stTriAngle(j).BasePntB = stStrtPoly(stTopPnt + 1)
                                    End If
                                Else
                                    h = 1
                                End If
                            End If

                        End If
                    Next
                    ' A second run of nmd + 1 tries, identical to the first, acts only when the
                    ' first ends with h still 1.
                    For r = 0 To nmd
                        If h = 1 Then
                            h = 0
                            Basis2 = 0
                            For k = 0 To nmd
                                If TopList.Contains(k) = False Then
                                    x1 = stStrtPoly(k).ptX
                                    y1 = stStrtPoly(k).ptY
                                    ComFlg = x1 ^ 2 + y1 ^ 2
                                    If Basis2 < ComFlg Then
                                        Basis2 = ComFlg
                                        stTopPnt = k
                                    End If
                                End If
                            Next

                            TopList.Add(stTopPnt)
                            p = 0 : ReDim stAref_t2(nmd)
                            For q = 0 To nmd
                                If q <> stTopPnt Then
                                    stAref_t2(p) = stStrtPoly(q)
                                    p = p + 1
                                End If
                            Next
                            ReDim Preserve stAref_t2(p - 1)
                            arefzy = Math.Abs(AreaCal(stAref_t2))

                            If stTopPnt = 0 Then	'頂点が初めの場合
                                x1 = stStrtPoly(nmd).ptX
                                y1 = stStrtPoly(nmd).ptY
                                x2 = stStrtPoly(0).ptX
                                y2 = stStrtPoly(0).ptY
                                x3 = stStrtPoly(1).ptX
                                y3 = stStrtPoly(1).ptY
                                cx = (x1 + x2 + x3) / 3
                                cy = (y1 + y2 + y3) / 3
                                stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                arefzi = AreaCal(stTriPnt)
                                If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                    For i = 0 To nmd
                                        If Not (i = 0 Or i = nmd Or i = 1) Then
                                            xx1 = stStrtPoly(i).ptX
                                            yy1 = stStrtPoly(i).ptY
                                            ChkNum = 0
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                            If ChkNum = 0 Then h = 1
                                        End If
                                    Next
                                    If h = 0 Then
                                        stTriAngle(j).TopPnt = stStrtPoly(0)
                                        stTriAngle(j).BasePntA = stStrtPoly(nmd)
                                        stTriAngle(j).BasePntB = stStrtPoly(1)
                                    End If
                                Else
                                    h = 1
                                End If

                            ElseIf stTopPnt = nmd Then	'頂点が再後の場合

                                x1 = stStrtPoly(nmd - 1).ptX
                                y1 = stStrtPoly(nmd - 1).ptY
                                x2 = stStrtPoly(nmd).ptX
                                y2 = stStrtPoly(nmd).ptY
                                x3 = stStrtPoly(0).ptX
                                y3 = stStrtPoly(0).ptY
                                cx = (x1 + x2 + x3) / 3
                                cy = (y1 + y2 + y3) / 3
                                stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                arefzi = AreaCal(stTriPnt)
                                If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                    For i = 0 To nmd
                                        If Not (i = nmd - 1 Or i = nmd Or i = 0) Then
                                            xx1 = stStrtPoly(i).ptX
                                            yy1 = stStrtPoly(i).ptY
                                            ChkNum = 0
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                            If ChkNum = 0 Then h = 1
                                        End If
                                    Next
                                    If h = 0 Then
                                        stTriAngle(j).TopPnt = stStrtPoly(nmd)
                                        stTriAngle(j).BasePntA = stStrtPoly(nmd - 1)
                                        stTriAngle(j).BasePntB = stStrtPoly(0)
                                    End If
                                Else
                                    h = 1
                                End If

                            Else		'タテ内円の中間頂点である場合
                                x1 = stStrtPoly(stTopPnt - 1).ptX			'複数の基部点がある場合何番目かを記録し次の動作での基点移動に備える
                                y1 = stStrtPoly(stTopPnt - 1).ptY
                                x2 = stStrtPoly(stTopPnt).ptX
                                y2 = stStrtPoly(stTopPnt).ptY
                                x3 = stStrtPoly(stTopPnt + 1).ptX
                                y3 = stStrtPoly(stTopPnt + 1).ptY
                                cx = (x1 + x2 + x3) / 3
                                cy = (y1 + y2 + y3) / 3
                                stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                arefzi = AreaCal(stTriPnt)
                                If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                    For i = 0 To nmd
                                        If Not (i = stTopPnt - 1 Or i = stTopPnt Or i = stTopPnt + 1) Then
                                            xx1 = stStrtPoly(i).ptX
                                            yy1 = stStrtPoly(i).ptY
                                            ChkNum = 0
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                            If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                            If ChkNum = 0 Then h = 1
                                        End If
                                    Next
                                    If h = 0 Then
                                        stTriAngle(j).TopPnt = stStrtPoly(stTopPnt)
                                        stTriAngle(j).BasePntA = stStrtPoly(stTopPnt - 1)
                                        stTriAngle(j).BasePntB = stStrtPoly(stTopPnt + 1)
                                    End If
                                Else
                                    h = 1
                                End If
                            End If

                        End If
                    Next
                    ' If no tip passed in either run, the polygon stays as it was, stTriAngle(j)
                    ' is left unset, and the next j searches the same polygon again.
                    If h = 0 Then
                        '三角形の始末
                        '三角形を受け取り、多角形を更新する関数
                        ReDim stPolylinem(nmd - 1)
                        p = 0
                        For k = 0 To nmd
                            If k <> stTopPnt Then
                                stPolylinem(p) = stStrtPoly(k)
                                p = p + 1
                            End If
                        Next
                        ReDim Preserve stPolylinem(p - 1)
                        ' The reduced polygon becomes stStrtPoly for the next j.
                        stStrtPoly = stPolylinem
                    End If
                Else
                    ' With three vertices left, they form the final triangle at index nmp.
                    stTriAngle(nmp).TopPnt = stStrtPoly(0)
                    stTriAngle(nmp).BasePntA = stStrtPoly(1)
                    stTriAngle(nmp).BasePntB = stStrtPoly(2)
                End If
            Next

        Else
            ' With exactly three points, the polygon is its own single triangle.
            ReDim stTriAngle(0)
            stTriAngle(0).TopPnt = stStrtPoly(0)
            stTriAngle(0).BasePntA = stStrtPoly(1)
            stTriAngle(0).BasePntB = stStrtPoly(2)
        End If

        ' TriSum, a local starting at 0, collects the area of every triangle in stTriAngle.
        If Not stTriAngle Is Nothing Then
            nmd = UBound(stTriAngle)
            For k = 0 To nmd
                stAref_t1(0) = stTriAngle(k).TopPnt
                stAref_t1(1) = stTriAngle(k).BasePntA
                stAref_t1(2) = stTriAngle(k).BasePntB
                SumAref = AreaCal(stAref_t1)
                TriSum = TriSum + SumAref
            Next
            ' The triangulation is accepted when the triangle areas add up to the polygon area
            ' within 1. If an ear is never found, its triangle slot stays all zero and the sum
            ' falls short.
            If Math.Abs(ScAref - TriSum) < 1 Then
                ChckFlg = 1
            Else
                ChckFlg = (-1)
            End If
        End If

        ' Only a failed greedy triangulation leads to the random attempts.
        If ChckFlg = (-1) Then
            MessageBox.Show("ランダム解析を行います。",
                   "通知")
            Dim ite As Integer, SiRandm As Integer
            Dim min As Double

            Dim stStrtPolcp() As POINT
            Dim Randm As Random
            ' ite holds the best minimum so far, rounded by CInt; it starts at 1.
            ite = 1
            Dim pnt As Integer '総和の最小値と総和の数値
            Dim rr As Integer
            ' Up to 11 randomized attempts are made. The loop stops as soon as the triangles pass
            ' the same area check.
            For pnt = 0 To 10

                ' Every attempt starts again from the original outline.
                stStrtPolcp = stOrgPoly
                ' Seeds 10000 to 10010 are fixed, so the random attempts repeat identically from
                ' run to run.
                Randm = New Random(10000 + pnt)
                ' min tracks the smallest LineSegDst value over this attempt's clipped triangles.
                min = 1000000

                For j = 0 To nmp
                    arefzb = AreaCal(stStrtPolcp)
                    nmd = UBound(stStrtPolcp)
                    h = 1
                    TopList.Clear()

                    If nmd > 2 Then
                        ' Up to 1,001 tries per clip; here tips are drawn at random rather than by
                        ' distance.
                        For r = 0 To 1000
                            If h = 1 Then
                                h = 0
                                stTopPnt = -1
                                rr = 0
                                ' Up to 100 draws look for a vertex not yet tried. If none is
                                ' found, vertex 1 is used.
                                Do While stTopPnt = -1 And rr < 100
                                    ' Next(nmd + 1) draws a vertex index in 0..nmd.
                                    SiRandm = Randm.Next(nmd + 1)
                                    If TopList.Contains(SiRandm) = False Then
                                        stTopPnt = SiRandm
                                    End If
                                    rr = rr + 1
                                Loop
                                If stTopPnt = -1 Then stTopPnt = 1

                                ' If the fallback vertex 1 was already tried, it is added again
                                ' and tested again.
                                TopList.Add(stTopPnt)
                                p = 0 : ReDim stAref_t2(nmd)
                                For q = 0 To nmd
                                    If q <> stTopPnt Then
                                        stAref_t2(p) = stStrtPolcp(q)
                                        p = p + 1
                                    End If
                                Next
                                ReDim Preserve stAref_t2(p - 1)
                                arefzy = Math.Abs(AreaCal(stAref_t2))

                                If stTopPnt = 0 Then	'頂点が初めの場合
                                    x1 = stStrtPolcp(nmd).ptX
                                    y1 = stStrtPolcp(nmd).ptY
                                    x2 = stStrtPolcp(0).ptX
                                    y2 = stStrtPolcp(0).ptY
                                    x3 = stStrtPolcp(1).ptX
                                    y3 = stStrtPolcp(1).ptY
                                    cx = (x1 + x2 + x3) / 3
                                    cy = (y1 + y2 + y3) / 3
                                    stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                    stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                    stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                    arefzi = AreaCal(stTriPnt)
                                    If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                        For i = 0 To nmd
                                            If Not (i = 0 Or i = nmd Or i = 1) Then
                                                xx1 = stStrtPolcp(i).ptX
                                                yy1 = stStrtPolcp(i).ptY
                                                ChkNum = 0
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                                If ChkNum = 0 Then h = 1
                                            End If
                                        Next
                                        If h = 0 Then
                                            ' Ears of this attempt go to stRefTriAngle, leaving
                                            ' stTriAngle as it was until the comparison below.
                                            stRefTriAngle(j).TopPnt = stStrtPolcp(0)
                                            stRefTriAngle(j).BasePntA = stStrtPolcp(nmd)
                                            stRefTriAngle(j).BasePntB = stStrtPolcp(1)
                                        End If
                                    Else
                                        h = 1
                                    End If

                                ElseIf stTopPnt = nmd Then	'頂点が再後の場合

                                    x1 = stStrtPolcp(nmd - 1).ptX
                                    y1 = stStrtPolcp(nmd - 1).ptY
                                    x2 = stStrtPolcp(nmd).ptX
                                    y2 = stStrtPolcp(nmd).ptY
                                    x3 = stStrtPolcp(0).ptX
                                    y3 = stStrtPolcp(0).ptY
                                    cx = (x1 + x2 + x3) / 3
                                    cy = (y1 + y2 + y3) / 3
                                    stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                    stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                    stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                    arefzi = AreaCal(stTriPnt)
                                    If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                        For i = 0 To nmd
                                            If Not (i = nmd - 1 Or i = nmd Or i = 0) Then
                                                xx1 = stStrtPolcp(i).ptX
                                                yy1 = stStrtPolcp(i).ptY
                                                ChkNum = 0
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                                If ChkNum = 0 Then h = 1
                                            End If
                                        Next
                                        If h = 0 Then
                                            stRefTriAngle(j).TopPnt = stStrtPolcp(nmd)
                                            stRefTriAngle(j).BasePntA = stStrtPolcp(nmd - 1)
                                            stRefTriAngle(j).BasePntB = stStrtPolcp(0)
                                        End If
                                    Else
                                        h = 1
                                    End If

                                Else		'タテ内円の中間頂点である場合
                                    x1 = stStrtPolcp(stTopPnt - 1).ptX	'複数の基部点がある場合何番目かを記録し次の動作での基点移動に備える
                                    y1 = stStrtPolcp(stTopPnt - 1).ptY
                                    x2 = stStrtPolcp(stTopPnt).ptX
                                    y2 = stStrtPolcp(stTopPnt).ptY
                                    x3 = stStrtPolcp(stTopPnt + 1).ptX
                                    y3 = stStrtPolcp(stTopPnt + 1).ptY
                                    cx = (x1 + x2 + x3) / 3
                                    cy = (y1 + y2 + y3) / 3
                                    stTriPnt(0).ptX = x1 : stTriPnt(0).ptY = y1
                                    stTriPnt(1).ptX = x2 : stTriPnt(1).ptY = y2
                                    stTriPnt(2).ptX = x3 : stTriPnt(2).ptY = y3
                                    arefzi = AreaCal(stTriPnt)
                                    If Math.Abs(arefzy - (arefzb - arefzi)) < 0.1 Then
                                        For i = 0 To nmd
                                            If Not (i = stTopPnt - 1 Or i = stTopPnt Or i = stTopPnt + 1) Then
                                                xx1 = stStrtPolcp(i).ptX
                                                yy1 = stStrtPolcp(i).ptY
                                                ChkNum = 0
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x1, y1, x2, y2) = True Then ChkNum = 1
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x2, y2, x3, y3) = True Then ChkNum = 1
                                                If MyCal.JdgLineIntSec(cx, cy, xx1, yy1, x3, y3, x1, y1) = True Then ChkNum = 1
                                                If ChkNum = 0 Then h = 1
                                            End If
                                        Next
                                        If h = 0 Then
                                            stRefTriAngle(j).TopPnt = stStrtPolcp(stTopPnt)
                                            stRefTriAngle(j).BasePntA = stStrtPolcp(stTopPnt - 1)
                                            stRefTriAngle(j).BasePntB = stStrtPolcp(stTopPnt + 1)
                                        End If
                                    Else
                                        h = 1
                                    End If
                                End If

                            End If
                        Next
                        ' A failed clip leaves stStrtPolcp unchanged and adds nothing to min.
                        If h = 0 Then
                            '三角形の始末
                            '三角形を受け取り、多角形を更新する関数
                            ReDim stPolylinem(nmd - 1)
                            p = 0
                            For k = 0 To nmd
                                If k <> stTopPnt Then
                                    stPolylinem(p) = stStrtPolcp(k)
                                    p = p + 1
                                End If
                            Next
                            ReDim Preserve stPolylinem(p - 1)
                            ' The reduced polygon carries into the next j of this attempt.
                            stStrtPolcp = stPolylinem

                            '各三角形の大きさを求め次段での多角形の要素-総和を求める
                            x1 = stRefTriAngle(j).TopPnt.ptX
                            y1 = stRefTriAngle(j).TopPnt.ptY
                            x2 = stRefTriAngle(j).BasePntA.ptX
                            y2 = stRefTriAngle(j).BasePntA.ptY
                            x3 = stRefTriAngle(j).BasePntB.ptX
                            y3 = stRefTriAngle(j).BasePntB.ptY
                            ' LineSegDst is taken over the triangle's three corners. min keeps the
                            ' smallest value seen in this attempt.
                            Basis2 = MyCal.LineSegDst(x1, y1, x2, y2, x3, y3)

                            If min > Basis2 Then
                                min = Basis2
                            End If
                        End If
                    Else
                        ' The last three vertices become the final triangle; this triangle does
                        ' not contribute to min.
                        stRefTriAngle(nmp).TopPnt = stStrtPolcp(0)
                        stRefTriAngle(nmp).BasePntA = stStrtPolcp(1)
                        stRefTriAngle(nmp).BasePntB = stStrtPolcp(2)
                    End If
                Next
                ' An attempt is copied into stTriAngle only when its min exceeds ite, the best
                ' value so far after CInt rounding. ite starts at 1, so an attempt whose min is 1
                ' or less never replaces the earlier result. CInt rounds halves to even, so 2.5
                ' becomes 2.
                If ite < min Then
                    ' Example: min = 2.4 with ite = 1 replaces the result and sets ite to 2; a
                    ' later min of 2.3 also exceeds 2 and replaces it again.
                    ite = CInt(min)

                    ' Copied coordinate by coordinate for all nmp + 1 slots.
                    For k = 0 To nmp
                        stTriAngle(k).TopPnt.ptX = stRefTriAngle(k).TopPnt.ptX
                        stTriAngle(k).TopPnt.ptY = stRefTriAngle(k).TopPnt.ptY

                        stTriAngle(k).BasePntA.ptX = stRefTriAngle(k).BasePntA.ptX
                        stTriAngle(k).BasePntA.ptY = stRefTriAngle(k).BasePntA.ptY

                        stTriAngle(k).BasePntB.ptX = stRefTriAngle(k).BasePntB.ptX
                        stTriAngle(k).BasePntB.ptY = stRefTriAngle(k).BasePntB.ptY

                    Next
                End If
                ' The area check runs after every attempt, whether or not stTriAngle was replaced;
                ' TriSum is reset first.
                If Not stTriAngle Is Nothing Then
                    nmd = UBound(stTriAngle)
                    TriSum = 0
                    For k = 0 To nmd
                        stAref_t1(0) = stTriAngle(k).TopPnt
                        stAref_t1(1) = stTriAngle(k).BasePntA
                        stAref_t1(2) = stTriAngle(k).BasePntB
                        SumAref = AreaCal(stAref_t1)
                        TriSum = TriSum + SumAref
                    Next
                    If Math.Abs(ScAref - TriSum) < 1 Then
                        ChckFlg = 1
                        ' Success ends the attempts early with ChckFlg = 1.
                        Exit For
                    Else
                        ChckFlg = (-1)
                    End If
                End If
            Next
        End If
        ' ChckFlg is still −1 when no attempt passed; after the dialog the method returns with
        ' that value, whatever the answer.
        If ChckFlg = (-1) Then
            DlgRslt = MessageBox.Show("三角形への分割に失敗しました。処理を続けますか?", "通知", MessageBoxButtons.YesNo, MessageBoxIcon.Error)
            If DlgRslt <> DialogResult.Yes Then
                Application.Exit()
            End If

        End If

    End Sub
    '****************************************************************************************
    '機能     :候補線集合の求算と時間処理
    '戻り値   :なし
    '引数     :なし
    '機能説明 :ScanProcと併用
    '****************************************************************************************
    Public Function ChckLine() As Boolean
        ' Returns True only when the offset outline has positive area and less area than the
        ' joined outline of stChckLine; stChckLine itself is left joined and trimmed.
        Dim i As Integer, j As Integer, k As Integer, p As Integer
        Dim cnt As Integer
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
        Dim xx1 As Double, yy1 As Double, xx2 As Double, yy2 As Double
        Dim nx1 As Double, ny1 As Double, nx2 As Double, ny2 As Double
        ' Distance passed to every VecParaMoveRight call.
        Dim OfstDist As Double = 100
        Dim stOfstLine As LineType

        Dim BasePntA() As Double, BasePntB() As Double
        ' k counts join passes; it is reused later as an index into BasePntB.
        k = 0
        Dim NumNmb As Integer, BeforeArea As Double, AfterArea As Double

        ' 21 passes, each compacting stChckLine in place. Writes go to index p, which never runs
        ' ahead of i.
        Do
            If k = 0 Then
                ' The count comes from the arrays only on the first pass; later passes use p − 1
                ' from the pass before.
                NumNmb = UBound(stChckLine.X1)
            End If
            p = 0

            For i = 0 To NumNmb
                x1 = stChckLine.X1(i)
                y1 = stChckLine.Y1(i)
                x2 = stChckLine.X2(i)
                y2 = stChckLine.Y2(i)
                '　一度消去フラグ
                cnt = 0
                ' The j loop reads the same arrays, so slots below p already hold lines rewritten
                ' in this pass.
                For j = 0 To NumNmb
                    xx1 = stChckLine.X1(j)
                    yy1 = stChckLine.Y1(j)
                    xx2 = stChckLine.X2(j)
                    yy2 = stChckLine.Y2(j)
                    ' Only the first j that passes JdgLineIncruding is considered. The Exit For
                    ' ends the search whether or not the endpoint test merges the lines.
                    If i <> j And MyCal.JdgLineIncruding(x1, y1, x2, y2, xx1, yy1, xx2, yy2) = True Then
                        ' A merge writes one line from line i's start (x1, y1) to line j's end
                        ' (xx2, yy2). It then advances i one extra step so the following line is
                        ' not copied again.
                        If MyCal.JdgLineSegPointL(x2, y2, xx1, yy1, xx2, yy2) = True And MyCal.JdgLineSegPointL(xx1, yy1, x1, y1, x2, y2) = True Then
                            ' cnt = 1 stops line i from also being copied unchanged below.
                            cnt = 1
                            stChckLine.X1(p) = x1
                            stChckLine.Y1(p) = y1
                            stChckLine.X2(p) = xx2
                            stChckLine.Y2(p) = yy2
                            p = p + 1
                            If i < NumNmb Then
                                i = i + 1
                            Else
                                Exit For
                            End If
                            Exit For
                        End If
                        Exit For
                    End If
                Next
                If cnt = 0 Then
                    stChckLine.X1(p) = x1
                    stChckLine.Y1(p) = y1
                    stChckLine.X2(p) = x2
                    stChckLine.Y2(p) = y2
                    p = p + 1
                End If
            Next

            ' All four arrays are trimmed to the p lines kept in this pass.
            ReDim Preserve stChckLine.X1(p - 1)
            ReDim Preserve stChckLine.Y1(p - 1)
            ReDim Preserve stChckLine.X2(p - 1)
            ReDim Preserve stChckLine.Y2(p - 1)

            NumNmb = p - 1
            k = k + 1
        Loop While k <= 20


        '1-2入れ替え(外側のみN最大-N最小)
        x1 = stChckLine.X1(NumNmb)
        y1 = stChckLine.Y1(NumNmb)
        x2 = stChckLine.X2(NumNmb)
        y2 = stChckLine.Y2(NumNmb)
        xx1 = stChckLine.X1(0)
        yy1 = stChckLine.Y1(0)
        xx2 = stChckLine.X2(0)
        yy2 = stChckLine.Y2(0)
        If i <> j And MyCal.JdgLineIncruding(x1, y1, x2, y2, xx1, yy1, xx2, yy2) = True Then
            If MyCal.JdgLineSegPointL(x2, y2, xx1, yy1, xx2, yy2) = True And MyCal.JdgLineSegPointL(xx1, yy1, x1, y1, x2, y2) = True Then
                stChckLine.X1(NumNmb) = x1
                stChckLine.Y1(NumNmb) = y1
                stChckLine.X2(NumNmb) = xx1
                stChckLine.Y2(NumNmb) = yy1
            End If
        End If

        '残った多角形を配列にて格納する
        NumNmb = p - 1 + 1

        ' Four-value buffers, for one offset line in BasePntA and one intersection in BasePntB.
        ReDim BasePntA(3), BasePntB(3)
        ' stOfstLine has twice as many slots as there are lines. Only the first NumNmb are filled;
        ' the rest stay (0, 0) and are cut off below.
        ReDim stOfstLine.X1(NumNmb * 2 - 1)
        ReDim stOfstLine.Y1(NumNmb * 2 - 1)
        ReDim stOfstLine.X2(NumNmb * 2 - 1)
        ReDim stOfstLine.Y2(NumNmb * 2 - 1)

        ' Both areas are divided by 1,000,000. This scales them alike and leaves the comparison
        ' unchanged.
        BeforeArea = Math.Abs(AreaCalC(stChckLine, p - 1) / 1000000)

        For i = 1 To NumNmb
            x1 = stChckLine.X1(i - 1)
            y1 = stChckLine.Y1(i - 1)
            x2 = stChckLine.X2(i - 1)
            y2 = stChckLine.Y2(i - 1)

            Dim CrdVal As Double
            ' The offset distance is OfstDist = 100. VecParaMoveRight's four returned values are
            ' read as start x, start y, end x and end y.
            p = 0
            For Each CrdVal In MyCal.VecParaMoveRight(x1, y1, x2, y2, OfstDist)
                BasePntA(p) = CrdVal
                p = p + 1
            Next
            ' xx1..yy2 keep the offset of line i - 1 before BasePntA is refilled with the offset
            ' of the following line.
            xx1 = BasePntA(0)
            yy1 = BasePntA(1)
            xx2 = BasePntA(2)
            yy2 = BasePntA(3)

            If i <> NumNmb Then
                x1 = stChckLine.X1(i - 1 + 1)
                y1 = stChckLine.Y1(i - 1 + 1)
                x2 = stChckLine.X2(i - 1 + 1)
                y2 = stChckLine.Y2(i - 1 + 1)

                j = 0
                ' Cleared before it is refilled with the successor's offset.
                ReDim BasePntA(3)
                For Each CrdVal In MyCal.VecParaMoveRight(x1, y1, x2, y2, OfstDist)
                    BasePntA(j) = CrdVal
                    j = j + 1
                Next
                nx1 = BasePntA(0)
                ny1 = BasePntA(1)
                nx2 = BasePntA(2)
                ny2 = BasePntA(3)
                ' If the two offset lines already meet within 0.001, that point becomes the end of
                ' one line and the start of the next. Otherwise the joint is taken from the first
                ' two values of LineIntSecL on the two offset lines.
                If Math.Abs(xx2 - nx1) < 0.001 And Math.Abs(yy2 - ny1) < 0.001 Then
                    ' Line i − 1 ends and line i starts at the shared point, so consecutive offset
                    ' lines meet exactly.
                    stOfstLine.X2(i - 1) = xx2
                    stOfstLine.Y2(i - 1) = yy2

                    ' The next line's start is written here, before the next step fills its end.
                    stOfstLine.X1(i - 1 + 1) = xx2
                    stOfstLine.Y1(i - 1 + 1) = yy2
                Else
                    k = 0
                    ' LineIntSecL's values fill BasePntB in order.
                    For Each CrdVal In MyCal.LineIntSecL(xx1, yy1, xx2, yy2, nx1, ny1, nx2, ny2)
                        BasePntB(k) = CrdVal
                        k = k + 1
                    Next

                    ' Only the first two values of the intersection are used.
                    stOfstLine.X2(i - 1) = BasePntB(0)
                    stOfstLine.Y2(i - 1) = BasePntB(1)

                    stOfstLine.X1(i - 1 + 1) = BasePntB(0)
                    stOfstLine.Y1(i - 1 + 1) = BasePntB(1)
                End If

            ElseIf i = NumNmb Then
                x1 = stChckLine.X1(0)
                y1 = stChckLine.Y1(0)
                x2 = stChckLine.X2(0)
                y2 = stChckLine.Y2(0)

                j = 0
                ReDim BasePntA(3)
                For Each CrdVal In MyCal.VecParaMoveRight(x1, y1, x2, y2, OfstDist)
                    BasePntA(j) = CrdVal
                    j = j + 1
                Next
                nx1 = BasePntA(0)
                ny1 = BasePntA(1)
                nx2 = BasePntA(2)
                ny2 = BasePntA(3)
                If Math.Abs(xx2 - nx1) < 0.001 And Math.Abs(yy2 - ny1) < 0.001 Then
                    stOfstLine.X2(i - 1) = xx2
                    stOfstLine.Y2(i - 1) = yy2

                    stOfstLine.X1(0) = xx2
                    stOfstLine.Y1(0) = yy2
                Else
                    k = 0
                    For Each CrdVal In MyCal.LineIntSecL(xx1, yy1, xx2, yy2, nx1, ny1, nx2, ny2)
                        BasePntB(k) = CrdVal
                        k = k + 1
                    Next

                    stOfstLine.X2(i - 1) = BasePntB(0)
                    stOfstLine.Y2(i - 1) = BasePntB(1)

                    stOfstLine.X1(0) = BasePntB(0)
                    stOfstLine.Y1(0) = BasePntB(1)
                End If
            End If
        Next

        '空白の可否をテスト
        cnt = 0
        ' NumNmb becomes the last index of the doubled arrays. Example: 4 lines give slots 0..7;
        ' if slots 4..7 still start at (0, 0), cnt = 4 and the arrays are cut to 0..3.
        NumNmb = NumNmb * 2 - 1
        For i = 0 To NumNmb
            ' A filled offset line whose start is exactly (0, 0) is counted as empty too.
            If stOfstLine.X1(i) = 0 And stOfstLine.Y1(i) = 0 Then
                cnt = cnt + 1
            End If
        Next
        If NumNmb - cnt > 0 Then
            ReDim Preserve stOfstLine.X1(NumNmb - cnt), stOfstLine.Y1(NumNmb - cnt), stOfstLine.X2(NumNmb - cnt), stOfstLine.Y2(NumNmb - cnt)
        Else
            ' When the count leaves nothing, a single slot is kept.
            ReDim Preserve stOfstLine.X1(0), stOfstLine.Y1(0), stOfstLine.X2(0), stOfstLine.Y2(0)
        End If

        ' AreaCalC uses only the start points X1 and Y1 as vertices, so each joint written above
        ' is one vertex; dividing after Abs gives the same value as dividing before it.
        AfterArea = Math.Abs(AreaCalC(stOfstLine, NumNmb - cnt)) / 1000000
        ' AfterArea must be positive, so an empty or collapsed offset outline returns False.
        If AfterArea > 0 And BeforeArea > AfterArea Then
            ChckLine = True
        Else
            ChckLine = False
        End If


    End Function
    '****************************************************************************************
    '機能     :ポリゴンの面積計算のための関数(一般的な関数)
    '戻り値   :なし
    '引数     :なし
    '機能説明 :Lessonから移入
    '****************************************************************************************
    Public Function AreaCalC(stLine As LineType, PointNm As Integer) As Double
        Dim i As Integer
        Dim xx As Double, yy As Double, yyy As Double
        Dim Ar As Double
        Ar = 0

        ' PointNm is the last vertex index; 0 or below returns 0. Only X1 and Y1, the start of
        ' each line, are read.
        If PointNm > 0 Then
            For i = 0 To PointNm
                If (i = 0) Then
                    xx = stLine.X1(i)
                    yy = stLine.Y1(PointNm)
                    yyy = stLine.Y1(i + 1)
                ElseIf (i < PointNm) Then
                    xx = stLine.X1(i)
                    yy = stLine.Y1(i - 1)
                    yyy = stLine.Y1(i + 1)
                Else
                    xx = stLine.X1(PointNm)
                    yy = stLine.Y1(PointNm - 1)
                    yyy = stLine.Y1(0)
                End If

                ' Same x(i) × (y(i+1) − y(i−1)) sum as AreaCal, over the line starts.
                Ar = Ar + xx * (yyy - yy)
            Next i
        End If

        ' Signed: the square (0,0), (10,0), (10,10), (0,10) in that order gives +100 and the
        ' reverse order −100, so callers take Abs.
        AreaCalC = Ar / 2
    End Function
End Module
