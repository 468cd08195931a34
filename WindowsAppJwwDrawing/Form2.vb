''' <summary>
''' Asks for the angle Form1 passes to ParaLineMake; Form1 draws nothing unless Cancelflg is 0,
''' which only the OK button sets.
''' </summary>
Public Class Form2
    Public Property Cancelflg As Integer
    ''' <summary>この角度（度）未満で交わる線も対の線とみなす</summary>
    Public Property Angl As Single

    'OKボタン
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' The Decimal value of the up-down box is narrowed to Single here.
        Angl = NumericUpDown1.Value
        Me.Cancelflg = 0
        Me.Close()
    End Sub

    'キャンセルボタン
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Me.Cancelflg = 1
        Me.Close()
    End Sub

End Class
