Option Strict On
Option Explicit On
Imports System.IO
Partial Public Class TextWork

    '******************************************
    '     テキストオブジェクト
    '******************************************
    Sub TextOutTest(ByVal ACADflg As Boolean)

        Dim intI As Integer
        Dim intJ As Integer
        Dim intP As Integer
        ' intC is never assigned, so it stays 0 and the AutoCAD branch below takes its height from
        ' the first stKigou2 entry.
        Dim intC As Integer
        Dim intEnd As Integer
        Dim intCn As Integer
        Dim i As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim AC As AutoCAD.AcadApplication = Nothing

        ' Text-file branch: the array is trimmed to its header lines, the "cn" line is rewritten,
        ' and the four layer and line attribute lines are appended; the segment lines and a new
        ' "#" terminator are added after the shared loop below.
        If ACADflg = False Then
            ' At least one element is needed; with a single element the ReDim below leaves an
            ' empty array, and with three elements it leaves two.
            i = UBound(Hairetsu.sArrayJ)
            For intI = 0 To i - 1
                ' Shifting lines down one drops the first line.
                Hairetsu.sArrayJ(intI) = Hairetsu.sArrayJ(intI + 1)
            Next
            ReDim Preserve Hairetsu.sArrayJ(i - 1)
            ' intEnd starts at 0, so if no line begins with "#" the truncation keeps only element
            ' 0.
            intEnd = 0
            i = UBound(Hairetsu.sArrayJ)
            For intI = 0 To i
                If Left(Hairetsu.sArrayJ(intI), 1) = "#" Then
                    intEnd = intI
                    Exit For
                End If
            Next
            ' Everything after the first "#" is dropped and that "#" becomes the last element; for
            ' example, a "#" at index 5 leaves UBound 5.
            ReDim Preserve Hairetsu.sArrayJ(intEnd)
            i = UBound(Hairetsu.sArrayJ)
            ' No Exit For here, so the last "cn" line wins; if there is none, element 0 is
            ' overwritten instead.
            intCn = 0
            For intI = 0 To i
                If Left(Hairetsu.sArrayJ(intI), 2) = "cn" Then
                    intCn = intI
                End If
            Next
            Hairetsu.sArrayJ(intCn) = "cn" & Hairetsu.iCngTxtType
            i = UBound(Hairetsu.sArrayJ)
            ' The "#" terminator slot now takes "lg"; each ReDim leaves one empty slot for the
            ' next write.
            Hairetsu.sArrayJ(i) = "lg" & Hairetsu.sCngLayerG
            ReDim Preserve Hairetsu.sArrayJ(i + 1)
            i = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(i) = "ly" & Hairetsu.sCngLayerY
            ReDim Preserve Hairetsu.sArrayJ(i + 1)
            i = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(i) = "lc" & Hairetsu.iCngLnClr
            ReDim Preserve Hairetsu.sArrayJ(i + 1)
            i = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(i) = "lt" & Hairetsu.iCngLnTyp
            ReDim Preserve Hairetsu.sArrayJ(i + 1)
        Else
            ' Throws if no AutoCAD session is running.
            AC = CType(GetObject(, "AutoCAD.Application"), AutoCAD.AcadApplication)
            AC.Visible = True
            '高さ設定
            Hairetsu.sTextH = Hairetsu.stKigou2(intC).Height
            ' Type size is 1.3 times the text height, e.g. 2.0 gives 2.6.
            Hairetsu.siTxtTypeH = CSng(Hairetsu.sTextH * 1.3)
            Hairetsu.siTxtTypeW = CSng(Hairetsu.sTextH * 1.3)
        End If
        '確認 書き込みメッセージ
        Dim sMsg As Single
        Dim dOfsSX As Double           'Ｘ方向長さ（Ｃａｄ）
        sMsg = 50.0#
        dOfsSX = 0.005
        ' The first dimension selects a polyline and the second its points; Nothing means no
        ' segment lines are added.
        If Hairetsu.stPolylineIn IsNot Nothing Then
            For intJ = 0 To Hairetsu.stPolylineIn.GetLength(0) - 1
                ' intP ends as the index of the last point before the first (0,0); for
                ' (1,1),(2,2),(0,0) it is 1, giving one segment.
                intP = -1
                For intI = 0 To Hairetsu.stPolylineIn.GetLength(1) - 1
                    ' A (0,0) point ends the row; N points give N-1 segments, and one point gives
                    ' none.
                    If Hairetsu.stPolylineIn(intJ, intI).ptX = 0 And Hairetsu.stPolylineIn(intJ, intI).ptY = 0 Then
                        Exit For
                    End If
                    intP = intP + 1
                Next
                'CADに座標を出力
                If intP > 0 Then
                    For intI = 1 To intP
                        ' x is shifted by sMsg / dOfsSX = 50 / 0.005 = 10000; y is kept.
                        x1 = Hairetsu.stPolylineIn(intJ, intI - 1).ptX + (sMsg / dOfsSX)
                        y1 = Hairetsu.stPolylineIn(intJ, intI - 1).ptY
                        x2 = Hairetsu.stPolylineIn(intJ, intI).ptX + (sMsg / dOfsSX)
                        y2 = Hairetsu.stPolylineIn(intJ, intI).ptY
                        ' This runs in both branches: the segment text fills the array's empty
                        ' last slot, and the ReDim then adds a new empty slot.
                        i = UBound(Hairetsu.sArrayJ)
                        Hairetsu.sArrayJ(i) = x1 & " " & y1 & " " & x2 & " " & y2
                        ReDim Preserve Hairetsu.sArrayJ(i + 1)
                    Next
                End If
            Next
        End If
        ' The trailing empty slot receives the "#" terminator, so the saved file again ends with
        ' it, after the attribute and segment lines.
        If ACADflg = False Then
            i = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(i) = "#"
            File.WriteAllLines(Hairetsu.sFilePathJ, Hairetsu.sArrayJ, System.Text.Encoding.Default)
        Else
            ' Releases the COM reference obtained by GetObject; AutoCAD itself is left running.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(AC)
        End If
    End Sub
End Class
