''' <summary>
''' Offers quit or key entry once the date check fails, and reports the choice to Form1 through
''' JdgFlg.
''' </summary>
Public Class Form4
    ''' <summary>1 = 終了、2 = キー入力、それ以外（閉じるボタン）= 終了</summary>
    Public Property JdgFlg As Integer

    Private Sub Form4_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Reset on each showing, so closing by the title bar reports 0.
        JdgFlg = 0
    End Sub

    '終了ボタン
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        JdgFlg = 1
        Me.Close()
    End Sub

    'キー入力ボタン
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        JdgFlg = 2
        Me.Close()
    End Sub

End Class
