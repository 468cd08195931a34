''' <summary>
''' Main window of the wall and column decoration tool. Its load handler gates startup on the three
''' stored text files, and its two action buttons run the same line-pairing pass before writing
''' either hatching or a solid fill.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' MyForm, MyForm2 and MyForm3 are separate instances. They are distinct from the default
    ''' instances Form2 and Form3 that are used elsewhere in this class.
    ''' </summary>
    Public MyForm As New WindowsAppJwwPlanCHK.Form1
    Public MyForm2 As New WindowsAppJwwPlanCHK.Form2
    Public MyForm3 As New WindowsAppJwwPlanCHK.Form3
    Public MyTextWork As New WindowsAppJwwPlanCHK.TextWork
    Public LineWork As New WindowsAppJwwPlanCHK.LineWork   'ラインワーク
    Private frmDialog4 As New Form4
    Private frmDialog5 As New Form5
    ''' <summary>
    ''' Set only by the fill button and passed to LineWork before every ParaLineMake call there. The
    ''' hatch button never changes it.
    ''' </summary>
    Private Ireko As Boolean
    'キャンセルクリック
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        'フォームを閉じます 
        Me.Close()
    End Sub

    'フォームロード
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'txtファイル読込
        sArrayL = System.IO.File.ReadAllLines(sFilePathL, System.Text.Encoding.Default)
        ' Keeps just the first line of the file. An empty file still leaves one element, so index
        ' 0 can be read without a bounds error.
        ReDim Preserve sArrayL(0)
        Dim Starts As Boolean = False
        ' If the first line equals LsncKey, the whole date and dialog check is skipped.
        If sArrayL(0) = LsncKey Then
            Starts = True
        Else
            ' Allowed number of days since the stored date. Only a difference strictly greater
            ' than 28 triggers the dialogs.
            Dim sv As Single = 28
            Dim a As Integer = 0
            Dim sArraybk(2) As String
            ' IntputDate always returns exactly three strings, so the three-slot buffer is filled
            ' without overflow.
            For Each s As String In IntputDate()
                sArraybk(a) = s
                a += 1
            Next
            Dim b As Integer
            ' Each string is compared with a number through implicit conversion. A zero in any
            ' part forces 1000 days, which is over the limit.
            If sArraybk(0) = 0 Or sArraybk(1) = 0 Or sArraybk(2) = 0 Then
                b = 1000
            ElseIf sArraybk(0) = 1 And sArraybk(1) = 1 And sArraybk(2) = 1 Then
                b = 0
                Dim str As String = "壁や柱の領域を脚色する外部変形です。" & vbCrLf & "ハッチングと塗り潰しを選択できます。" & vbCrLf & "最初に対象の壁厚と柱寸法を入力します。"
                MessageBox.Show(str, "操作方法")
            Else
                Dim rd As New Date(sArraybk(0), sArraybk(1), sArraybk(2))
                ' Whole days from the stored date to today. For example, a stored date 10 days
                ' back gives 10, which stays under 28 and leads to OutputDate.
                b = CInt((Today - rd).TotalDays)
            End If
            If b > sv Then
                frmDialog4.ShowDialog()
                ' JdgFlg 1 from the first dialog clears the shared arrays and closes the form.
                ' Value 2 opens key entry, and any other value also clears and closes.
                If frmDialog4.JdgFlg = 1 Then
                    Purge()
                    Me.Close()
                    Exit Sub
                ElseIf frmDialog4.JdgFlg = 2 Then
                    frmDialog5.ShowDialog()
                    If frmDialog5.JdgFlg = 1 Then
                        ' Starts is already False on this path. It is reset here before the key
                        ' check decides whether startup may go on.
                        Starts = False
                        If frmDialog5.TextBox1.Text = LsncKey Then  'ライセンスキー確認
                            MessageBox.Show("ライセンスが登録されました。", "認証完了")
                            Starts = True
                            ' ファイル書込(上書き）
                            ReDim sArrayL(0)
                            sArrayL(0) = LsncKey
                            ' A matching license key is saved as the only line of the file, so
                            ' later loads pass the check at the top.
                            System.IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)
                        ElseIf frmDialog5.TextBox1.Text = AdimnKey Then  'アドミンキー確認
                            ' The admin key does not save a key. It rewrites the three files
                            ' through OutputDate instead.
                            OutputDate()
                            Starts = True
                        End If
                        ' Runs only when the first entry matched neither key. It reopens the
                        ' dialog with a warning until a key matches or the dialog returns JdgFlg
                        ' 0.
                        Do While Starts = False
                            frmDialog5.Label4.Text = "キーが異なります。"
                            frmDialog5.TextBox1.Text = ""
                            frmDialog5.Label4.BackColor = Color.Yellow
                            frmDialog5.ShowDialog()
                            If frmDialog5.TextBox1.Text = LsncKey Then  'ライセンスキー確認
                                MessageBox.Show("ライセンスが登録されました。", "認証完了")
                                ' ファイル書込(上書き）
                                ReDim sArrayL(0)
                                sArrayL(0) = frmDialog5.TextBox1.Text
                                System.IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)
                                Starts = True
                                Exit Do
                            ElseIf frmDialog5.TextBox1.Text = AdimnKey Then  'アドミンキー確認
                                OutputDate()
                                Starts = True
                                Exit Do
                            Else
                                ' Each wrong entry overwrites the license file with a blank line.
                                ' The next IntputDate call then sees an empty first line and
                                ' returns zeros.
                                ReDim sArrayL(0)
                                sArrayL(0) = ""
                                System.IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)
                                If frmDialog5.JdgFlg = 0 Then
                                    Exit Do
                                End If
                            End If
                        Loop
                    End If
                Else
                    Purge()
                    Me.Close()
                    Exit Sub
                End If
                ' Reached when key entry was dismissed or never matched. The form closes without
                ' starting.
                If Starts = False Then
                    Purge()
                    Me.Close()
                    Exit Sub
                End If
            Else
                ' Within the allowed days, the three files are rewritten with today's date and new
                ' random digits.
                OutputDate()
            End If
        End If
        CheckBox1.Checked = False
        CheckBox2.Checked = False
    End Sub

    '塗り潰し
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' A zero global means unset, so the fallback limits are 300 for wall width, 3000 for
        ' column width and 50 for minimum wall width. The hatch button applies the same defaults.
        If MaxWallWdth = 0 Then
            LineWork.MaxWallWdth = 300
        Else
            LineWork.MaxWallWdth = MaxWallWdth
        End If
        If MaxClmnWdth = 0 Then
            LineWork.MaxColumnWidth = 3000
        Else
            LineWork.MaxColumnWidth = MaxClmnWdth
        End If
        If MinWallWdth = 0 Then
            LineWork.MinWallWdth = 50
        Else
            LineWork.MinWallWdth = MinWallWdth
        End If
        Dim i As Integer
        Dim bflg As Boolean
        Dim htptCount As Integer
        Dim wkCount As Integer
        Dim Angls As Single
        ' With the box checked, the angle comes from the Form2 default instance. Cancelling leaves
        ' bflg False, so nothing further runs.
        If CheckBox1.Checked Then
            Form2.ShowDialog()
            If Form2.Cancelflg = 0 Then
                Angls = Form2.Angl
                bflg = True
            End If
        Else
            Angls = 0
            bflg = True
        End If
        If CheckBox2.Checked Then
            Ireko = True
            ' Ireko is only stored here and handed to LineWork before each ParaLineMake call
            ' below.
            Dim str As String = "入れ子は１領域まで作成できます。" & vbCrLf & _
                                "作成に時間を要する場合があります。"
            MessageBox.Show(str, "注意")
        Else
            Ireko = False
        End If
        If bflg Then
            ' Text input is read once before the line passes start.
            MyTextWork.TextIn(False, False, False, False, False)
            wkCount = 0
            ' Runs indices 1–9 and then 101–109. The code treats htptCount as set by each call and
            ' counts how many indices produced at least one result.
            For i = 1 To 9
                LineWork.Ireko = Ireko
                LineWork.ParaLineMake(i, True, Angls, htptCount)
                If htptCount > 0 Then
                    wkCount = wkCount + 1
                End If
            Next i
            For i = 101 To 109
                LineWork.Ireko = Ireko
                LineWork.ParaLineMake(i, True, Angls, htptCount)
                If htptCount > 0 Then
                    wkCount = wkCount + 1
                End If
            Next i
            ' When more than one index produced results, MyForm is shown first. If it is not
            ' cancelled, ParaLineMake runs again with index 0 before the output dialog. With one
            ' or none, the output dialog opens directly.
            If wkCount > 1 Then
                MyForm.ShowDialog()
                If MyForm.Cancelflg = 0 Then
                    LineWork.Ireko = Ireko
                    LineWork.ParaLineMake(0, True, Angls, htptCount)
                    MyForm3.ShowDialog()
                    If MyForm3.Cancelflg = 0 Then
                        MyTextWork.AreaFlg = AreaFlg
                        ' Argument 2 selects the fill output. The hatch button passes 1.
                        MyTextWork.HtchSolidOut(2)
                    End If
                    ' The form closes after the output dialog whether or not it was cancelled.
                    Me.Close()
                    Exit Sub
                Else
                    Me.Close()
                    Exit Sub
                End If
            Else
                MyForm3.ShowDialog()
                If MyForm3.Cancelflg = 0 Then
                    MyTextWork.AreaFlg = AreaFlg
                    MyTextWork.HtchSolidOut(2)
                End If
                Me.Close()
            End If
        End If
    End Sub

    'ハッチング
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If MaxWallWdth = 0 Then
            LineWork.MaxWallWdth = 300
        Else
            LineWork.MaxWallWdth = MaxWallWdth
        End If
        If MaxClmnWdth = 0 Then
            LineWork.MaxColumnWidth = 3000
        Else
            LineWork.MaxColumnWidth = MaxClmnWdth
        End If
        If MinWallWdth = 0 Then
            LineWork.MinWallWdth = 50
        Else
            LineWork.MinWallWdth = MinWallWdth
        End If
        Dim i As Integer
        Dim bflg As Boolean
        Dim htptCount As Integer
        Dim wkCount As Integer
        Dim Angls As Single
        ' Same angle choice as the fill button. A cancelled Form2 skips all processing.
        If CheckBox1.Checked Then
            Form2.ShowDialog()
            If Form2.Cancelflg = 0 Then
                Angls = Form2.Angl
                bflg = True
            End If
        Else
            Angls = 0
            bflg = True
        End If
        If bflg Then
            MyTextWork.TextIn(False, False, False, False, False)
            wkCount = 0
            ' Same two index ranges as the fill button, without setting Ireko.
            For i = 1 To 9
                LineWork.ParaLineMake(i, True, Angls, htptCount)
                If htptCount > 0 Then
                    wkCount = wkCount + 1
                End If
            Next i
            For i = 101 To 109
                LineWork.ParaLineMake(i, True, Angls, htptCount)
                If htptCount > 0 Then
                    wkCount = wkCount + 1
                End If
            Next i
            If wkCount > 1 Then
                MyForm.ShowDialog()
                If MyForm.Cancelflg = 0 Then
                    ' Index 0 is processed only after MyForm returns Cancelflg 0.
                    LineWork.ParaLineMake(0, True, Angls, htptCount)
                    MyForm2.ShowDialog()
                    ' HatchMake is called after MyForm2 closes, before its Cancelflg is checked.
                    LineWork.HatchMake()
                    If MyForm2.Cancelflg = 0 Then
                        MyTextWork.AreaFlg = AreaFlg
                        MyTextWork.HtchSolidOut(1)
                    End If
                    Me.Close()
                    Exit Sub
                Else
                    Me.Close()
                    Exit Sub
                End If
            Else
                MyForm2.ShowDialog()
                ' Single-index path: MyForm2 appears without the MyForm step, then HatchMake and
                ' the hatch output follow.
                LineWork.HatchMake()
                If MyForm2.Cancelflg = 0 Then
                    MyTextWork.AreaFlg = AreaFlg
                    MyTextWork.HtchSolidOut(1)
                End If
                Me.Close()
            End If
        End If
    End Sub


    '読込条件
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' フォームを表示する。
        Form3.Show()
    End Sub

    'テキストファイルから日付取得
    Private Function IntputDate() As String()
        ' Always three slots, read by the load handler as year, month and day.
        Dim returnLine As String() = New String(2) {}
        Dim ckdate0 As Integer = 0
        Dim ckdate1 As Integer = 0
        Dim ckdate2 As Integer = 0
        'txtファイル読込
        sArrayL = System.IO.File.ReadAllLines(sFilePathL, System.Text.Encoding.Default)
        ReDim Preserve sArrayL(0)
        ' A blank first line yields three zeros, which the load handler treats as expired.
        If sArrayL(0) = "" Then
            returnLine(0) = 0
            returnLine(1) = 0
            returnLine(2) = 0
        ElseIf Strings.Right(Strings.Left(sArrayL(0), 3), 1) = 1 Then
            ckdate0 = 1
        Else
            ' Single characters at fixed positions of the first line are joined into year, month
            ' and day text.
            Dim a As String = Strings.Right(Strings.Left(sArrayL(0), 3), 1)
            Dim b As String = Strings.Right(Strings.Left(sArrayL(0), 18), 1)
            Dim c As String = Strings.Right(Strings.Left(sArrayL(0), 42), 1)
            Dim d As String = Strings.Right(Strings.Left(sArrayL(0), 53), 1)
            Dim e As String = Strings.Right(Strings.Left(sArrayL(0), 9), 1)
            Dim f As String = Strings.Right(Strings.Left(sArrayL(0), 25), 1)
            Dim g As String = Strings.Right(Strings.Left(sArrayL(0), 38), 1)
            Dim h As String = Strings.Right(Strings.Left(sArrayL(0), 63), 1)
            Dim year As String
            ' If the picked characters fall outside the expected leading digits, the year, month
            ' and day each fall back to a fixed value, so the result can always be built into a
            ' date.
            If a = "2" And (b = "1" Or b = "0") Then
                year = a & b & c & d
            Else
                year = "2002"
            End If
            Dim month As String
            If e = "0" Or e = "1" Then
                month = e & f
            Else
                month = "02"
            End If
            Dim day As String
            If g = "0" Or g = "1" Or g = "2" Or g = "3" Then
                day = g & h
            Else
                day = "02"
            End If
            returnLine(0) = year
            returnLine(1) = month
            returnLine(2) = day
        End If
        ' The second and third files are read the same way. A character at a fixed position must
        ' equal a given number to set its flag.
        sArrayF = System.IO.File.ReadAllLines(sFilePathF, System.Text.Encoding.Default)
        ReDim Preserve sArrayF(0)
        If sArrayF(0) = "" Then
            ckdate1 = 0
        ElseIf Strings.Right(Strings.Left(sArrayF(0), 5), 1) = 5 Then
            ckdate1 = 1
        End If

        sArrayI = System.IO.File.ReadAllLines(sFilePathI, System.Text.Encoding.Default)
        ReDim Preserve sArrayI(0)
        If sArrayI(0) = "" Then
            ckdate2 = 0
        ElseIf Strings.Right(Strings.Left(sArrayI(0), 7), 1) = 7 Then
            ckdate2 = 1
        End If
        ' The 1,1,1 result is returned only when all three flags are set. It overrides any date
        ' parsed above.
        If ckdate0 = 1 And ckdate1 = 1 And ckdate2 = 1 Then
            returnLine(0) = 1
            returnLine(1) = 1
            returnLine(2) = 1
        End If
        Return returnLine
    End Function

    '日付出力
    Private Sub OutputDate()
        ' Characters are taken from Today's text form, so their positions depend on the current
        ' culture's date format.
        Dim T As Date = Today
        Dim a As String = Strings.Left(T, 1)
        Dim b As String = Strings.Right(Strings.Left(T, 2), 1)
        Dim c As String = Strings.Right(Strings.Left(T, 3), 1)
        Dim d As String = Strings.Right(Strings.Left(T, 4), 1)
        Dim e As String = Strings.Right(Strings.Left(T, 6), 1)
        Dim f As String = Strings.Right(Strings.Left(T, 7), 1)
        Dim g As String = Strings.Right(Strings.Left(T, 9), 1)
        Dim h As String = Strings.Right(Strings.Left(T, 10), 1)
        ReDim sArrayL(0)
        ' The date characters are interleaved at fixed places into a constant digit string,
        ' written as the only line of the file.
        sArrayL(0) = "32" & a & "46580" & e & "02153457" & b & "600417" & f & "763565863173" & _
                    g & "214" & c & "8058414566" & d & "714358629" & h & _
                    "58943858021751434198703341465073821468058560351432"
        System.IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)

        ' Eight random digits are placed into both the second and third files, in a different
        ' order in each.
        Dim rnd As New System.Random()
        Dim rv0 As String = CStr(rnd.Next(0, 10))
        Dim rv1 As String = CStr(rnd.Next(0, 10))
        Dim rv2 As String = CStr(rnd.Next(0, 10))
        Dim rv3 As String = CStr(rnd.Next(0, 10))
        Dim rv4 As String = CStr(rnd.Next(0, 10))
        Dim rv5 As String = CStr(rnd.Next(0, 10))
        Dim rv6 As String = CStr(rnd.Next(0, 10))
        Dim rv7 As String = CStr(rnd.Next(0, 10))
        ReDim sArrayF(0)
        sArrayF(0) = "5358" & rv0 & "35410582055802" & rv1 & "2721300485704739" & rv2 & "2096384295623408610" & rv3 & "39005725603" & rv4 & "396" & rv5 & "931723918480502348" & rv6 & "0257123985" & rv7 & "418951924656623479"
        System.IO.File.WriteAllLines(sFilePathF, sArrayF, System.Text.Encoding.Default)

        ReDim sArrayI(0)
        sArrayI(0) = "755206" & rv3 & "91057234552" & rv7 & "02058634576123757203985" & rv2 & "107520399" & rv1 & "020150670245" & rv6 & "1289927123048505" & rv0 & "0410567" & rv4 & "92507621274567236" & rv7 & "094157902342"
        System.IO.File.WriteAllLines(sFilePathI, sArrayI, System.Text.Encoding.Default)
    End Sub

    '初期化
    Private Sub InitializeDate()
        ' Writes the same three-line layout as OutputDate, but uses fixed digits where OutputDate
        ' places date characters, plus random digits.
        Dim rnd As New System.Random()
        Dim Ltrs As String
        Dim Ltm0 As String = CStr(1)
        Dim Ltm1 As String = CStr(0)
        Dim Ltm2 As String = CStr(2)
        Dim Ltd0 As String = CStr(1)
        Dim Ltd1 As String = CStr(0)
        Dim Ltd2 As String = CStr(5)
        Dim Ltd3 As String = CStr(0)
        Dim Ltd4 As String = CStr(1)
        Dim Ltd5 As String = CStr(1)
        Dim RdVal(0 To 7) As String
        Dim vt As String
        RdVal(0) = CStr(rnd.Next(0, 10))
        RdVal(1) = CStr(rnd.Next(0, 10))
        ' This slot is fixed rather than random. It lands in the same place in both the second and
        ' third files.
        RdVal(2) = CStr(1)
        RdVal(3) = CStr(rnd.Next(0, 10))
        RdVal(4) = CStr(rnd.Next(0, 10))
        RdVal(5) = CStr(rnd.Next(0, 10))
        RdVal(6) = CStr(rnd.Next(0, 10))
        Ltrs = "32" & Ltm0 & "46580" & Ltd1 & "02153457" & Ltm1 & "600417" & Ltd2 & "763565863173" & Ltd3 & "214" & Ltm2 & "8058414566" & Ltd0 & "714358629" & Ltd4 & "58943858021751434198703341465073821468058560351432"
        ReDim sArrayL(0)
        sArrayL(0) = Ltrs
        System.IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)
        vt = "5358" & Ltd5 & "35410582055802" & RdVal(0) & "2721300485704739" & RdVal(1) & "2096384295623408610" & RdVal(2) & "39005725603" & RdVal(3) & "396" & RdVal(4) & "931723918480502348" & RdVal(5) & "0257123985" & RdVal(6) & "418951924656623479"
        ReDim sArrayF(0)
        sArrayF(0) = vt
        System.IO.File.WriteAllLines(sFilePathF, sArrayF, System.Text.Encoding.Default)
        vt = "755206" & RdVal(2) & "91057234552" & RdVal(6) & "02058634576123757203985" & RdVal(1) & "107520399" & RdVal(0) & "020150670245" & RdVal(5) & "1289927123048505" & Ltd5 & "0410567" & RdVal(3) & "92507621274567236" & RdVal(6) & "094157902342"
        ReDim sArrayI(0)
        sArrayI(0) = vt
        System.IO.File.WriteAllLines(sFilePathI, sArrayI, System.Text.Encoding.Default)
    End Sub

    ' 配列のクリア
    Private Sub Purge()
        ' Shrinks the four shared arrays to one element each, dropping loaded contents before the
        ' form closes.
        ReDim sArrayD(0)
        ReDim sArrayL(0)
        ReDim sArrayF(0)
        ReDim sArrayI(0)
    End Sub

End Class
