Imports Npgsql
Public Class frmMain
    Private Sub cmdEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnd.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Exports the result grid to a CSV file that the user names in a save dialog. The default name
    ''' is built from the current time, and its "hh" field is a 12-hour hour with no AM/PM marker.
    ''' Any exception is caught and dropped without a message.
    ''' </summary>
    Private Sub cmdOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOut.Click
        Dim intRtn As Integer
        Dim strFileName As String
        Dim strDefFile As String
        Try
            ' An empty result grid makes the button do nothing, with no message.
            If dgvData.Rows.Count > 0 Then
                strDefFile = " 長期投与検索-" + Date.Now.ToString("yyyyMMdd-hhmmss") + ".csv"
                strFileName = Save_FileName(strDefFile, Get_AppPath2(), "CSVファイル(*.csv)|*.csv|すべてのファイル(*.*)|*.*", "保存ファイル名")

                ' An empty name from Save_FileName skips the export, which is how a cancelled
                ' dialog ends up here.
                If strFileName.Length > 0 Then
                    intRtn = DGV2CSV(Me.dgvData, strFileName)
                    ' The branches here treat a return of 0 from DGV2CSV as success and any other
                    ' value as failure.
                    If intRtn = 0 Then
                        MessageBox.Show(strFileName + "に保存しました。", "保存完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("保存できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the long-term prescription search. It builds five SELECTs that differ only in the slot
    ''' suffix 1 to 5 of srycd, srysuryo and srykaisu. Each one joins the drug master, the account
    ''' main table, the patient number table and the patient info table, and each carries the same
    ''' filters. The five are joined with UNION ALL and sorted, passed to Set_Data to fill dgvData,
    ''' and then the comments for the current row are loaded.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Dim intRtn As Integer
        Dim strSQL As String
        Dim strSQL1 As String
        Dim strSQL2 As String
        Dim strSQL3 As String
        Dim strSQL4 As String
        Dim strSQL5 As String
        Dim strWhere As String = ""
        Dim strWhere2 As String = ""
        Dim strOrder As String = ""
        Dim strSDay1 As String
        Dim strSDay2 As String
        Dim strSCnt As String = "30"

        ' This validation must come first because Integer.Parse below throws on non-numeric text.
        If Is_Numeric(txtSCount.Text) = False Then
            MessageBox.Show("投与日数は、数字で指定して下さい。", "指定エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' This assumes the picker text starts with "yyyy/MM". The first seven characters with the
        ' slash removed give a six-digit "yyyyMM", the same form as sryym.
        strSDay1 = Me.txtSDay1.Text.Substring(0, 7).Replace("/", "")
        strSDay2 = Me.txtSDay2.Text.Substring(0, 7).Replace("/", "")

        ' One is subtracted so that the strict ">" in the SQL means "at least". For example,
        ' entering 30 gives 29, so Day_n > 29 matches days with 30 or more.
        strSCnt = (Integer.Parse(txtSCount.Text) - 1).ToString

        ' Slot 1 of each tbl_sryact row. DISTINCT removes duplicates only within this SELECT,
        ' because UNION ALL later keeps rows repeated across slots.
        strSQL1 = "SELECT DISTINCT ptnum,tbl_ptinf.ptid,tbl_ptinf.kananame,tbl_ptinf.name,tbl_ptinf.sex,tbl_ptinf.birthday,tbl_sryact.sryka,tbl_sryact.ptid, tbl_sryact.sryym, tbl_sryact.srykbn,tbl_sryact.zainum, tbl_sryact.srycd1 AS DCode , tbl_tensu.name AS Dname, tbl_sryact.srysuryo1 AS DSURYO, tbl_tensu.taniname AS Dtani, tbl_sryact.srykaisu1 AS DKAISU,Day_1,Day_2,Day_3,Day_4,Day_5,Day_6,Day_7,Day_8,Day_9,Day_10,Day_11,Day_12,Day_13,Day_14,Day_15,Day_16,Day_17,Day_18,Day_19,Day_20,Day_21,Day_22,Day_23,Day_24,Day_25,Day_26,Day_27,Day_28,Day_29,Day_30,Day_31  FROM tbl_sryact INNER JOIN tbl_tensu ON tbl_sryact.srycd1 = tbl_tensu.srycd INNER JOIN tbl_sryacct_main ON  tbl_sryact.ptid=tbl_sryacct_main.ptid and tbl_sryact.zainum=tbl_sryacct_main.zainum INNER JOIN tbl_ptnum on tbl_sryact.ptid=tbl_ptnum.ptid INNER JOIN tbl_ptinf ON tbl_sryact.ptid=tbl_ptinf.ptid"
        strSQL2 = "SELECT DISTINCT ptnum,tbl_ptinf.ptid,tbl_ptinf.kananame,tbl_ptinf.name,tbl_ptinf.sex,tbl_ptinf.birthday,tbl_sryact.sryka,tbl_sryact.ptid, tbl_sryact.sryym, tbl_sryact.srykbn,tbl_sryact.zainum, tbl_sryact.srycd2 AS DCode , tbl_tensu.name AS Dname, tbl_sryact.srysuryo2 AS DSURYO, tbl_tensu.taniname AS Dtani, tbl_sryact.srykaisu2 AS DKAISU,Day_1,Day_2,Day_3,Day_4,Day_5,Day_6,Day_7,Day_8,Day_9,Day_10,Day_11,Day_12,Day_13,Day_14,Day_15,Day_16,Day_17,Day_18,Day_19,Day_20,Day_21,Day_22,Day_23,Day_24,Day_25,Day_26,Day_27,Day_28,Day_29,Day_30,Day_31  FROM tbl_sryact INNER JOIN tbl_tensu ON tbl_sryact.srycd2 = tbl_tensu.srycd INNER JOIN tbl_sryacct_main ON  tbl_sryact.ptid=tbl_sryacct_main.ptid and tbl_sryact.zainum=tbl_sryacct_main.zainum INNER JOIN tbl_ptnum on tbl_sryact.ptid=tbl_ptnum.ptid INNER JOIN tbl_ptinf ON tbl_sryact.ptid=tbl_ptinf.ptid"
        strSQL3 = "SELECT DISTINCT ptnum,tbl_ptinf.ptid,tbl_ptinf.kananame,tbl_ptinf.name,tbl_ptinf.sex,tbl_ptinf.birthday,tbl_sryact.sryka,tbl_sryact.ptid, tbl_sryact.sryym, tbl_sryact.srykbn,tbl_sryact.zainum, tbl_sryact.srycd3 AS DCode , tbl_tensu.name AS Dname, tbl_sryact.srysuryo3 AS DSURYO, tbl_tensu.taniname AS Dtani, tbl_sryact.srykaisu3 AS DKAISU,Day_1,Day_2,Day_3,Day_4,Day_5,Day_6,Day_7,Day_8,Day_9,Day_10,Day_11,Day_12,Day_13,Day_14,Day_15,Day_16,Day_17,Day_18,Day_19,Day_20,Day_21,Day_22,Day_23,Day_24,Day_25,Day_26,Day_27,Day_28,Day_29,Day_30,Day_31  FROM tbl_sryact INNER JOIN tbl_tensu ON tbl_sryact.srycd3 = tbl_tensu.srycd INNER JOIN tbl_sryacct_main ON  tbl_sryact.ptid=tbl_sryacct_main.ptid and tbl_sryact.zainum=tbl_sryacct_main.zainum INNER JOIN tbl_ptnum on tbl_sryact.ptid=tbl_ptnum.ptid INNER JOIN tbl_ptinf ON tbl_sryact.ptid=tbl_ptinf.ptid"
        strSQL4 = "SELECT DISTINCT ptnum,tbl_ptinf.ptid,tbl_ptinf.kananame,tbl_ptinf.name,tbl_ptinf.sex,tbl_ptinf.birthday,tbl_sryact.sryka,tbl_sryact.ptid, tbl_sryact.sryym, tbl_sryact.srykbn,tbl_sryact.zainum, tbl_sryact.srycd4 AS DCode , tbl_tensu.name AS Dname, tbl_sryact.srysuryo4 AS DSURYO, tbl_tensu.taniname AS Dtani, tbl_sryact.srykaisu4 AS DKAISU,Day_1,Day_2,Day_3,Day_4,Day_5,Day_6,Day_7,Day_8,Day_9,Day_10,Day_11,Day_12,Day_13,Day_14,Day_15,Day_16,Day_17,Day_18,Day_19,Day_20,Day_21,Day_22,Day_23,Day_24,Day_25,Day_26,Day_27,Day_28,Day_29,Day_30,Day_31  FROM tbl_sryact INNER JOIN tbl_tensu ON tbl_sryact.srycd4 = tbl_tensu.srycd INNER JOIN tbl_sryacct_main ON  tbl_sryact.ptid=tbl_sryacct_main.ptid and tbl_sryact.zainum=tbl_sryacct_main.zainum INNER JOIN tbl_ptnum on tbl_sryact.ptid=tbl_ptnum.ptid INNER JOIN tbl_ptinf ON tbl_sryact.ptid=tbl_ptinf.ptid"
        strSQL5 = "SELECT DISTINCT ptnum,tbl_ptinf.ptid,tbl_ptinf.kananame,tbl_ptinf.name,tbl_ptinf.sex,tbl_ptinf.birthday,tbl_sryact.sryka,tbl_sryact.ptid, tbl_sryact.sryym, tbl_sryact.srykbn,tbl_sryact.zainum, tbl_sryact.srycd5 AS DCode , tbl_tensu.name AS Dname, tbl_sryact.srysuryo5 AS DSURYO, tbl_tensu.taniname AS Dtani, tbl_sryact.srykaisu5 AS DKAISU,Day_1,Day_2,Day_3,Day_4,Day_5,Day_6,Day_7,Day_8,Day_9,Day_10,Day_11,Day_12,Day_13,Day_14,Day_15,Day_16,Day_17,Day_18,Day_19,Day_20,Day_21,Day_22,Day_23,Day_24,Day_25,Day_26,Day_27,Day_28,Day_29,Day_30,Day_31  FROM tbl_sryact INNER JOIN tbl_tensu ON tbl_sryact.srycd5 = tbl_tensu.srycd INNER JOIN tbl_sryacct_main ON  tbl_sryact.ptid=tbl_sryacct_main.ptid and tbl_sryact.zainum=tbl_sryacct_main.zainum INNER JOIN tbl_ptnum on tbl_sryact.ptid=tbl_ptnum.ptid INNER JOIN tbl_ptinf ON tbl_sryact.ptid=tbl_ptinf.ptid"

        ' sryym is compared as text. This gives the right month range only because both bounds and
        ' the column are fixed-width six-digit "yyyyMM" strings. Only rows with srykbn '21' are
        ' searched.
        strWhere = " Where tbl_sryact.srykbn='21' AND tbl_sryact.sryym Between '" + strSDay1 + "' And '" + strSDay2 + "'"

        ' The template uses ">x" as a placeholder for the threshold. A row passes when any of its
        ' 31 day columns exceeds it.
        strWhere2 = " AND (Day_1>x or Day_2>x or Day_3>x or Day_4>x or Day_5>x or Day_6>x or Day_7>x or Day_8>x or Day_9>x or Day_10>x or Day_11>x or Day_12>x or Day_13>x or Day_14>x or Day_15>x or Day_16>x or Day_17>x or Day_18>x or Day_19>x or Day_20>x or Day_21>x or Day_22>x or Day_23>x or Day_24>x or Day_25>x or Day_26>x or Day_27>x or Day_28>x or Day_29>x or Day_30>x or Day_31>x)"
        ' None of the column names contains ">x", so only the 31 placeholders are replaced.
        strWhere2 = strWhere2.Replace(">x", ">" + strSCnt)

        strSQL1 = strSQL1 + strWhere + strWhere2      '用法1
        strSQL2 = strSQL2 + strWhere + strWhere2      '用法2
        strSQL3 = strSQL3 + strWhere + strWhere2      '用法3
        strSQL4 = strSQL4 + strWhere + strWhere2      '用法4
        strSQL5 = strSQL5 + strWhere + strWhere2      '用法5

        ' The ORDER BY applies to the whole union and resolves kananame, sryym and zainum through
        ' the column names of the first SELECT.
        strSQL = strSQL1 + " UNION ALL " + strSQL2 + " UNION ALL " + strSQL3 + " UNION ALL " + strSQL4 + " UNION ALL " + strSQL5
        strOrder = " ORDER BY kananame,sryym,zainum"

        ' The return value of Set_Data is not checked. Set_Data reports its own errors in a
        ' message box.
        intRtn = Set_Data(strSQL + strOrder)

        ' Comments are loaded only when the search found rows, because Set_Data_Comment reads the
        ' current row of dgvData.
        If dgvData.Rows.Count > 0 Then
            intRtn = Set_Data_Comment()
        End If


    End Sub

    ''' <summary>
    ''' Refreshes the comment grid for the newly selected result row. The refresh happens only when
    ''' the grid holds more than one row. The single-row case is covered by the call at the end of
    ''' cmdSearch_Click.
    ''' </summary>
    Private Sub dgvData_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvData.SelectionChanged
        Dim intRtn As Integer

        If dgvData.Rows.Count > 1 Then
            intRtn = Set_Data_Comment()
        End If

    End Sub

    ''' <summary>
    ''' Startup sequence. It runs the password dialog and then reads the command line, where a
    ''' "Debug55" token sets intUserComplet and intDedbugMode to 1 and is removed. Next it acts on
    ''' intUserComplet: -1 ends the program and 0 adds a trial marker to the title. After that it
    ''' loads settings, builds both grids, asks for connection settings when none exist, and opens
    ''' the shared PostgreSQL connection. Any failure shows a message, but the form still opens.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intRtn As Integer
        Dim strCommandLine As String
        Dim frmCustomers As frmKaniPass
        Dim blnDebugMode As Boolean
        Dim strErr As String

        Try
            'かんたんパスワード認証 
            intFreeDay = 14
            ' These shared values are set before frmKaniPass is shown, so the dialog can read
            ' them.
            strProductID1 = "WR5"
            strProductID2 = "UO"
            intPassHoushiki = 1

            strMemberHP = "http://www.vendor.example/pass/member_orca_drug_search.htm"

            ' The dialog is modal and is disposed right away. intUserComplet is read only after
            ' the dialog has closed.
            frmCustomers = New frmKaniPass
            frmCustomers.ShowInTaskbar = False
            frmCustomers.ShowDialog(Me)
            frmCustomers.Dispose()

            '認証処理終了
            strCommandLine = Get_CommandLine()
            ' The token may appear anywhere in the command line. Whatever text remains after it is
            ' removed is kept in strStartUpCommand.
            blnDebugMode = (strCommandLine.Length > 0 AndAlso strCommandLine.IndexOf("Debug55") >= 0)
            If blnDebugMode = True Then
                intUserComplet = 1 : intDedbugMode = 1
                strCommandLine = strCommandLine.Replace("Debug55", "").Trim
            End If
            strStartUpCommand = strCommandLine
            '未登録なら終了
            If intUserComplet = -1 Then End
            '試用中ならタイトルに表示
            If intUserComplet = 0 Then Me.Text = Me.Text + " - 試用中"


            ' Get_Sys_ORCA2 must run before the strORCAIPAddress check below, because that check
            ' depends on the settings it loads.
            intRtn = Get_Sys()
            intRtn = Set_Grid()
            intRtn = Set_Grid2()
            intRtn = Get_Sys_ORCA2()

            ' The manual menu item is enabled only when manual.pdf exists in the folder returned
            ' by Get_AppPath().
            Me.mnuHelpManual.Enabled = System.IO.File.Exists(Get_AppPath() + "\manual.pdf")


            '初回起動の場合
            If strORCAIPAddress.Length = 0 Then
                MessageBox.Show("ORCAの接続設定を行って下さい。", "初回起動", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Uses the default form instance on the first run, so the connection string built
                ' next reflects whatever settings the dialog saved.
                frmORCASetting2_2.ShowDialog(Me)
            End If

            ' The connection string is created only after the optional setup dialog, so first-run
            ' settings take effect at once.
            strNpgsqlConnection = Create_Connection_Npgsql2()

            ' NpgsqlConn and NpgsqlCmd are shared objects. They are opened once here, and nothing
            ' in this form closes them.
            NpgsqlConn = New Npgsql.NpgsqlConnection(strNpgsqlConnection)
            NpgsqlCmd = New Npgsql.NpgsqlCommand()
            NpgsqlConn.Open()


            ' Both month bounds default to today, so a search run without changes covers only the
            ' current month.
            txtSDay1.Value = Date.Today
            txtSDay2.Value = Date.Today

        Catch ex As Exception
            strErr = ex.Message
            ' A connection failure is recognised by a fragment of the exception text and clears
            ' NpgsqlConnOpen. Any other error shows its raw message.
            If strErr.IndexOf("接続の確立に失敗") > 0 Then
                MessageBox.Show("ORCAに接続できません。", "ORCA接続エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                NpgsqlConnOpen = False
            Else
                MessageBox.Show(strErr, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
    End Sub

    Private Sub mnuFileEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileEnd.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the about box modally and disposes it after it closes.
    ''' </summary>
    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim dlgAbout As New frmAbout2

        dlgAbout.ShowInTaskbar = False
        dlgAbout.ShowDialog(Me)
        dlgAbout.Dispose()

    End Sub

    ''' <summary>
    ''' Opens the manual with the program associated with PDF files, using Get_AppPath2() as the
    ''' folder.
    ''' </summary>
    Private Sub mnuHelpManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpManual.Click
        System.Diagnostics.Process.Start(Get_AppPath2() + "\manual.pdf")
    End Sub

    ''' <summary>
    ''' strUpdateURL is assigned before Auto_Update is called, so the update routine sees the
    ''' address set here.
    ''' </summary>
    Private Sub mnuHelpVerUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpVerUp.Click
        Dim intRtn As Integer = 0

        strUpdateURL = "http://www.vendor.example/update/ORCA_Drug_Search.html"
        intRtn = Auto_Update()
    End Sub

    ''' <summary>
    ''' Shows the options dialog modally and disposes it after it closes.
    ''' </summary>
    Private Sub mnuToolOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolOption.Click
        Dim dlgOption As New frmOption

        dlgOption.ShowInTaskbar = False
        dlgOption.ShowDialog(Me)
        dlgOption.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the connection settings dialog modally and disposes it after it closes. Settings
    ''' changed here do not rebuild the already opened NpgsqlConn.
    ''' </summary>
    Private Sub mnuToolORCA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolORCA.Click
        Dim dlgORCASetting As New frmORCASetting2_2

        dlgORCASetting.ShowInTaskbar = False
        dlgORCASetting.ShowDialog(Me)
        dlgORCASetting.Dispose()
    End Sub

    ''' <summary>
    ''' Fills dgvData from the search SQL. It clears the grid, then runs the query through
    ''' Execute_QueryNpgSQL and reads the results from the shared NpgsqlDataRdr. For each row it
    ''' writes 11 cells by position, which must match the column order built in Set_Grid. The result
    ''' count is shown in GroupBox2's title. The function returns 0 after a normal pass. On an
    ''' exception it shows the message and returns the last assigned value.
    ''' </summary>
    Private Function Set_Data(ByVal strSQL As String) As Integer
        Dim intRtn As Integer = 0
        Dim intRows As Integer = 0
        Dim intCnt As Integer = 0
        Dim i As Integer
        Dim strSCnt As String
        Dim strKaisu As String = ""
        Dim j As Integer

        Dim strValue As String
        Dim strSryDay As String
        Dim strDayValue As String

        strSryDay = ""
        strKaisu = ""
        strValue = ""
        strDayValue = ""
        Try
            Cursor.Current = Cursors.WaitCursor

            ' This is recomputed the same way as in cmdSearch_Click, so the date chosen below uses
            ' the same threshold as the SQL filter.
            strSCnt = (Integer.Parse(txtSCount.Text) - 1).ToString

            With dgvData
                .Visible = False

                'グリッドをクリア
                If .Rows.Count > 0 Then
                    ' The loop bound is fixed when the loop starts, and each pass removes row 0,
                    ' so all rows present at the start are removed.
                    For i = 1 To .Rows.Count
                        .Rows.RemoveAt(0)
                    Next i
                End If
                .Visible = True
            End With

            'レセプトヘッダー取得
            intRtn = Execute_QueryNpgSQL(strSQL, 1)
            ' When the reader is missing or has no rows, the grid stays empty and the title shows
            ' 0 results.
            If Not NpgsqlDataRdr Is Nothing AndAlso NpgsqlDataRdr.HasRows Then
                ' intRows starts at -1 so that the first Rows.Add lands at index 0, and it then
                ' tracks the newest row.
                intRows = -1 : intCnt = 0
                With Me.dgvData
                    .Visible = False
                    Do While NpgsqlDataRdr.Read()
                        intRows = intRows + 1
                        .Rows.Add()
                        .Rows(intRows).Cells(0).Value = NpgsqlDataRdr("ptnum").ToString.Trim
                        .Rows(intRows).Cells(1).Value = NpgsqlDataRdr("name").ToString.Trim
                        .Rows(intRows).Cells(2).Value = NpgsqlDataRdr("kananame").ToString.Trim
                        strValue = "男"
                        ' Only a sex value of "2" gives 女. Anything else, including an empty
                        ' value, gives 男.
                        If NpgsqlDataRdr("sex").ToString = "2" Then
                            strValue = "女"
                        End If
                        .Rows(intRows).Cells(3).Value = strValue

                        .Rows(intRows).Cells(4).Value = Convert_ORCADate_Wareki2(NpgsqlDataRdr("birthday").ToString.Trim)

                        strDayValue = ""
                        ' Finds the first day of the month whose count exceeds the threshold. For
                        ' example, with threshold 29, Day_1 = 0 and Day_2 = 30, it stops at j = 2,
                        ' gives "yyyy/MM/2", and records 30 as the count.
                        j = 1
                        Do
                            strValue = "Day_" + j.ToString
                            ' Val turns an empty or non-numeric value into 0, so such days never
                            ' match.
                            If Val(NpgsqlDataRdr(strValue).ToString.Trim) > Val(strSCnt) Then
                                strSryDay = NpgsqlDataRdr("sryym").ToString.Trim
                                strKaisu = NpgsqlDataRdr(strValue).ToString.Trim
                                ' sryym "yyyyMM" is split into year and month. The day is not
                                ' zero-padded, but Set_Data_Comment reads only the year and month,
                                ' at offsets 0 and 5.
                                strDayValue = strSryDay.Substring(0, 4) + "/" + strSryDay.Substring(4, 2) + "/" + j.ToString
                                Exit Do
                            End If
                            j = j + 1
                        Loop Until j > 31

                        ' When no day matches, this cell stays empty.
                        .Rows(intRows).Cells(5).Value = strDayValue

                        .Rows(intRows).Cells(6).Value = NpgsqlDataRdr("dcode").ToString.Trim
                        .Rows(intRows).Cells(7).Value = NpgsqlDataRdr("dname").ToString.Trim

                        .Rows(intRows).Cells(8).Value = Convert_Suryo(NpgsqlDataRdr("dsuryo").ToString.Trim)
                        .Rows(intRows).Cells(9).Value = strKaisu
                        ' The ptid in column 10 is the key that Set_Data_Comment uses to look up
                        ' comments.
                        .Rows(intRows).Cells(10).Value = NpgsqlDataRdr("ptid").ToString.Trim

                        intCnt = intCnt + 1
                        ' DoEvents lets the window repaint and handle input while rows are being
                        ' added.
                        Application.DoEvents()
                    Loop
                    .Visible = True
                End With
                NpgsqlDataRdr.Close()
            End If
            ' intCnt equals the number of rows read, so the title shows the result count.
            GroupBox2.Text = "検索結果  " + intCnt.ToString + "件"
            intRtn = 0

        Catch ex As Exception
            Me.dgvData.Visible = True
            Cursor.Current = Cursors.Default
            MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Cursor.Current = Cursors.Default
        Return intRtn
    End Function

    ''' <summary>
    ''' Fills dgvData2 with patient comments. It follows the same clear, query and read pattern as
    ''' Set_Data, but writes two cells per row: a date and the inputcoment text. The count is shown
    ''' in GroupBox3's title.
    ''' </summary>
    Private Function Set_Data2(ByVal strSQL As String) As Integer
        Dim intRtn As Integer = 0
        Dim intRows As Integer = 0
        Dim intCnt As Integer = 0
        Dim i As Integer
        Dim strSCnt As String
        Dim j As Integer

        Dim strValue As String
        Dim strSryDay As String
        Dim strDayValue As String

        strSryDay = ""
        strValue = ""
        strDayValue = ""
        Try
            Cursor.Current = Cursors.WaitCursor

            strSCnt = (Integer.Parse(txtSCount.Text) - 1).ToString

            With dgvData2
                .Visible = False

                'グリッドをクリア
                If .Rows.Count > 0 Then
                    For i = 1 To .Rows.Count
                        .Rows.RemoveAt(0)
                    Next i
                End If
                .Visible = True
            End With

            'コメント取得
            intRtn = Execute_QueryNpgSQL(strSQL, 1)
            If Not NpgsqlDataRdr Is Nothing AndAlso NpgsqlDataRdr.HasRows Then
                intRows = -1 : intCnt = 0
                With Me.dgvData2
                    .Visible = False
                    Do While NpgsqlDataRdr.Read()
                        intRows = intRows + 1
                        .Rows.Add()

                        strDayValue = ""
                        j = 1
                        Do
                            strValue = "Day_" + j.ToString
                            ' This is a string comparison, not a numeric one. An empty value or
                            ' "0" does not match, while "1" or any other text that sorts after "0"
                            ' does. The first such day becomes the row's date.
                            If NpgsqlDataRdr(strValue).ToString.Trim > "0" Then
                                strSryDay = NpgsqlDataRdr("sryym").ToString.Trim
                                strDayValue = strSryDay.Substring(0, 4) + "/" + strSryDay.Substring(4, 2) + "/" + j.ToString
                                Exit Do
                            End If
                            j = j + 1
                        Loop Until j > 31

                        .Rows(intRows).Cells(0).Value = strDayValue

                        ' Column 1 of Set_Grid2 holds the comment text from tbl_ptcom.
                        .Rows(intRows).Cells(1).Value = NpgsqlDataRdr("inputcoment").ToString.Trim

                        intCnt = intCnt + 1
                        Application.DoEvents()
                    Loop
                    .Visible = True
                End With
                NpgsqlDataRdr.Close()
            End If
            GroupBox3.Text = "個人コメント  " + intCnt.ToString + "件"
            intRtn = 0

        Catch ex As Exception
            Me.dgvData2.Visible = True
            Cursor.Current = Cursors.Default
            MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Cursor.Current = Cursors.Default
        Return intRtn
    End Function

    ''' <summary>
    ''' Loads the comments for the current dgvData row. It reads ptid from column 10 and the date
    ''' from column 5 ("yyyy/MM/d"), rebuilds "yyyyMM", and passes a tbl_sryacct_main and tbl_ptcom
    ''' join to Set_Data2. Errors are dropped. Because there is no Return statement, the function
    ''' always returns 0.
    ''' </summary>
    Private Function Set_Data_Comment() As Integer
        Dim intRows As Integer
        Dim intRtn As Integer
        Dim strPtid As String = ""
        Dim strSryym As String
        Dim strSQL As String = ""
        Dim strFrom As String
        Dim strOrder As String = ""
        Dim strWhere2 As String = ""

        Try
            With Me.dgvData
                ' CurrentCellAddress.Y is -1 when there is no current cell. The Rows(-1) access
                ' then throws, and the Catch below absorbs it, so no comments are loaded.
                intRows = .CurrentCellAddress.Y
                strPtid = .Rows(intRows).Cells(10).Value
                strSryym = .Rows(intRows).Cells(5).Value
            End With
            ' Offsets 0 to 3 give the year and offsets 5 to 6 give the month. For example,
            ' "yyyy/MM/2" becomes "yyyyMM". An empty column 5 throws here, and the Catch absorbs
            ' it.
            strSryym = strSryym.Substring(0, 4) + strSryym.Substring(5, 2)

            strSQL = "select tbl_ptcom.inputcoment,tbl_sryacct_main.*"
            strFrom = " FROM tbl_sryacct_main INNER JOIN tbl_ptcom ON tbl_sryacct_main.ptid= tbl_ptcom.ptid and tbl_sryacct_main.zainum= tbl_ptcom.zainum"
            ' ptid is inserted without quotes, as a number, while sryym is quoted as text to match
            ' the stored "yyyyMM" string.
            strWhere2 = " where tbl_ptcom.ptid=" + strPtid + " AND sryym='" + strSryym + "'"
            ' strOrder is empty, so comments appear in the order the database returns them.
            intRtn = Set_Data2(strSQL + strFrom + strWhere2 + strOrder)

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds the 11 columns of dgvData once, at startup. Set_Data writes cells and
    ''' Set_Data_Comment reads them by index, so any reordering here must be matched in both.
    ''' Calling this again would add a second set of columns. The function returns 0 on success and
    ''' -1 after showing an error.
    ''' </summary>
    Private Function Set_Grid() As Integer
        Dim intRtn As Integer = 0

        Cursor.Current = Cursors.WaitCursor

        Try
            With Me.dgvData

                .Visible = False

                '行ヘッダーを作成
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                ' カラム追加
                .Columns.Add("column1", "患者番号")
                .Columns(0).HeaderText = "患者番号"
                .Columns(0).Width = 80
                .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns.Add("column2", "氏名")
                .Columns(1).HeaderText = "氏名"
                .Columns(1).Width = 120
                .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns.Add("column3", "フリガナ")
                .Columns(2).HeaderText = "フリガナ"
                .Columns(2).Width = 120
                .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns.Add("column4", "性別")
                .Columns(3).HeaderText = "性"
                .Columns(3).Width = 30
                .Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns.Add("column5", "生年月日")
                .Columns(4).HeaderText = "生年月日"
                .Columns(4).Width = 90
                .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                .Columns.Add("column6", "診療日")
                .Columns(5).HeaderText = "診療日"
                .Columns(5).Width = 90
                .Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                .Columns.Add("column7", "レセ電コード")
                .Columns(6).HeaderText = "レセ電コード"
                .Columns(6).Width = 100
                .Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

                .Columns.Add("column8", "薬品名")
                .Columns(7).HeaderText = "薬品名"
                .Columns(7).Width = 240
                .Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

                .Columns.Add("column9", "数量")
                .Columns(8).HeaderText = "数量"
                .Columns(8).Width = 60
                .Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                .Columns.Add("column10", "回数")
                .Columns(9).HeaderText = "回数"
                .Columns(9).Width = 60
                .Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                ' Column 10 holds ptid, which Set_Data_Comment reads to query comments.
                .Columns.Add("column11", "ptid")
                .Columns(10).HeaderText = "ptid"
                .Columns(10).Width = 70
                .Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                ' Freezing column 1 also freezes column 0, so the patient number and name stay in
                ' view during horizontal scrolling.
                .Columns(1).Frozen = True
                .Columns(1).DividerWidth = 1

            End With

            ' ソートを無効に設定
            For Each c As DataGridViewColumn In dgvData.Columns
                ' With sorting disabled, rows keep the SQL ORDER BY sequence and the headers do
                ' not re-sort the grid on click.
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            ' With full-row selection, clicking any cell selects the whole row, which raises
            ' SelectionChanged and refreshes the comments.
            dgvData.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            dgvData.Visible = True
            intRtn = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            intRtn = -1
        End Try

        Return intRtn

    End Function

    ''' <summary>
    ''' Builds the two columns of dgvData2, where Set_Data2 writes the date to index 0 and the
    ''' comment to index 1. It returns 0 on success and -1 after showing an error.
    ''' </summary>
    Private Function Set_Grid2() As Integer
        Dim intRtn As Integer = 0

        Cursor.Current = Cursors.WaitCursor

        Try
            With Me.dgvData2

                .Visible = False

                '行ヘッダーを作成
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                ' カラム追加
                .Columns.Add("column1", "入力日")
                .Columns(0).HeaderText = "入力日"
                .Columns(0).Width = 90
                .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns.Add("column2", "コメント")
                .Columns(1).HeaderText = "コメント"
                .Columns(1).Width = 620
                .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            End With

            ' ソートを無効に設定
            For Each c As DataGridViewColumn In dgvData2.Columns
                ' Sorting is disabled so comments keep the order in which Set_Data2 adds them.
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            dgvData2.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            dgvData2.Visible = True
            intRtn = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            intRtn = -1
        End Try

        Return intRtn

    End Function

End Class
