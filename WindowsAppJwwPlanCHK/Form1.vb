''' <summary>
''' Lists the distinct line colours in Hairetsu.LcLst that fall in 1–9 or 101–109, in ascending
''' order, and preselects the first. OK copies the choice to Hairetsu.iCngLnClr with Cancelflg 0;
''' the stop button sets Cancelflg to 1 only after a Yes confirmation.
''' </summary>
Public Class Form1
    Public Property Cancelflg As Integer

    'フォーム生成：領域のある線色（1～9、101～109）を一覧にする
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboBox1.Items.Clear()
        For Each lc As Integer In Hairetsu.LcLst.Distinct().OrderBy(Function(n) n)
            If (lc >= 1 And lc <= 9) Or (lc >= 101 And lc <= 109) Then
                ComboBox1.Items.Add(lc)
            End If
        Next
        If ComboBox1.Items.Count > 0 Then ComboBox1.SelectedIndex = 0
    End Sub

    'OKボタン
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' With an empty list SelectedItem is Nothing, which is stored as 0.
        Hairetsu.iCngLnClr = ComboBox1.SelectedItem
        Me.Cancelflg = 0
        Me.Close()
    End Sub

    '中止ボタン
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If MessageBox.Show("作業を中止します。宜しいですか?", "中止確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Me.Cancelflg = 1
            Me.Close()
        End If
    End Sub

End Class
