''' <summary>
''' Lets the user choose the drawing group, layer and colour, and saves those choices to a settings
''' file. On load, the form reads two line-based files into arrays held on Hairetsu and fills the
''' text boxes, the colour preview and the dialog's custom palette. The D3 file's first line can
''' override the stored colour, either with an "lc" line-colour number or with a Win32 colour value.
''' The colour button sets Hairetsu.ClrStr and LineClrFlg. OK validates both text boxes and writes
''' the group, layer, colour and the 16 custom colours back to the D2 file as 19 lines. Cancel sets
''' Cancelflg to 1 and closes without writing.
''' </summary>
Public Class Form3
    Public Property Cancelflg As Integer
    'フォーム生成
    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'ファイルから配列へ変換
        Hairetsu.sArrayD2 = System.IO.File.ReadAllLines(Hairetsu.sFilePathD2, System.Text.Encoding.Default)
        ' After Preserve, missing lines read as Nothing, and Nothing = "" is True in VB. So a
        ' short or empty file falls back to defaults instead of going out of range.
        Hairetsu.sArrayD3 = System.IO.File.ReadAllLines(Hairetsu.sFilePathD3, System.Text.Encoding.Default)
        '配列の初期化（必ず記述すること（システム上要求される））
        ReDim Preserve Hairetsu.sArrayD2(18)
        ReDim Preserve Hairetsu.sArrayD3(0)
        '配列から読込
        If Hairetsu.sArrayD2(0) = "" Then
            ' An empty slot falls back to the current group. The same applies to the layer below.
            TextBox1.Text = Hairetsu.sLayerG
        Else
            TextBox1.Text = Hairetsu.sArrayD2(0)
        End If
        If Hairetsu.sArrayD2(1) = "" Then
            TextBox2.Text = Hairetsu.sLayerY
        Else
            TextBox2.Text = Hairetsu.sArrayD2(1)
        End If
        If Hairetsu.sArrayD2(2) = "" Then
            ' FromWin32 reads the low three bytes as R, G, B, so the high byte of this default is
            ' ignored.
            win32Color = &HFFE0E0E0
        Else
            win32Color = Hairetsu.sArrayD2(2)
        End If
        ' A non-empty D3 line overrides the saved colour. When it is empty, a ClrStr left from an
        ' earlier pick takes precedence over the file.
        If Hairetsu.sArrayD3(0) = "" Then
            If Hairetsu.ClrStr = "" Then
            Else
                win32Color = Hairetsu.ClrStr
            End If
        Else
            Dim ClrStr1 = Hairetsu.sArrayD3(0)
            ' For example, "lc5" (length 3) takes the last character, "5". "lc123" (length 5)
            ' takes the last three, "123".
            If Strings.Left(ClrStr1, 2) = "lc" And ClrStr1.Length < 5 Then
                Label1.Text = "線色番号：" & Strings.Right(ClrStr1, 1)
                Hairetsu.iLnClr = Strings.Right(ClrStr1, 1)
                ' A line-colour number has no RGB value, so the preview shows white and LineClrFlg
                ' marks the colour as a number.
                win32Color = vbWhite
                Hairetsu.LineClrFlg = True
            ElseIf Strings.Left(ClrStr1, 2) = "lc" And ClrStr1.Length = 5 Then
                Label1.Text = "線色番号：" & Strings.Right(ClrStr1, 3)
                Hairetsu.iLnClr = Strings.Right(ClrStr1, 3)
                win32Color = vbWhite
                Hairetsu.LineClrFlg = True
            Else
                Hairetsu.ClrStr = Hairetsu.sArrayD3(0)
                win32Color = Hairetsu.ClrStr
                Hairetsu.LineClrFlg = False
            End If
        End If
        PictureBox1.BackColor = ColorTranslator.FromWin32(win32Color)
        Hairetsu.NumR = PictureBox1.BackColor.R
        Hairetsu.NumG = PictureBox1.BackColor.G
        Hairetsu.NumB = PictureBox1.BackColor.B
        ' Rebuilds the decimal Win32 value from the preview so slot 2 round-trips through
        ' FromWin32. For example, R=10, G=20, B=30 gives 10 + 5120 + 1966080 = 1971210.
        Hairetsu.ClrStr = (Hairetsu.NumR + (Hairetsu.NumG * 256) + (Hairetsu.NumB * 256 * 256)).ToString

        ' Only slot 3 decides between defaults and the saved palette.
        If Hairetsu.sArrayD2(3) = "" Then
            ColorDialog1.CustomColors = {&HFEFEFE, &HFFAAAA, &HFF8888, &HFF6666, &HFF4444, &HFF2222, &HAAFFAA, &H88FF88, &H66FF66, &H44FF44, &H22FF22, &HAAAAFF, &H8888FF, &H6666FF, &H4444FF, &H2222FF}
        Else
            ' Slots 3 to 18 hold the 16 custom colours in the order that OK writes them.
            ColorDialog1.CustomColors = {CInt(Hairetsu.sArrayD2(3)), CInt(Hairetsu.sArrayD2(4)), CInt(Hairetsu.sArrayD2(5)), CInt(Hairetsu.sArrayD2(6)), CInt(Hairetsu.sArrayD2(7)), CInt(Hairetsu.sArrayD2(8)), CInt(Hairetsu.sArrayD2(9)), CInt(Hairetsu.sArrayD2(10)), CInt(Hairetsu.sArrayD2(11)), CInt(Hairetsu.sArrayD2(12)), CInt(Hairetsu.sArrayD2(13)), CInt(Hairetsu.sArrayD2(14)), CInt(Hairetsu.sArrayD2(15)), CInt(Hairetsu.sArrayD2(16)), CInt(Hairetsu.sArrayD2(17)), CInt(Hairetsu.sArrayD2(18))}
        End If
    End Sub

    '前の画面：中止ボタン
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If MessageBox.Show("作業を中止します。宜しいですか?", "中止確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' The OK path leaves this at its default of 0.
            Me.Cancelflg = 1
            Me.Close()
        End If
    End Sub

    '色の選択
    Private win32Color As Integer
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Seeds the dialog with the current colour so Cancel in the dialog changes nothing.
        ColorDialog1.Color = PictureBox1.BackColor
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            PictureBox1.BackColor = ColorDialog1.Color
            Hairetsu.NumR = ColorDialog1.Color.R
            Hairetsu.NumG = ColorDialog1.Color.G
            Hairetsu.NumB = ColorDialog1.Color.B
            Hairetsu.ClrStr = (Hairetsu.NumR + (Hairetsu.NumG * 256) + (Hairetsu.NumB * 256 * 256)).ToString
            Label1.Text = ""
            ' Picking an RGB colour replaces any line-colour number from D3, so the label is
            ' cleared and the flag reset.
            Hairetsu.LineClrFlg = False
        End If

    End Sub

    '前の入力画面:OKボタン
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Without Preserve, this starts a fresh 19-line array, so no old values survive into the
        ' file.
        ReDim Hairetsu.sArrayD2(18)

        If TextBox1.Text = "" Then
            MessageBox.Show("描画グループは現グループとします。", "注意")
            Hairetsu.sCngLayerG = Hairetsu.sLayerG
        ElseIf TextBox1.Text = "0" Or TextBox1.Text = "1" Or
                TextBox1.Text = "2" Or TextBox1.Text = "3" Or
                TextBox1.Text = "4" Or TextBox1.Text = "5" Or
                TextBox1.Text = "6" Or TextBox1.Text = "7" Or
                TextBox1.Text = "8" Or TextBox1.Text = "9" Or
                TextBox1.Text.ToUpper = "A" Or TextBox1.Text.ToUpper = "B" Or
                TextBox1.Text.ToUpper = "C" Or TextBox1.Text.ToUpper = "D" Or
                TextBox1.Text.ToUpper = "E" Or TextBox1.Text.ToUpper = "F" Then
            ' Only one hex digit, 0–F, is accepted. The text is stored as typed, so "a" stays
            ' lowercase.
            Hairetsu.sCngLayerG = TextBox1.Text
        Else
            MessageBox.Show("描画グループは現グループとします。", "注意")
            Hairetsu.sCngLayerG = Hairetsu.sLayerG
        End If
        If TextBox2.Text = "" Then
            MessageBox.Show("描画レイヤーは現レイヤーとします。", "注意")
            Hairetsu.sCngLayerY = Hairetsu.sLayerY
        ElseIf TextBox2.Text = "0" Or TextBox2.Text = "1" Or
                TextBox2.Text = "2" Or TextBox2.Text = "3" Or
                TextBox2.Text = "4" Or TextBox2.Text = "5" Or
                TextBox2.Text = "6" Or TextBox2.Text = "7" Or
                TextBox2.Text = "8" Or TextBox2.Text = "9" Or
                TextBox2.Text.ToUpper = "A" Or TextBox2.Text.ToUpper = "B" Or
                TextBox2.Text.ToUpper = "C" Or TextBox2.Text.ToUpper = "D" Or
                TextBox2.Text.ToUpper = "E" Or TextBox2.Text.ToUpper = "F" Then
            Hairetsu.sCngLayerY = TextBox2.Text
        Else
            MessageBox.Show("描画レイヤーは現レイヤーとします。", "注意")
            Hairetsu.sCngLayerY = Hairetsu.sLayerY
        End If
        Hairetsu.sArrayD2(0) = Hairetsu.sCngLayerG
        Hairetsu.sArrayD2(1) = Hairetsu.sCngLayerY
        Hairetsu.sArrayD2(2) = Hairetsu.ClrStr
        For n = 0 To 15
            ' Saves the palette, including any custom colours edited in the dialog, so the next
            ' Load restores it.
            Hairetsu.sArrayD2(3 + n) = ColorDialog1.CustomColors(n).ToString
        Next

        '配列にファイル書込
        System.IO.File.WriteAllLines(Hairetsu.sFilePathD2, Hairetsu.sArrayD2, System.Text.Encoding.Default)
        Me.Close()
    End Sub

End Class
