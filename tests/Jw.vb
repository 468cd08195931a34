Imports WindowsAppJwwPlanCHK

' テストの補助：Jw_cad の代わりに JWC_TEMP.TXT を置き、出力を読み、ダイアログに答える
Friend Module Jw

    '作業フォルダを新しく作り、data のファイルを JWC_TEMP.TXT として置く
    Public Sub Prepare(name As String)
        ' A Guid in "N" format makes a new folder on every call, so no test sees another test's
        ' files.
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "jwtest_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), IO.Path.Combine(dir, "JWC_TEMP.TXT"))
        ' Output and the relative name JWC_TEMP.TXT depend on this current directory.
        Environment.CurrentDirectory = dir
    End Sub

    Public Function Output() As String()
        ' Reads back with Encoding.Default, the same encoding TextOutTest uses for writing.
        Return IO.File.ReadAllLines("JWC_TEMP.TXT", Text.Encoding.Default)
    End Function

    '数値だけの行（線分）
    Public Function Segments(lines As String()) As Double()()
        ' For example, "10000 0 10100 0" parses to {10000, 0, 10100, 0}; the values must be
        ' separated by single spaces.
        Return lines.Where(Function(s) s.Length > 0 AndAlso (Char.IsDigit(s(0)) Or s(0) = "-"c)).
            Select(Function(s) s.Split(" "c).Select(Function(v) Double.Parse(v)).ToArray()).ToArray()
    End Function

    '"sl" 行の三角形（3頂点の X,Y）
    Public Function Solids(lines As String()) As Double()()
        Return lines.Where(Function(s) s.StartsWith("sl ")).
            Select(Function(s) s.Substring(3).Split(" "c).Select(Function(v) Double.Parse(v)).ToArray()).ToArray()
    End Function

    '"sl" 行の三角形の面積の合計
    Public Function SolidArea(lines As String()) As Double
        ' Half the absolute cross product; for (0,0), (10,0), (0,10) this is |10·10 − 0·0| / 2 =
        ' 50.
        Return Solids(lines).Sum(Function(t) Math.Abs((t(2) - t(0)) * (t(5) - t(1)) - (t(4) - t(0)) * (t(3) - t(1))) / 2)
    End Function

    '001 Form1 と同じく線色 1～9、101～109 を順に試し、領域のあった種類の数を返す
    Public Function DetectKinds(lw As LineWork, Optional CrtAng As Single = 0) As Integer
        Dim n As Integer, cnt As Integer
        ' Eighteen kinds in total: 1–9 and then 101–109.
        For Each i In Enumerable.Range(1, 9).Concat(Enumerable.Range(101, 9))
            lw.ParaLineMake(i, True, CrtAng, n)
            If n > 0 Then cnt += 1
        Next
        Return cnt
    End Function

    Public Function NewLineWork() As LineWork
        Return New LineWork With {.MaxWallWdth = 300, .MaxColumnWidth = 3000, .MinWallWdth = 50}
    End Function

    '開いたフォーム（題名で探す）に答える。メッセージボックスもフォームとして開く
    Private ReadOnly answers As New List(Of KeyValuePair(Of String, Action(Of Form)))
    Private WithEvents timer As Timer

    Public Sub Answer(caption As String, act As Action(Of Form))
        answers.Add(New KeyValuePair(Of String, Action(Of Form))(caption, act))
        ' The timer is created once and restarted by every Answer; it ticks every 50 ms on this
        ' thread's message loop.
        If timer Is Nothing Then timer = New Timer With {.Interval = 50}
        timer.Start()
    End Sub

    Public Sub Click(f As Form, buttonText As String)
        For Each b In f.Controls.OfType(Of Button)()
            ' The first button with matching text is clicked; if none matches, the exception
            ' carries the text.
            If b.Text = buttonText Then b.PerformClick() : Return
        Next
        Throw New InvalidOperationException(buttonText)
    End Sub

    Public Sub SetText(f As Form, name As String, value As String)
        ' Find searches child controls too; if no control has the name, indexing the empty result
        ' throws.
        f.Controls.Find(name, True)(0).Text = value
    End Sub

    '答えの残りを捨てる（タイマーはテストのスレッドで作り直す）
    Public Sub Reset()
        answers.Clear()
        If timer IsNot Nothing Then timer.Dispose()
        timer = Nothing
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        ' A snapshot is taken because an action may close forms and change OpenForms.
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            ' The caption must match exactly; each answer is removed before it runs, so it is used
            ' only once, and hidden forms wait for a later tick.
            Dim i = answers.FindIndex(Function(a) a.Key = f.Text)
            If i >= 0 AndAlso f.Visible Then
                Dim act = answers(i).Value
                answers.RemoveAt(i)
                act(f)
            End If
        Next
    End Sub

End Module
