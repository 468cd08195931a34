''' <summary>
''' Collects a key in TextBox1 for Form1, which reads the text and JdgFlg after the dialog closes
''' and may show it again.
''' </summary>
Public Class Form5
    ''' <summary>1 = OK、0 = キャンセル（閉じるボタンを含む）</summary>
    Public Property JdgFlg As Integer

    Private Sub Form5_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Reset on each showing, because Form1 reuses one instance across retries.
        JdgFlg = 0
    End Sub

    'OKボタン
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        JdgFlg = 1
        Me.Close()
    End Sub

    'キャンセルボタン
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        JdgFlg = 0
        Me.Close()
    End Sub

End Class
