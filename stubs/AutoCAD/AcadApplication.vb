' AutoCAD の相互運用型の代替（スタブ）です。AutoCAD 本体は再現しません。
' TextWork.TextOutAll.vb / TextWork.TextOutTest.vb が宣言する AutoCAD.AcadApplication とその Visible だけを持ちます。
' 実行中の AutoCAD への接続（GetObject）はこの環境では行えません。
Public Class AcadApplication
    Public Property Visible As Boolean
End Class
