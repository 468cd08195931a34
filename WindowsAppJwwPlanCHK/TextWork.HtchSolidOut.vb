' Rewrites the text file at sFilePathJ so that it holds an outline, hatch lines or a solid fill
' for the current regions. HtchSolidOut cuts the loaded lines in sArrayJ back to the header before
' the first "#" line. It then appends layer-group, layer, colour and line-type records, followed
' by the geometry that AreaFlg, OutFlg and IrkFlg select, closes with "#" and writes the array
' out. Fill triangles are read from the shared stTriAngle right after each ModelWork.SansyaMain
' call. Throughout, the last array slot is kept empty as the next write position.
Imports System.IO
Imports System.Text
Partial Public Class TextWork
    ''' <summary>
    ''' OutFlg 1 appends hatch segments and OutFlg 2 appends a colour record plus fill triangles;
    ''' any other value yields only the attribute records and, when AreaFlg is 1, the outline.
    ''' </summary>
    Sub HtchSolidOut(OutFlg As Integer)


        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim iPtsNum As Integer
        Dim ItmNum As Integer

        Dim sPtX As Double
        Dim sPtY As Double
        Dim ePtX As Double
        Dim ePtY As Double

        Dim DefLayer As Integer
        Dim pt1X As Double
        Dim pt1Y As Double
        Dim pt2X As Double
        Dim pt2Y As Double
        Dim pt3X As Double
        Dim pt3Y As Double
        Dim iPtsCc As Integer
        Dim PntCounter As Integer

        ' This first bound is used only by the shift-down loop below; ItmNum is re-read after
        ' every resize.
        ItmNum = UBound(sArrayJ)
        ' Group letters a to f, in either case, map to layers 10 to 15; anything else goes through
        ' Val, so "3" gives 3 and a non-numeric string gives 0.
        If sCngLayerG = "a" Or sCngLayerG = "A" Then
            DefLayer = 10
        ElseIf sCngLayerG = "b" Or sCngLayerG = "B" Then
            DefLayer = 11
        ElseIf sCngLayerG = "c" Or sCngLayerG = "C" Then
            DefLayer = 12
        ElseIf sCngLayerG = "d" Or sCngLayerG = "D" Then
            DefLayer = 13
        ElseIf sCngLayerG = "e" Or sCngLayerG = "E" Then
            DefLayer = 14
        ElseIf sCngLayerG = "f" Or sCngLayerG = "F" Then
            DefLayer = 15
        Else
            DefLayer = Val(sCngLayerG)
        End If

        ' The change scale is the reciprocal of the group's stored scale, so a stored 100 gives
        ' 0.01; a mismatch with iScale only raises a warning and output still goes ahead.
        iCngScale = 1 / _layerScales(DefLayer)
        If iCngScale <> iScale Then
            MessageBox.Show("レイヤグループの縮尺が異なるため正しく描画できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        '区画データセット
        For i = 0 To ItmNum - 1
            ' Shifts every line down by one so element 0 is dropped, e.g. {h0, h1, "#a"} becomes
            ' {h1, "#a"} after the ReDim.
            sArrayJ(i) = sArrayJ(i + 1)
        Next
        ReDim Preserve sArrayJ(ItmNum - 1)
        Dim StaLine As Integer
        StaLine = 0
        ItmNum = UBound(sArrayJ)
        ' Finds the first line starting with "#"; if there is none, StaLine stays 0.
        For i = 0 To ItmNum
            If Left(sArrayJ(i), 1) = "#" Then
                StaLine = i
                Exit For
            End If
        Next
        ' Keeps everything up to and including the "#" line, which the lg record then overwrites,
        ' e.g. {h1, h2, "#a", x} becomes {h1, h2, "lg…"}. With no "#" line only element 0 survives
        ' and is overwritten too, so no header remains.
        ReDim Preserve sArrayJ(StaLine)

        ItmNum = UBound(sArrayJ)

        sArrayJ(ItmNum) = "lg" & sCngLayerG
        ' Each record is written into the current last slot, then the array grows by one; after
        ' the lt record this leaves one empty slot at the end, which every later append fills and
        ' then regrows.
        ReDim Preserve sArrayJ(ItmNum + 1)
        ItmNum = UBound(sArrayJ)

        sArrayJ(ItmNum) = "ly" & sCngLayerY
        ReDim Preserve sArrayJ(ItmNum + 1)
        ItmNum = UBound(sArrayJ)
        sArrayJ(ItmNum) = "lc" & iCngLnClr
        ReDim Preserve sArrayJ(ItmNum + 1)
        ItmNum = UBound(sArrayJ)
        sArrayJ(ItmNum) = "lt" & iCngLnTyp
        ReDim Preserve sArrayJ(ItmNum + 1)
        ' Outline: each row of stPolylineRng becomes chained two-point segments.
        If AreaFlg = 1 Then
            If Not stPolylineRng Is Nothing Then
                For j = 0 To stPolylineRng.GetLength(0) - 1
                    ' iPtsCc ends as the index of the last vertex before the first (0,0) entry,
                    ' which acts as the row terminator; a real vertex at the origin therefore also
                    ' ends the row, and a row starting with (0,0) gives -1.
                    iPtsCc = -1
                    For k = 0 To stPolylineRng.GetLength(1) - 1
                        If stPolylineRng(j, k).ptX = 0 And stPolylineRng(j, k).ptY = 0 Then Exit For
                        iPtsCc += 1
                    Next
                    ' One segment is emitted per consecutive vertex pair, with no extra closing
                    ' segment; 4 vertices (iPtsCc 3) give segments 0-1, 1-2 and 2-3, and a single
                    ' vertex gives none.
                    If iPtsCc > 0 Then
                        For k = 1 To iPtsCc
                            sPtX = stPolylineRng(j, k - 1).ptX
                            sPtY = stPolylineRng(j, k - 1).ptY
                            ePtX = stPolylineRng(j, k).ptX
                            ePtY = stPolylineRng(j, k).ptY

                            ItmNum = UBound(sArrayJ)
                            ' Segment record format is start X, start Y, end X, end Y separated by
                            ' spaces, with no prefix.
                            sArrayJ(ItmNum) = sPtX & " " & sPtY & " " & ePtX & " " & ePtY
                            ReDim Preserve sArrayJ(ItmNum + 1)
                        Next k
                    End If
                Next j
            End If
        End If
        If OutFlg = 1 Then
            ' Each of the three hatch arrays is read the same way, rows terminated by (0,0) as in
            ' the outline.
            If Not HtchLineSep1 Is Nothing Then
                For j = 0 To HtchLineSep1.GetLength(0) - 1
                    iPtsCc = -1
                    For k = 0 To HtchLineSep1.GetLength(1) - 1
                        If HtchLineSep1(j, k).ptX = 0 And HtchLineSep1(j, k).ptY = 0 Then Exit For
                        iPtsCc += 1
                    Next
                    If iPtsCc > 0 Then
                        For k = 1 To iPtsCc
                            ' Only even k emit a segment, pairing vertices 1-2, 3-4 and so on;
                            ' with iPtsCc 5, k is 2 and 4, so vertex 0 and vertex 5 start nothing.
                            If k Mod 2 = 0 Then
                                sPtX = HtchLineSep1(j, k - 1).ptX
                                sPtY = HtchLineSep1(j, k - 1).ptY
                                ePtX = HtchLineSep1(j, k).ptX
                                ePtY = HtchLineSep1(j, k).ptY

                                ItmNum = UBound(sArrayJ)
                                sArrayJ(ItmNum) = sPtX & " " & sPtY & " " & ePtX & " " & ePtY
                                ReDim Preserve sArrayJ(ItmNum + 1)
                            End If
                        Next k
                    End If
                Next j
            End If
            ' Second hatch array, same pairing rule.
            If Not HtchLineSep2 Is Nothing Then
                For j = 0 To HtchLineSep2.GetLength(0) - 1
                    iPtsCc = -1
                    For k = 0 To HtchLineSep2.GetLength(1) - 1
                        If HtchLineSep2(j, k).ptX = 0 And HtchLineSep2(j, k).ptY = 0 Then Exit For
                        iPtsCc += 1
                    Next
                    If iPtsCc > 0 Then
                        For k = 1 To iPtsCc
                            If k Mod 2 = 0 Then
                                sPtX = HtchLineSep2(j, k - 1).ptX
                                sPtY = HtchLineSep2(j, k - 1).ptY
                                ePtX = HtchLineSep2(j, k).ptX
                                ePtY = HtchLineSep2(j, k).ptY

                                ItmNum = UBound(sArrayJ)
                                sArrayJ(ItmNum) = sPtX & " " & sPtY & " " & ePtX & " " & ePtY
                                ReDim Preserve sArrayJ(ItmNum + 1)
                            End If
                        Next k
                    End If
                Next j
            End If
            ' Third hatch array, same pairing rule.
            If Not HtchLineSep3 Is Nothing Then
                For j = 0 To HtchLineSep3.GetLength(0) - 1
                    iPtsCc = -1
                    For k = 0 To HtchLineSep3.GetLength(1) - 1
                        If HtchLineSep3(j, k).ptX = 0 And HtchLineSep3(j, k).ptY = 0 Then Exit For
                        iPtsCc += 1
                    Next
                    If iPtsCc > 0 Then
                        For k = 1 To iPtsCc
                            If k Mod 2 = 0 Then
                                sPtX = HtchLineSep3(j, k - 1).ptX
                                sPtY = HtchLineSep3(j, k - 1).ptY
                                ePtX = HtchLineSep3(j, k).ptX
                                ePtY = HtchLineSep3(j, k).ptY

                                ItmNum = UBound(sArrayJ)
                                sArrayJ(ItmNum) = sPtX & " " & sPtY & " " & ePtX & " " & ePtY
                                ReDim Preserve sArrayJ(ItmNum + 1)
                            End If
                        Next k
                    End If
                Next j
            End If
        ElseIf OutFlg = 2 Then
            '指定色に塗る
            If LineClrFlg = True Then
                ' With LineClrFlg set, the fill uses the line colour number; otherwise it writes
                ' colour 10 followed by ClrStr.
                ItmNum = UBound(sArrayJ)
                sArrayJ(ItmNum) = "lc" & iLnClr
                ReDim Preserve sArrayJ(ItmNum + 1)
            Else
                ItmNum = UBound(sArrayJ)
                ' This record precedes every sl triangle written below, so the triangles take this
                ' colour.
                sArrayJ(ItmNum) = "lc" & 10 & " " & ClrStr
                ReDim Preserve sArrayJ(ItmNum + 1)
            End If
            '完全区間塗りつぶし
            If IrkFlg = False Then
                ' Full-region fill: each polyline row is cleaned, triangulated and written as sl
                ' records.
                If Not stPolylineRng Is Nothing Then
                    For j = 0 To stPolylineRng.GetLength(0) - 1
                        iPtsCc = -1
                        For k = 0 To stPolylineRng.GetLength(1) - 1
                            If stPolylineRng(j, k).ptX = 0 And stPolylineRng(j, k).ptY = 0 Then Exit For
                            iPtsCc += 1
                        Next
                        ' Pts is sized for every counted vertex and trimmed later; when iPtsCc is
                        ' -1 this makes an empty array, and the loop below does not run.
                        Dim Pts(iPtsCc) As POINT
                        PntCounter = 0
                        For k = 0 To iPtsCc
                            If k = 0 Then
                                ' The first vertex is skipped when it lies within 0.1 of the last
                                ' in both axes, so a closed ring is not given a duplicate point;
                                ' (10,10),(20,10),(20,20),(10,10) becomes (20,10),(20,20),(10,10).
                                If Math.Abs(stPolylineRng(j, 0).ptX - stPolylineRng(j, iPtsCc).ptX) < 0.1 And Math.Abs(stPolylineRng(j, 0).ptY - stPolylineRng(j, iPtsCc).ptY) < 0.1 Then
                                Else
                                    Pts(PntCounter).ptX = stPolylineRng(j, 0).ptX
                                    Pts(PntCounter).ptY = stPolylineRng(j, 0).ptY
                                    PntCounter = PntCounter + 1
                                End If
                            Else
                                ' A vertex within 0.1 of its predecessor in both X and Y is
                                ' treated as a repeat and dropped.
                                If Math.Abs(stPolylineRng(j, k).ptX - stPolylineRng(j, k - 1).ptX) < 0.1 And Math.Abs(stPolylineRng(j, k).ptY - stPolylineRng(j, k - 1).ptY) < 0.1 Then
                                Else
                                    Pts(PntCounter).ptX = stPolylineRng(j, k).ptX
                                    Pts(PntCounter).ptY = stPolylineRng(j, k).ptY
                                    PntCounter = PntCounter + 1
                                End If
                            End If
                        Next
                        ' Trims Pts to the kept vertices; if none were kept it becomes an empty
                        ' array.
                        ReDim Preserve Pts(PntCounter - 1)
                        ' The triangles for this row are read back from stTriAngle straight after
                        ' this call.
                        ModelWork.SansyaMain(Pts, iPtsNum)

                        ' Triangles are written only when this row kept at least one vertex and
                        ' stTriAngle is set.
                        If PntCounter > 0 And Not stTriAngle Is Nothing Then
                            ' Copies each triangle's three vertices into stTriAngleSum, which is
                            ' then the source for the records.
                            ReDim stTriAngleSum(UBound(stTriAngle))
                            For i = 0 To UBound(stTriAngle)
                                stTriAngleSum(i).BasePntA.ptX = stTriAngle(i).BasePntA.ptX
                                stTriAngleSum(i).BasePntA.ptY = stTriAngle(i).BasePntA.ptY
                                stTriAngleSum(i).BasePntB.ptX = stTriAngle(i).BasePntB.ptX
                                stTriAngleSum(i).BasePntB.ptY = stTriAngle(i).BasePntB.ptY
                                stTriAngleSum(i).TopPnt.ptX = stTriAngle(i).TopPnt.ptX
                                stTriAngleSum(i).TopPnt.ptY = stTriAngle(i).TopPnt.ptY
                            Next
                            If Not stTriAngleSum Is Nothing Then
                                For i = 0 To UBound(stTriAngleSum)
                                    pt1X = stTriAngleSum(i).BasePntA.ptX
                                    pt1Y = stTriAngleSum(i).BasePntA.ptY
                                    pt2X = stTriAngleSum(i).BasePntB.ptX
                                    pt2Y = stTriAngleSum(i).BasePntB.ptY
                                    pt3X = stTriAngleSum(i).TopPnt.ptX
                                    pt3Y = stTriAngleSum(i).TopPnt.ptY

                                    ItmNum = UBound(sArrayJ)
                                    ' Fill record: "sl" followed by base point A, base point B and
                                    ' the top point, six numbers in all.
                                    sArrayJ(ItmNum) = "sl " & pt1X & " " & pt1Y & " " & pt2X & " " & pt2Y & " " & pt3X & " " & pt3Y
                                    ReDim Preserve sArrayJ(ItmNum + 1)
                                Next i
                            End If
                        End If
                    Next j
                End If

            Else
                ' Partial-region fill: every row of stRange1 is processed first, then the single
                ' polygon in stRange2.
                Dim Pts() As POINT
                For j = 0 To stRange1.GetLength(0) - 1
                    iPtsCc = -1
                    For k = 0 To stRange1.GetLength(1) - 1
                        If stRange1(j, k).ptX = 0 And stRange1(j, k).ptY = 0 Then Exit For
                        iPtsCc += 1
                    Next
                    ReDim Pts(iPtsCc)
                    PntCounter = 0
                    For k = 0 To iPtsCc
                        If k = 0 Then
                            ' This branch uses a tighter 0.001 tolerance for the closing-point and
                            ' repeat checks than the 0.1 of the full-region branch.
                            If Math.Abs(stRange1(j, 0).ptX - stRange1(j, iPtsCc).ptX) < 0.001 And Math.Abs(stRange1(j, 0).ptY - stRange1(j, iPtsCc).ptY) < 0.001 Then
                            Else
                                Pts(PntCounter).ptX = stRange1(j, 0).ptX
                                Pts(PntCounter).ptY = stRange1(j, 0).ptY
                                PntCounter = PntCounter + 1
                            End If
                        Else
                            If Math.Abs(stRange1(j, k).ptX - stRange1(j, k - 1).ptX) < 0.001 And Math.Abs(stRange1(j, k).ptY - stRange1(j, k - 1).ptY) < 0.001 Then
                            Else
                                Pts(PntCounter).ptX = stRange1(j, k).ptX
                                Pts(PntCounter).ptY = stRange1(j, k).ptY
                                PntCounter = PntCounter + 1
                            End If
                        End If
                    Next
                    ' Trims Pts to the kept vertices, as in the full-region branch.
                    ReDim Preserve Pts(PntCounter - 1)
                    ' The triangles for this row are again read from stTriAngle after this call.
                    ModelWork.SansyaMain(Pts, iPtsNum)

                    ' Unlike the full-region branch, output here depends only on stTriAngle being
                    ' set, not on the kept vertex count.
                    If Not stTriAngle Is Nothing Then
                        ReDim stTriAngleSum(UBound(stTriAngle))
                        For i = 0 To UBound(stTriAngle)
                            stTriAngleSum(i).BasePntA.ptX = stTriAngle(i).BasePntA.ptX
                            stTriAngleSum(i).BasePntA.ptY = stTriAngle(i).BasePntA.ptY
                            stTriAngleSum(i).BasePntB.ptX = stTriAngle(i).BasePntB.ptX
                            stTriAngleSum(i).BasePntB.ptY = stTriAngle(i).BasePntB.ptY
                            stTriAngleSum(i).TopPnt.ptX = stTriAngle(i).TopPnt.ptX
                            stTriAngleSum(i).TopPnt.ptY = stTriAngle(i).TopPnt.ptY
                        Next

                        If Not stTriAngleSum Is Nothing Then
                            For i = 0 To UBound(stTriAngleSum)
                                pt1X = stTriAngleSum(i).BasePntA.ptX
                                pt1Y = stTriAngleSum(i).BasePntA.ptY
                                pt2X = stTriAngleSum(i).BasePntB.ptX
                                pt2Y = stTriAngleSum(i).BasePntB.ptY
                                pt3X = stTriAngleSum(i).TopPnt.ptX
                                pt3Y = stTriAngleSum(i).TopPnt.ptY

                                ItmNum = UBound(sArrayJ)
                                sArrayJ(ItmNum) = "sl " & pt1X & " " & pt1Y & " " & pt2X & " " & pt2Y & " " & pt3X & " " & pt3Y
                                ReDim Preserve sArrayJ(ItmNum + 1)
                            Next i
                        End If
                    End If
                Next j
                ' Resets the kept-vertex count, since Pts is rebuilt for stRange2.
                PntCounter = 0
                ' stRange2 is a one-dimensional list that is used in full, with no (0,0)
                ' terminator scan.
                If Not stRange2 Is Nothing Then 'AndOrサンヤ領域
                    ReDim Pts(UBound(stRange2))
                    For k = 0 To UBound(stRange2)
                        If k = 0 Then
                            ' Same closing-point check as above: the first vertex is dropped if it
                            ' matches the last within 0.001.
                            If Math.Abs(stRange2(0).ptX - stRange2(UBound(stRange2)).ptX) < 0.001 And Math.Abs(stRange2(0).ptY - stRange2(UBound(stRange2)).ptY) < 0.001 Then
                            Else
                                Pts(PntCounter).ptX = stRange2(0).ptX
                                Pts(PntCounter).ptY = stRange2(0).ptY
                                PntCounter = PntCounter + 1
                            End If
                        Else
                            If Math.Abs(stRange2(k).ptX - stRange2(k - 1).ptX) < 0.001 And Math.Abs(stRange2(k).ptY - stRange2(k - 1).ptY) < 0.001 Then
                            Else
                                Pts(PntCounter).ptX = stRange2(k).ptX
                                Pts(PntCounter).ptY = stRange2(k).ptY
                                PntCounter = PntCounter + 1
                            End If
                        End If
                    Next
                    ReDim Preserve Pts(PntCounter - 1)
                    ' Triangulates the stRange2 polygon; its triangles are read from stTriAngle as
                    ' before.
                    ModelWork.SansyaMain(Pts, iPtsNum)

                    If Not stTriAngle Is Nothing Then
                        ReDim stTriAngleSum(UBound(stTriAngle))
                        For i = 0 To UBound(stTriAngle)
                            stTriAngleSum(i).BasePntA.ptX = stTriAngle(i).BasePntA.ptX
                            stTriAngleSum(i).BasePntA.ptY = stTriAngle(i).BasePntA.ptY
                            stTriAngleSum(i).BasePntB.ptX = stTriAngle(i).BasePntB.ptX
                            stTriAngleSum(i).BasePntB.ptY = stTriAngle(i).BasePntB.ptY
                            stTriAngleSum(i).TopPnt.ptX = stTriAngle(i).TopPnt.ptX
                            stTriAngleSum(i).TopPnt.ptY = stTriAngle(i).TopPnt.ptY
                        Next
                        If Not stTriAngleSum Is Nothing Then  'stTriAngleSumを区画データにセットする
                            For i = 0 To UBound(stTriAngleSum)
                                pt1X = stTriAngleSum(i).BasePntA.ptX
                                pt1Y = stTriAngleSum(i).BasePntA.ptY
                                pt2X = stTriAngleSum(i).BasePntB.ptX
                                pt2Y = stTriAngleSum(i).BasePntB.ptY
                                pt3X = stTriAngleSum(i).TopPnt.ptX
                                pt3Y = stTriAngleSum(i).TopPnt.ptY

                                ItmNum = UBound(sArrayJ)
                                sArrayJ(ItmNum) = "sl " & pt1X & " " & pt1Y & " " & pt2X & " " & pt2Y & " " & pt3X & " " & pt3Y
                                ReDim Preserve sArrayJ(ItmNum + 1)
                            Next i
                        End If
                    End If

                End If
            End If
        End If
        ItmNum = UBound(sArrayJ)
        ' Fills the trailing empty slot with the "#" terminator, so the written file ends with the
        ' same marker that the header cut searches for.
        sArrayJ(ItmNum) = "#"

        ' Replaces the whole file with the rebuilt lines, using Encoding.Default rather than a
        ' fixed encoding.
        File.WriteAllLines(sFilePathJ, sArrayJ, Encoding.Default)



    End Sub
End Class
