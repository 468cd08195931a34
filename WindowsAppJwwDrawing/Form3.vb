''' <summary>
''' Edits the read conditions: loading fills three text boxes and a check box from the file at
''' sFilePathD, OK stores them in the shared fields and rewrites that file, and Cancel closes with
''' nothing changed.
''' </summary>
Public Class Form3
    'フォーム生成
    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'ファイルから配列へ変換
        sArrayD = System.IO.File.ReadAllLines(sFilePathD, System.Text.Encoding.Default)
        ' 0 = 最大壁厚、1 = 最大柱寸法、2 = 最小壁厚、3 = エリアフラグ。空の行は既定値のまま
        ReDim Preserve sArrayD(3)
        TextBox1.Text = sArrayD(0)
        TextBox2.Text = sArrayD(1)
        TextBox3.Text = sArrayD(2)
        ' A missing fourth line, or one other than "1", leaves the box unchecked; that includes
        ' the Nothing left by the padding.
        CheckBox1.Checked = (sArrayD(3) = "1")
    End Sub

    'OKボタン
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' 0 または空欄は Form1 の既定値（300、3000、50）を使う
        MaxWallWdth = Val(TextBox1.Text)
        MaxClmnWdth = Val(TextBox2.Text)
        MinWallWdth = Val(TextBox3.Text)
        AreaFlg = If(CheckBox1.Checked, 1, 0)
        ' The typed text is saved unchanged, while Val above reads text with no leading number as
        ' 0.
        sArrayD = {TextBox1.Text, TextBox2.Text, TextBox3.Text, AreaFlg.ToString}
        '配列にファイル書込
        System.IO.File.WriteAllLines(sFilePathD, sArrayD, System.Text.Encoding.Default)
        Me.Close()
    End Sub

    'キャンセルボタン
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

End Class
