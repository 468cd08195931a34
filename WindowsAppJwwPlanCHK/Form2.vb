''' <summary>
''' Edits the hatching settings and the group and layer to draw on, writing each value straight into
''' Hairetsu fields. Load shows the current group and layer and seeds the colour and line-type
''' spinners when the stored values are 1–9. It then calls SetValues, so the fields hold usable
''' values even if the form is stopped. OK calls SetValues again, then accepts a group or layer only
''' as a single hex digit, warning and falling back to the current one otherwise.
''' </summary>
Public Class Form2
    Public Property Cancelflg As Integer

    'フォーム生成：現グループ・現レイヤを既定とし、中止しても HatchMake が読める値を入れておく
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBox1.Text = Hairetsu.sLayerG
        TextBox2.Text = Hairetsu.sLayerY
        If Hairetsu.iCngLnClr >= 1 And Hairetsu.iCngLnClr <= 9 Then NumericUpDown5.Value = Hairetsu.iCngLnClr
        If Hairetsu.iLnTyp >= 1 And Hairetsu.iLnTyp <= 9 Then NumericUpDown6.Value = Hairetsu.iLnTyp
        SetValues()
    End Sub

    'ハッチングの値を設定
    Private Sub SetValues()
        Hairetsu.LnAngl = NumericUpDown1.Value
        Hairetsu.GrpPtch = NumericUpDown2.Value
        Hairetsu.LnPtch = NumericUpDown3.Value
        Hairetsu.HtchType = NumericUpDown4.Value
        ' Replaces what Form1 put in iCngLnClr; a value of 101–109 is never shown by the spinner
        ' and is lost here.
        Hairetsu.iCngLnClr = NumericUpDown5.Value
        Hairetsu.iCngLnTyp = NumericUpDown6.Value
    End Sub

    '前の入力画面:OKボタン
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        SetValues()
        ' 0～F の1文字以外は現グループ・現レイヤとする
        If TextBox1.Text.Length = 1 AndAlso "0123456789ABCDEF".Contains(TextBox1.Text.ToUpper) Then
            Hairetsu.sCngLayerG = TextBox1.Text
        Else
            MessageBox.Show("描画グループは現グループとします。", "注意")
            Hairetsu.sCngLayerG = Hairetsu.sLayerG
        End If
        If TextBox2.Text.Length = 1 AndAlso "0123456789ABCDEF".Contains(TextBox2.Text.ToUpper) Then
            Hairetsu.sCngLayerY = TextBox2.Text
        Else
            MessageBox.Show("描画レイヤーは現レイヤーとします。", "注意")
            Hairetsu.sCngLayerY = Hairetsu.sLayerY
        End If
        Me.Cancelflg = 0
        Me.Close()
    End Sub

    '前の画面：中止ボタン
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If MessageBox.Show("作業を中止します。宜しいですか?", "中止確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Me.Cancelflg = 1
            Me.Close()
        End If
    End Sub

End Class
