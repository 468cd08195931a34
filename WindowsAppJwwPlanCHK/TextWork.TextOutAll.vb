' Rebuilds the line-based drawing text held in sArrayJ and appends every entered entity to it as
' tagged text records. When ACADflg is False, the loaded lines are first cut down to a header, its
' last "cn" line is replaced, and at the end the result is written to sFilePathJ. When ACADflg is
' True, a running AutoCAD instance is attached and text sizes are set from stKigou2; the records
' are still built, but only the COM reference is released at the end. Records are appended in a
' fixed order: dots, lines, polylines, circles, the three text arrays, quad solids, then the four
' round-solid arrays. Every X is shifted by 1000 divided by the entry's Scale, and Y values are
' copied unchanged.
Imports System.IO

Partial Public Class TextWork

    ''' <summary>
    ''' 魂（全データ書込み）
    ''' </summary>
    Public Sub TextOutAll(ByVal ACADflg As Boolean)

        Dim iLp, iLpMax As Integer '繰返対応
        Dim s As String
        Dim iUb, iUb1 As Integer
        Dim oAcadApplication As AutoCAD.AcadApplication = Nothing
        ' This is added to every X after it is divided by the entry's Scale, so the shift gets
        ' smaller as the scale grows: Scale 100 adds 10 and Scale 50 adds 20. The solid loop
        ' compares against the same quotient to find unused corners.
        Dim minusX As Single = 1000.0F '-1平行移動
        Dim iX, iY As Double
        Dim iHeight As Double
        Dim iW As Double
        Dim iXL, iXE, iYL, iYE As Double '座標
        Dim iR As Double '円半径
        Dim iSA, iEA, iHA, iTA As Double '円起始角、円終点角、円斜円角、円断円角
        ' Holds a solid's four corners packed as x0,y0,x1,y1,x2,y2,x3,y3 after the X shift.
        Dim iK3(7) As Double
        Dim dScale As Double
        Dim iA_HNP As Double
        Dim iA_KEI As Double
        Dim iA_STR As Double
        Dim iA_ANG As Double
        Dim iA_FLG As Integer
        Dim iInR As Integer
        Dim iCount As Integer
        ' ACADflg is a Boolean compared with 0, so this branch runs when it is False.
        If ACADflg = 0 Then
            '文字コード0:cn0の削除
            iUb = UBound(sArrayJ)
            ' Each element moves down one place and the array then shrinks by one, which drops the
            ' first line. With a single element the array becomes empty.
            For ii As Integer = 0 To iUb - 1
                sArrayJ(ii) = sArrayJ(ii + 1)
            Next
            ReDim Preserve sArrayJ(iUb - 1)
            'lc10対応
            '適用無しデータ削除

            iLpMax = 0
            ' Finds the first line that starts with "#". The truncation below keeps everything up
            ' to and including it. If no such line exists, iLpMax stays 0 and only the first line
            ' survives.
            iUb = UBound(sArrayJ)
            For iLp = 0 To iUb
                s = sArrayJ(iLp)
                If Left(s, 1) = "#" Then
                    iLpMax = iLp
                    Exit For
                End If
            Next
            ' The kept "#" line is now the last element, so the first append below overwrites it.
            ' The terminator is written again after all records.
            ReDim Preserve sArrayJ(iLpMax)

            iUb = UBound(sArrayJ)
            '文字コード0:cn0の変更
            iCount = 0
            For iLp = 0 To iUb
                s = sArrayJ(iLp)
                If Left(s, 2) = "cn" Then
                    iCount = iLp
                End If
            Next
            ' For example, iCngTxtType 3 gives the line "cn3".
            sArrayJ(iCount) = "cn" & iCngTxtType 'DWG属性（黒0白1青2緑3赤4黄5白6)

        Else
            ' GetObject with no path attaches to an instance that is already running, and raises
            ' an error if there is none.
            oAcadApplication = GetObject(, "AutoCAD.Application")
            oAcadApplication.Visible = True
            ' iLp has not been assigned yet, so it is 0 and the height of the first stKigou2 entry
            ' is used.
            sTextH = stKigou2(iLp).Height
            ' Both sizes are 1.3 times the height, so a height of 10 gives 13.
            siTxtTypeH = CSng(sTextH * 1.3) '10→12
            siTxtTypeW = CSng(sTextH * 1.3) '10→12
        End If   'If ACADflg = 0 Then
        '------------------------------

        For iLp = 0 To UBound(stEnterDot)
            ' Every append below follows one pattern: write into the slot at UBound, then ReDim
            ' Preserve one larger. The last element is therefore always an empty slot waiting for
            ' the next line. Each dot becomes "lg", "ly" and "pn" lines followed by a "pt x y"
            ' line.
            dScale = stEnterDot(iLp).Scale
            ' Example: ptX 5 with Scale 100 gives 5 + 1000/100 = 15.
            iX = stEnterDot(iLp).Dot.ptX + minusX / dScale
            iY = stEnterDot(iLp).Dot.ptY
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterDot(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterDot(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "pn" & stEnterDot(iLp).pn
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "pt " & iX & " " & iY
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        ' Each line entry writes "lg", "ly", "lc" and "lt" lines, then its start and end
        ' coordinates as four bare numbers with no tag.
        For iLp = 0 To UBound(stEnterLine)
            dScale = stEnterLine(iLp).Scale
            iXL = stEnterLine(iLp).Line.StPoint.ptX + minusX / dScale
            iYL = stEnterLine(iLp).Line.StPoint.ptY
            iXE = stEnterLine(iLp).Line.EnPoint.ptX + minusX / dScale
            iYE = stEnterLine(iLp).Line.EnPoint.ptY

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterLine(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterLine(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lc" & stEnterLine(iLp).lc
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lt" & stEnterLine(iLp).lt
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = iXL & " " & iYL & " " & iXE & " " & iYE
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        For iLp = 0 To UBound(stEnterPolyLine)
            dScale = stEnterPolyLine(iLp).Scale
            iXL = stEnterPolyLine(iLp).Line.StPoint.ptX + minusX / dScale
            iYL = stEnterPolyLine(iLp).Line.StPoint.ptY
            iXE = stEnterPolyLine(iLp).Line.EnPoint.ptX + minusX / dScale
            iYE = stEnterPolyLine(iLp).Line.EnPoint.ptY
            ' The header lines and the "pl" marker are written only for an element flagged as a
            ' start. The following segment elements add just their coordinate line until an
            ' element flagged as an end adds "#".
            If stEnterPolyLine(iLp).StFlg = 1 Then
                'ポリラインの最初
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "lg" & stEnterPolyLine(iLp).lg
                ReDim Preserve sArrayJ(iUb1 + 1)
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "ly" & stEnterPolyLine(iLp).ly
                ReDim Preserve sArrayJ(iUb1 + 1)
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "lc" & stEnterPolyLine(iLp).lc
                ReDim Preserve sArrayJ(iUb1 + 1)
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "lt" & stEnterPolyLine(iLp).lt
                ReDim Preserve sArrayJ(iUb1 + 1)
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "pl"
                ReDim Preserve sArrayJ(iUb1 + 1)
            End If
            iUb1 = UBound(sArrayJ)
            ' Every polyline element writes its own segment as start x, y and end x, y, including
            ' the first and last elements.
            sArrayJ(iUb1) = iXL & " " & iYL & " " & iXE & " " & iYE
            ReDim Preserve sArrayJ(iUb1 + 1)
            If stEnterPolyLine(iLp).EnFlg = 1 Then
                'ポリラインの最後
                iUb1 = UBound(sArrayJ)
                ' This "#" closes the current polyline group. If no element carries EnFlg = 1, the
                ' group is left open.
                sArrayJ(iUb1) = "#"
                ReDim Preserve sArrayJ(iUb1 + 1)
            End If
        Next iLp

        For iLp = 0 To UBound(stEnterCrcl)
            dScale = stEnterCrcl(iLp).Scale
            iX = stEnterCrcl(iLp).Circle.ptX + minusX / dScale
            iY = stEnterCrcl(iLp).Circle.ptY
            iR = stEnterCrcl(iLp).Circle.Radius
            iSA = stEnterCrcl(iLp).Circle.StArc
            iEA = stEnterCrcl(iLp).Circle.EnArc
            iHA = stEnterCrcl(iLp).Circle.HnpArc
            iTA = stEnterCrcl(iLp).Circle.JikArc

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterCrcl(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterCrcl(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lc" & stEnterCrcl(iLp).lc
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lt" & stEnterCrcl(iLp).lt
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            ' The seven values go out in this order: centre x, centre y, radius, StArc, EnArc,
            ' HnpArc, JikArc.
            sArrayJ(iUb1) = "ci " & iX & " " & iY & " " & iR & " " & iSA & " " & iEA & " " & iHA & " " & iTA
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        For iLp = 0 To UBound(stEnterMojiH)
            dScale = stEnterMojiH(iLp).Scale
            iX = stEnterMojiH(iLp).Moji.ptX + minusX / dScale
            iY = stEnterMojiH(iLp).Moji.ptY
            iW = stEnterMojiH(iLp).Moji.angX
            iHeight = stEnterMojiH(iLp).Moji.angY
            s = stEnterMojiH(iLp).Moji.EchMoji

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterMojiH(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterMojiH(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            ' With cn = 0, the five cn_f values are joined with spaces into one "cn" line, such as
            ' "cn1 2 3 4 5". Otherwise the single cn value is written.
            If stEnterMojiH(iLp).cn = 0 Then
                '文字列の途中でタイプ変更
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "cn" & stEnterMojiH(iLp).cn_f(0) & " " & stEnterMojiH(iLp).cn_f(1) & " " & stEnterMojiH(iLp).cn_f(2) & " " & stEnterMojiH(iLp).cn_f(3) & " " & stEnterMojiH(iLp).cn_f(4)   'ins cn数値追加対応
                ReDim Preserve sArrayJ(iUb1 + 1)
            Else
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "cn" & stEnterMojiH(iLp).cn
                ReDim Preserve sArrayJ(iUb1 + 1)
            End If
            iUb1 = UBound(sArrayJ)
            ' The text is prefixed by one double quote and has no closing quote, so it runs to the
            ' end of the line as stored. angX and angY are written in that order after the
            ' position.
            sArrayJ(iUb1) = "ch " & iX & " " & iY & " " & iW & " " & iHeight & " " & """" & s
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        For iLp = 0 To UBound(stEnterMojiV)
            dScale = stEnterMojiV(iLp).Scale
            iX = stEnterMojiV(iLp).Moji.ptX + minusX / dScale
            iY = stEnterMojiV(iLp).Moji.ptY
            iW = stEnterMojiV(iLp).Moji.angX
            iHeight = stEnterMojiV(iLp).Moji.angY
            s = stEnterMojiV(iLp).Moji.EchMoji

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterMojiV(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterMojiV(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            ' Same rule as the first text loop: cn = 0 selects the five cn_f values.
            If stEnterMojiV(iLp).cn = 0 Then
                '文字列の途中でタイプ変更
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "cn" & stEnterMojiV(iLp).cn_f(0) & " " & stEnterMojiV(iLp).cn_f(1) & " " & stEnterMojiV(iLp).cn_f(2) & " " & stEnterMojiV(iLp).cn_f(3) & " " & stEnterMojiV(iLp).cn_f(4)   'ins cn数値追加対応
                ReDim Preserve sArrayJ(iUb1 + 1)
            Else
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "cn" & stEnterMojiV(iLp).cn
                ReDim Preserve sArrayJ(iUb1 + 1)
            End If
            iUb1 = UBound(sArrayJ)
            ' Same layout as the "ch" record, under the "cv" tag.
            sArrayJ(iUb1) = "cv " & iX & " " & iY & " " & iW & " " & iHeight & " " & """" & s
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        For iLp = 0 To UBound(stEnterMojiS)
            dScale = stEnterMojiS(iLp).Scale
            iX = stEnterMojiS(iLp).Moji.ptX + minusX / dScale
            iY = stEnterMojiS(iLp).Moji.ptY
            iW = stEnterMojiS(iLp).Moji.angX
            iHeight = stEnterMojiS(iLp).Moji.angY
            s = stEnterMojiS(iLp).Moji.EchMoji

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterMojiS(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterMojiS(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            ' Same rule as the other text loops: cn = 0 selects the five cn_f values.
            If stEnterMojiS(iLp).cn = 0 Then
                '文字列の途中でタイプ変更
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "cn" & stEnterMojiS(iLp).cn_f(0) & " " & stEnterMojiS(iLp).cn_f(1) & " " & stEnterMojiS(iLp).cn_f(2) & " " & stEnterMojiS(iLp).cn_f(3) & " " & stEnterMojiS(iLp).cn_f(4)   'ins cn数値追加対応
                ReDim Preserve sArrayJ(iUb1 + 1)
            Else
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "cn" & stEnterMojiS(iLp).cn
                ReDim Preserve sArrayJ(iUb1 + 1)
            End If
            iUb1 = UBound(sArrayJ)
            ' Same layout as the "ch" record, under the "cs" tag.
            sArrayJ(iUb1) = "cs " & iX & " " & iY & " " & iW & " " & iHeight & " " & """" & s
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp


        For iLp = 0 To UBound(stEnterSolid)
            dScale = stEnterSolid(iLp).Scale
            ' Corner i goes to iK3(2i) and iK3(2i+1), with X shifted the same way as in the other
            ' loops.
            For i3 As Integer = 0 To 3
                iK3(i3 * 2) = stEnterSolid(iLp).PolyLine(i3).ptX + minusX / dScale
                iK3(i3 * 2 + 1) = stEnterSolid(iLp).PolyLine(i3).ptY
            Next
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterSolid(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterSolid(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            ' Unlike the line and circle records, the colour here is written as "lc10 " plus a
            ' space and the value.
            sArrayJ(iUb1) = "lc10 " & stEnterSolid(iLp).lc
            ReDim Preserve sArrayJ(iUb1 + 1)

            ' A corner whose source is (0,0) ends up at (1000/Scale, 0) and counts as unused. If
            ' the third corner matches, only two points are written. If only the fourth matches,
            ' three points are written. Otherwise all four are written. Example: at Scale 100, a
            ' third corner of (10, 0) after the shift gives a two-point "sl" line.
            If iK3(4) = (minusX / dScale) And iK3(5) = 0.0 Then
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "sl " & iK3(0) & " " & iK3(1) & " " & iK3(2) & " " & iK3(3)
                ReDim Preserve sArrayJ(iUb1 + 1)
            ElseIf iK3(6) = (minusX / dScale) And iK3(7) = 0.0 Then
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "sl " & iK3(0) & " " & iK3(1) & " " & iK3(2) & " " & iK3(3) & " " & iK3(4) & " " & iK3(5)
                ReDim Preserve sArrayJ(iUb1 + 1)
            Else
                iUb1 = UBound(sArrayJ)
                sArrayJ(iUb1) = "sl " & iK3(0) & " " & iK3(1) & " " & iK3(2) & " " & iK3(3) & " " & iK3(4) & " " & iK3(5) & " " & iK3(6) & " " & iK3(7)
                ReDim Preserve sArrayJ(iUb1 + 1)
            End If
        Next iLp


        ' Each round solid writes "lg", "ly" and "lc10 " lines, then one tagged line of eight
        ' values.
        For iLp = 0 To UBound(stEnterSolid_C)
            dScale = stEnterSolid_C(iLp).Scale
            iX = stEnterSolid_C(iLp).Crcl_S.ptX + minusX / dScale
            iY = stEnterSolid_C(iLp).Crcl_S.ptY
            iR = stEnterSolid_C(iLp).Crcl_S.Radius
            ' The first two values, like the centre and radius, are passed through unchanged. Only
            ' X is shifted.
            iA_HNP = stEnterSolid_C(iLp).Crcl_S.HnpPcnt 'iMzKeiHnp×2
            iA_KEI = stEnterSolid_C(iLp).Crcl_S.KeiArc  '0-15
            iA_STR = stEnterSolid_C(iLp).Crcl_S.StrArc
            iA_ANG = stEnterSolid_C(iLp).Crcl_S.ArcAng
            iA_FLG = stEnterSolid_C(iLp).Crcl_S.ArcFlg

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterSolid_C(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterSolid_C(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lc10 " & stEnterSolid_C(iLp).lc
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            ' The order is centre x, centre y, radius, HnpPcnt, KeiArc, StrArc, ArcAng, then
            ' ArcFlg as the eighth value.
            sArrayJ(iUb1) = "sc " & iX & " " & iY & " " & iR & " " & iA_HNP & " " & iA_KEI & " " & iA_STR & " " & iA_ANG & " " & iA_FLG
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        For iLp = 0 To UBound(stEnterSolid_E)
            dScale = stEnterSolid_E(iLp).Scale
            iX = stEnterSolid_E(iLp).Crcl_S.ptX + minusX / dScale
            iY = stEnterSolid_E(iLp).Crcl_S.ptY
            iR = stEnterSolid_E(iLp).Crcl_S.Radius
            iA_HNP = stEnterSolid_E(iLp).Crcl_S.HnpPcnt
            iA_KEI = stEnterSolid_E(iLp).Crcl_S.KeiArc
            iA_STR = stEnterSolid_E(iLp).Crcl_S.StrArc
            iA_ANG = stEnterSolid_E(iLp).Crcl_S.ArcAng
            iA_FLG = stEnterSolid_E(iLp).Crcl_S.ArcFlg

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterSolid_E(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterSolid_E(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lc10 " & stEnterSolid_E(iLp).lc
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            ' Same layout as the "sc" record, under the "se" tag.
            sArrayJ(iUb1) = "se " & iX & " " & iY & " " & iR & " " & iA_HNP & " " & iA_KEI & " " & iA_STR & " " & iA_ANG & " " & iA_FLG
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        For iLp = 0 To UBound(stEnterSolid_O)
            dScale = stEnterSolid_O(iLp).Scale
            iX = stEnterSolid_O(iLp).DONUT_S.ptX + minusX / dScale
            iY = stEnterSolid_O(iLp).DONUT_S.ptY
            iR = stEnterSolid_O(iLp).DONUT_S.Radius
            iA_HNP = stEnterSolid_O(iLp).DONUT_S.HnpPcnt
            iA_KEI = stEnterSolid_O(iLp).DONUT_S.KeiArc
            iA_STR = stEnterSolid_O(iLp).DONUT_S.StrArc
            iA_ANG = stEnterSolid_O(iLp).DONUT_S.ArcAng
            ' The eighth value here comes from InnrR, stored in an Integer, instead of ArcFlg.
            iInR = stEnterSolid_O(iLp).DONUT_S.InnrR

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterSolid_O(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterSolid_O(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lc10 " & stEnterSolid_O(iLp).lc
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            ' The "sg" loop below writes the same eight-value layout from its own array.
            sArrayJ(iUb1) = "so " & iX & " " & iY & " " & iR & " " & iA_HNP & " " & iA_KEI & " " & iA_STR & " " & iA_ANG & " " & iInR
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        For iLp = 0 To UBound(stEnterSolid_G)
            dScale = stEnterSolid_G(iLp).Scale
            iX = stEnterSolid_G(iLp).DONUT_S.ptX + minusX / dScale
            iY = stEnterSolid_G(iLp).DONUT_S.ptY
            iR = stEnterSolid_G(iLp).DONUT_S.Radius
            iA_HNP = stEnterSolid_G(iLp).DONUT_S.HnpPcnt
            iA_KEI = stEnterSolid_G(iLp).DONUT_S.KeiArc
            iA_STR = stEnterSolid_G(iLp).DONUT_S.StrArc
            iA_ANG = stEnterSolid_G(iLp).DONUT_S.ArcAng
            iInR = stEnterSolid_G(iLp).DONUT_S.InnrR

            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lg" & stEnterSolid_G(iLp).lg
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "ly" & stEnterSolid_G(iLp).ly
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            sArrayJ(iUb1) = "lc10 " & stEnterSolid_G(iLp).lc
            ReDim Preserve sArrayJ(iUb1 + 1)
            iUb1 = UBound(sArrayJ)
            ' Same layout as the "so" record, under the "sg" tag.
            sArrayJ(iUb1) = "sg " & iX & " " & iY & " " & iR & " " & iA_HNP & " " & iA_KEI & " " & iA_STR & " " & iA_ANG & " " & iInR
            ReDim Preserve sArrayJ(iUb1 + 1)
        Next iLp

        ' Only the file path writes anything out. In the AutoCAD path the built records stay in
        ' sArrayJ.
        If ACADflg = 0 Then
            iUb1 = UBound(sArrayJ)
            ' Fills the final empty slot with "#", so the last line is always the terminator.
            sArrayJ(iUb1) = "#"
            ' WriteAllLines creates or replaces the file, using Encoding.Default.
            File.WriteAllLines(sFilePathJ, sArrayJ, System.Text.Encoding.Default)
        Else
            ' Releases the reference obtained at the start. The AutoCAD instance itself remains
            ' running and visible.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oAcadApplication)
        End If

    End Sub   'TextOutAll

End Class
