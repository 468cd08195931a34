''' <summary>
''' 共有変数（ライセンスファイル、読込条件）
''' </summary>
Public Module Hairetsu

    '********** ライセンス **********
    Public sFilePathL As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JwwDrawingL.txt")
    Public sFilePathF As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JwwDrawingF.txt")
    Public sFilePathI As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JwwDrawingI.txt")
    Public sArrayL() As String
    Public sArrayF() As String
    Public sArrayI() As String
    'キーは起動ごとの乱数で、入力できる値を持たない
    Public ReadOnly LsncKey As String = Guid.NewGuid().ToString() & vbNullChar
    ''' <summary>
    ''' Both keys get a new value on each launch, so a key that one run stores in the license file
    ''' will not match LsncKey on the next run.
    ''' </summary>
    Public ReadOnly AdimnKey As String = Guid.NewGuid().ToString() & vbNullChar

    '********** 読込条件（Form3） **********
    Public sFilePathD As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JwwDrawingD.txt")
    ''' <summary>
    ''' Form3 pads this array to four elements on load and replaces it with the four box values on
    ''' OK.
    ''' </summary>
    Public sArrayD() As String
    '最大壁厚、最大柱寸法、最小壁厚（0 は既定値）
    Public MaxWallWdth As Single
    Public MaxClmnWdth As Single
    Public MinWallWdth As Single
    'エリアフラグ（1 で外形線も描画）
    Public AreaFlg As Integer

End Module
