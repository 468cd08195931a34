Imports WindowsAppJwwDrawing

' 001 の Form1 の仕事を、Form1 のハンドラーと本物のダイアログで行う（ダイアログにはテストが答える）
Public Class ProgramTests

    Public Sub New()
        ' Hairetsu here is WindowsAppJwwDrawing's type. The nesting flag lives in
        ' WindowsAppJwwPlanCHK's type of the same name, so both are reset.
        Jw.Reset()
        Hairetsu.MaxWallWdth = 0 : Hairetsu.MaxClmnWdth = 0 : Hairetsu.MinWallWdth = 0 : Hairetsu.AreaFlg = 0
        WindowsAppJwwPlanCHK.Hairetsu.IrkFlg = False
    End Sub

    Private Shared Sub Handler(f As Form1, name As String)
        ' Calls a private Form1 handler by name, passing the form as sender, just as a click or
        ' load event would. A misspelt name makes GetMethod return Nothing, and the call then
        ' fails.
        GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
    End Sub

    Private Shared Sub Check(f As Form, name As String)
        ' Searches nested containers and checks the first match. A missing name fails on the
        ' index.
        CType(f.Controls.Find(name, True)(0), CheckBox).Checked = True
    End Sub

    <Fact>
    Public Sub StartIsRefusedWithoutAKey()
        Dim label4 As String = Nothing
        ' The first key dialog receives a key and OK. The second reads the error label and
        ' cancels, which ends the start-up.
        Jw.Answer("ライセンス確認", Sub(d) Jw.Click(d, "キー入力"))
        Jw.Answer("ライセンスキー入力", Sub(d)
                                          Jw.SetText(d, "TextBox1", "0000-0000")
                                          Jw.Click(d, "O　K")
                                      End Sub)
        Jw.Answer("ライセンスキー入力", Sub(d)
                                          label4 = d.Controls.Find("Label4", True)(0).Text
                                          Jw.Click(d, "キャンセル")
                                      End Sub)
        Dim f As New Form1
        Handler(f, "Form1_Load")
        Assert.Equal("キーが異なります。", label4)
        Assert.True(f.IsDisposed)
        ' After the refusal, the licence file holds a single empty line.
        Assert.Equal({""}, IO.File.ReadAllLines(Hairetsu.sFilePathL))
    End Sub

    <Fact>
    Public Sub HatchOnTheExampleTracesTheChosenKind()
        Jw.Prepare("EXAMPLE.TXT")
        Jw.Answer("線色選択", Sub(d) Jw.Click(d, "O　K"))
        Jw.Answer("ハッチング設定", Sub(d) Jw.Click(d, "O　K"))
        Handler(New Form1, "Button1_Click")
        Dim out = Jw.Output()
        Assert.Equal({"lg0", "ly0", "lc1", "lt1"}, out.Skip(2).Take(4))
        Dim segs = Jw.Segments(out)
        ' With every dialog accepted at its defaults, the hatch must still produce segments.
        Assert.NotEmpty(segs)
        ' lc1 の壁（y 1000～1150）だけに 45°の線
        Assert.All(segs, Sub(h)
                             Assert.InRange(h(1), 999.999, 1150.001)
                             Assert.Equal(h(2) - h(0), h(3) - h(1), 6)
                         End Sub)
    End Sub

    <Fact>
    Public Sub FillOnTheExampleWritesTheColourAndTriangles()
        Jw.Prepare("EXAMPLE.TXT")
        Jw.Answer("線色選択", Sub(d)
                              ' Choosing item 2 in the colour list selects the 3000-long wall that
                              ' is 150 thick, so the fill must total 150 × 3000 = 450,000.
                              CType(d.Controls.Find("ComboBox1", True)(0), ComboBox).SelectedItem = 2
                              Jw.Click(d, "O　K")
                          End Sub)
        Jw.Answer("設定入力", Sub(d) Jw.Click(d, "O　K"))
        Handler(New Form1, "Button2_Click")
        Dim out = Jw.Output()
        ' The fill colour comes from WindowsAppJwwPlanCHK's ClrStr, not from this library's
        ' Hairetsu.
        Assert.Contains("lc10 " & WindowsAppJwwPlanCHK.Hairetsu.ClrStr, out)
        Assert.Equal(150.0 * 3000, Jw.SolidArea(out), 3)
    End Sub

    <Fact>
    Public Sub AngleOptionPairsATaperedWall()
        Jw.Prepare("TAPER.TXT")
        Jw.Answer("壁（床）厚が一定ではない場合", Sub(d)
                                                    CType(d.Controls.Find("NumericUpDown1", True)(0), NumericUpDown).Value = 5
                                                    Jw.Click(d, "O　K")
                                                End Sub)
        Jw.Answer("設定入力", Sub(d) Jw.Click(d, "O　K"))
        Dim f As New Form1
        ' CheckBox1 brings up the angle dialog, whose value of 5 lets the tapered wall pair.
        Check(f, "CheckBox1")
        Handler(f, "Button2_Click")
        ' An area above 4000 × 150 shows that the tapered wall, which is wider than 150 in places,
        ' was filled.
        Assert.True(Jw.SolidArea(Jw.Output()) > 4000 * 150)
    End Sub

    <Fact>
    Public Sub NestedOptionFillsTheRingOnly()
        Jw.Prepare("RING.TXT")
        Jw.Answer("注意", Sub(d) Jw.Click(d, "OK"))
        Jw.Answer("通知", Sub(d) Jw.Click(d, "OK"))
        Jw.Answer("設定入力", Sub(d) Jw.Click(d, "O　K"))
        Dim f As New Form1
        ' CheckBox2 asks for nested outlines, so the ring's hole is left unfilled: 12,000,000 −
        ' 9,990,000.
        Check(f, "CheckBox2")
        Handler(f, "Button2_Click")
        Assert.Equal(4000.0 * 3000 - 3700.0 * 2700, Jw.SolidArea(Jw.Output()), 3)
    End Sub

    <Fact>
    Public Sub ReadConditionsSetTheLimitsAndTheOutline()
        Jw.Prepare("WALL.TXT")
        Dim f As New Form1
        Handler(f, "Button4_Click")
        ' The conditions dialog is still open after the handler returns, so it is found among the
        ' open forms.
        Dim cond = Application.OpenForms.Cast(Of Form).Single(Function(d) d.Text = "読込条件")
        Jw.SetText(cond, "TextBox3", "100")
        Check(cond, "CheckBox1")
        Jw.Click(cond, "O　K")
        ' The dialog saves its fields line by line: the minimum width 100 third and the checked
        ' box as "1" fourth.
        Assert.Equal({"", "", "100", "1"}, IO.File.ReadAllLines(Hairetsu.sFilePathD))
        Jw.Answer("設定入力", Sub(d) Jw.Click(d, "O　K"))
        Handler(f, "Button2_Click")
        ' The fill run picks up the saved minimum width through the form's LineWork.
        Assert.Equal(100.0!, f.LineWork.MinWallWdth)
        ' AreaFlg = 1 で外形線（4辺）も書く
        Assert.Equal(4, Jw.Segments(Jw.Output()).Length)
    End Sub

End Class
