' Looks up the active text type's width, height and depth in the stored tables and writes each one
' as a Single into the shared Hairetsu fields.
Partial Public Class TextWork

    Sub TextOprtn()

        ' A nonzero changed type overrides the base type, and both are 1-based, so type 3 reads
        ' element 2 of each table.
        If Hairetsu.iCngTxtType <> 0 Then
            Hairetsu.siTxtTypeW = CSng(_widthTexts(Hairetsu.iCngTxtType - 1))
        ElseIf Hairetsu.iTxtType <> 0 Then
            Hairetsu.siTxtTypeW = CSng(_widthTexts(Hairetsu.iTxtType - 1))
        ElseIf Hairetsu.iTxtType = 0 Then
            ' When neither type is set, the first element is used, which is the same entry that
            ' type 1 selects.
            Hairetsu.siTxtTypeW = CSng(_widthTexts(0))
        End If

        If Hairetsu.iCngTxtType <> 0 Then
            Hairetsu.siTxtTypeH = CSng(_heightTexts(Hairetsu.iCngTxtType - 1))
        ElseIf Hairetsu.iTxtType <> 0 Then
            Hairetsu.siTxtTypeH = CSng(_heightTexts(Hairetsu.iTxtType - 1))
        ElseIf Hairetsu.iTxtType = 0 Then
            Hairetsu.siTxtTypeH = CSng(_heightTexts(0))
        End If

        If Hairetsu.iCngTxtType <> 0 Then
            Hairetsu.siTxtTypeD = CSng(_depthTexts(Hairetsu.iCngTxtType - 1))
        ElseIf Hairetsu.iTxtType <> 0 Then
            Hairetsu.siTxtTypeD = CSng(_depthTexts(Hairetsu.iTxtType - 1))
        ElseIf Hairetsu.iTxtType = 0 Then
            Hairetsu.siTxtTypeD = CSng(_depthTexts(0))
        End If
    End Sub


End Class
