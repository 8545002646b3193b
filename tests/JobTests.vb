Public Class JobTests
    <Fact>
    Public Sub FirstStart_TrialThenSettingsThenConnects_AndEnds()
        ' With no saved settings, a start shows the licence dialog, a first-start notice and then
        ' the settings dialog, answered by Trial, OK and the filled form in that order.
        Reset()
        Dim title As String = "", closed As Boolean
        Dim seen = StartMain(Sub(f)
                                 title = f.Text
                                 Assert.Equal(Data.ConnectionState.Open, NpgsqlConn.State)
                                 Assert.Equal(11, f.dgvData.Columns.Count)
                                 Assert.Equal("入力日", f.dgvData2.Columns(0).HeaderText)
                                 Assert.Equal(Date.Today, f.txtSDay1.Value.Date)
                                 Assert.Equal("30", f.txtSCount.Text)
                                 AddHandler f.FormClosed, Sub() closed = True
                                 f.mnuFileEnd.PerformClick()
                             End Sub,
                             OK, Fill("cmdOK", "txtIPAddress", "127.0.0.1", "txtDBName", "orca", "txtUser", "orca", "txtPassword", "orca"))
        Assert.Equal("ユーザー登録|", seen(0))
        Assert.Equal("初回起動|ORCAの接続設定を行って下さい。", seen(1))
        Assert.EndsWith(" - 試用中", title)
        Assert.True(closed)
        ' The values typed into the settings dialog persist in the registry after the program
        ' ends.
        Assert.Equal("orca", GetSetting(strAppName, "ORCA", "DBName"))
    End Sub

    <Fact>
    Public Sub Licence_PasswordsRefused_AndTrialOverEndsTheProgram()
        Reset()
        ' A first day 14 days back with 14 free days leaves 0 days, so the trial is over.
        SaveSetting(strAppName, "Pass", "FirstDay", Date.Today.AddDays(-14).ToString("yyyyMMdd"))
        intFreeDay = 14
        Dim message As String = "", trialEnabled As Boolean = True
        Dim seen = Run(Sub() Call New frmKaniPass().ShowDialog(),
                       Sub(f)
                           message = Find(Of Label)(f, "lblMessage").Text
                           trialEnabled = Find(Of Button)(f, Trial).Enabled
                           Fill("cmdRegist", "txtPassword", "ABCD-1234")(f)
                           Fill("cmdRegist", "txtPassword", "")(f)
                           f.Close()
                       End Sub, OK, OK)
        Assert.Contains("試用期間は終了しました", message)
        Assert.False(trialEnabled)
        ' seen(0) is the licence dialog itself; each refused password adds one error box, which is
        ' answered with OK.
        Assert.Equal({"認証エラー|パスワードが正しくありません。", "認証エラー|パスワードが正しくありません。"}, seen.Skip(1))
        ' Closing the form directly keeps the -1 that its load step set.
        Assert.Equal(-1, intUserComplet)
    End Sub

    <Fact>
    Public Sub Settings_MenuShowsSavedValues_AndAChangeIsThereAfterARestart()
        ' Port 5432 reaches the server, while port 1 in the next test makes the connection fail.
        SaveConnection("5432")
        Dim shown As String = ""
        StartMain(Sub(f) f.mnuToolORCA.PerformClick(),
                  Sub(d)
                      shown = Find(Of TextBox)(d, "txtIPAddress").Text + " " + Find(Of TextBox)(d, "txtDBName").Text
                      ' Saving localhost here must show up when a second start reopens the dialog.
                      Fill("cmdOK", "txtIPAddress", "localhost")(d)
                  End Sub)
        Assert.Equal("127.0.0.1 orca", shown)
        StartMain(Sub(f) f.mnuToolORCA.PerformClick(), Sub(d)
                                                        shown = Find(Of TextBox)(d, "txtIPAddress").Text
                                                        d.Close()
                                                    End Sub)
        Assert.Equal("localhost", shown)
    End Sub

    <Fact>
    Public Sub Start_ServerNotReached_GivesAMessageAndTheWindowOpens()
        SaveConnection("1")
        Dim visible As Boolean
        ' The error box is seen(1), after the licence dialog, and the window still opens with its
        ' grid columns.
        Dim seen = StartMain(Sub(f) visible = f.Visible AndAlso f.dgvData.Columns.Count = 11, OK)
        Assert.StartsWith("エラー|", seen(1))
        Assert.True(visible)
    End Sub

    ''' <summary>
    ''' Sets a fixed two-week date range and the days threshold, then searches; the validation test
    ''' varies only the days text.
    ''' </summary>
    Private Sub Search(ByVal f As frmMain, ByVal strDays As String)
        f.txtSDay1.Value = New Date(2026, 11, 20)
        f.txtSDay2.Value = New Date(2026, 12, 3)
        f.txtSCount.Text = strDays
        f.cmdSearch.PerformClick()
    End Sub

    Private Function Rows(ByVal dgv As DataGridView) As List(Of String)
        ' Joins each row's raw cell values, not their formatted text, with commas so rows can be
        ' compared directly.
        Return dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList()
    End Function

    <Fact>
    Public Sub Search_ListsLongPrescriptions_AndTheSelectedPatientsComments()
        SaveConnection("5432")
        Dim found As New List(Of String), comments As New List(Of String), counts As New List(Of String)
        StartMain(Sub(f)
                      ' A one-day range finds nothing, which gives the zero count before the real
                      ' search.
                      f.txtSDay1.Value = New Date(2026, 1, 1)
                      f.txtSDay2.Value = New Date(2026, 1, 1)
                      f.cmdSearch.PerformClick()
                      counts.Add(f.GroupBox2.Text)
                      Search(f, "30")
                      found = Rows(f.dgvData)
                      counts.Add(f.GroupBox2.Text)
                      comments.AddRange(Rows(f.dgvData2))
                      ' Moving the current cell to the second row replaces the comment grid with
                      ' that patient's comments.
                      f.dgvData.CurrentCell = f.dgvData.Rows(1).Cells(0)
                      comments.AddRange(Rows(f.dgvData2))
                      counts.Add(f.GroupBox3.Text)
                      ' A smaller days threshold lists more prescriptions: 4 rows, against 3 at
                      ' 30.
                      Search(f, "14")
                      counts.Add(f.GroupBox2.Text)
                  End Sub)
        Assert.Equal({"00002,佐藤 花子,サトウ ハナコ,女,H01.01.08,2026/12/1,620000002,ロキソプロフェン錠６０ｍｇ,1.5,60,2",
                      "00001,山田 太郎,ヤマダ タロウ,男,S45.01.02,2026/11/5,620000001,アムロジピン錠５ｍｇ,1,30,1",
                      "00001,山田 太郎,ヤマダ タロウ,男,S45.01.02,2026/11/5,620000003,ファモチジン錠２０ｍｇ,2,30,1"}, found)
        Assert.Equal({"2026/12/1,胃の不調あり", "2026/11/5,血圧 安定", "2026/11/10,次回 採血予定"}, comments)
        Assert.Equal({"検索結果  0件", "検索結果  3件", "個人コメント  2件", "検索結果  4件"}, counts)
    End Sub

    <Fact>
    Public Sub Search_DaysNotANumber_GivesTheMessageAndSearchesNothing()
        SaveConnection("5432")
        Dim counts As New List(Of Integer)
        Dim seen = StartMain(Sub(f)
                                 ' Empty text, a decimal and full-width digits are each refused
                                 ' with a message and leave the grid empty.
                                 For Each strDays In {"", "3.5", "３０"}
                                     Search(f, strDays)
                                     counts.Add(f.dgvData.Rows.Count)
                                 Next
                             End Sub, OK, OK, OK)
        Assert.Equal(Enumerable.Repeat("指定エラー|投与日数は、数字で指定して下さい。", 3), seen.Skip(1))
        Assert.Equal({0, 0, 0}, counts)
    End Sub

    <Fact>
    Public Sub CsvOut_WritesTheResultsToTheChosenFile()
        SaveConnection("5432")
        Dim seen = StartMain(Sub(f)
                                 Search(f, "30")
                                 f.cmdOut.PerformClick()
                             End Sub, Sub(d) d.AcceptButton.PerformClick(), OK)
        Assert.Equal("保存ファイル名|", seen(1))
        ' The path sits between the title separator and the fixed saved-to suffix.
        Dim strFile As String = seen(2).Substring(seen(2).IndexOf("|") + 1).Replace("に保存しました。", "")
        Dim lines = IO.File.ReadAllLines(strFile, Text.Encoding.GetEncoding("shift_jis"))
        IO.File.Delete(strFile)
        Assert.StartsWith("保存完了|", seen(2))
        ' A header line plus the three rows from the 30-day search.
        Assert.Equal(4, lines.Length)
        Assert.StartsWith("""患者番号"",""氏名"",""フリガナ"",""性""", lines(0))
        Assert.StartsWith("""00002"",""佐藤 花子""", lines(1))
    End Sub

    <Fact>
    Public Sub HelpAbout_ShowsTitleAndVersion_AndTheManualIsThere()
        SaveConnection("5432")
        Dim about As String = "", manual As Boolean
        StartMain(Sub(f)
                      manual = f.mnuHelpManual.Enabled
                      f.mnuHelpAbout.PerformClick()
                  End Sub,
                  Sub(d)
                      about = Find(Of Label)(d, "lblTitle").Text + " " + Find(Of Label)(d, "lblVersion").Text
                      Find(Of Button)(d, "cmdOK").PerformClick()
                  End Sub)
        Assert.Equal("ORCA長期投与患者検索 バージョン 1.0.0.0", about)
        Assert.True(manual)
    End Sub

    <Fact>
    Public Sub HelpVersionUp_ComparesThePagesVersionWithTheProgram()
        SaveConnection("5432")
        ' Port 0 lets the system pick a free port, which is read from LocalEndpoint only after the
        ' server thread has started the listener, hence the pause.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Dim strPage As String = IO.Path.GetTempFileName()
        Call New Threading.Thread(Sub() UpdateServer.Serve(listener, strPage)) With {.IsBackground = True}.Start()
        Threading.Thread.Sleep(500)
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" + CType(listener.LocalEndpoint, Net.IPEndPoint).Port.ToString)
        Dim seen As New List(Of String)
        For Each strVersion In {"1.1.0", "1.0.0"}
            IO.File.WriteAllText(strPage, "<p>最新バージョン: " + strVersion + "</p>")
            ' Answering No keeps the download page from opening.
            seen.AddRange(StartMain(Sub(f) f.mnuHelpVerUp.PerformClick(), Sub(d) d.DialogResult = DialogResult.No).Skip(1))
        Next
        ' With the listener stopped, the third check cannot download the page and reports the
        ' failure.
        listener.Stop()
        seen.AddRange(StartMain(Sub(f) f.mnuHelpVerUp.PerformClick(), OK).Skip(1))
        IO.File.Delete(strPage)
        Assert.StartsWith("バージョンアップ確認|新しいバージョン 1.1.0 があります。", seen(0))
        Assert.Equal("バージョンアップ確認|最新のバージョンです。", seen(1))
        Assert.StartsWith("バージョンアップ確認|バージョン情報を取得できません。", seen(2))
    End Sub
End Class
