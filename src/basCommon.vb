''' <summary>
''' Holds the program's shared state and helpers: licence fields, the ORCA connection settings, and
''' the single Npgsql connection, command and reader that queries go through. Get_Sys_ORCA2 loads
''' the settings from the VB registry store. Create_Connection_Npgsql2 turns them into a connection
''' string, and Execute_QueryNpgSQL leaves each query's rows in NpgsqlDataRdr for the caller to
''' read. The other members are stateless helpers: era dates, quantities, CSV export through a save
''' dialog, and an update check against the page at strUpdateURL.
''' </summary>
Module basCommon
    'かんたんパスワード認証
    Public intFreeDay As Integer
    Public strProductID1 As String = ""
    Public strProductID2 As String = ""
    Public intPassHoushiki As Integer
    Public strMemberHP As String = ""
    Public intUserComplet As Integer = -1      '-1:未登録 0:試用中 1:登録済
    Public intDedbugMode As Integer
    Public strStartUpCommand As String = ""

    'ORCA接続設定
    Public Const strAppName As String = "ORCA_Drug_Search"
    Public strORCAIPAddress As String = ""
    ''' <summary>
    ''' Create_Connection_Npgsql2 parses this with Integer.Parse, so an empty or non-numeric port
    ''' throws a FormatException there instead of giving a connection string.
    ''' </summary>
    Public strORCAPort As String = "5432"
    Public strORCADBName As String = ""
    Public strORCAUser As String = ""
    Public strORCAPassword As String = ""

    Public strNpgsqlConnection As String = ""
    ''' <summary>
    ''' NpgsqlConn and NpgsqlCmd must exist before Execute_QueryNpgSQL is called; the reader is
    ''' shared, so each new query closes the previous one.
    ''' </summary>
    Public NpgsqlConn As NpgsqlConnection
    Public NpgsqlCmd As NpgsqlCommand
    Public NpgsqlDataRdr As NpgsqlDataReader
    Public NpgsqlConnOpen As Boolean

    Public strUpdateURL As String = ""

    Public Function Get_CommandLine() As String
        ' Skips the executable path and rejoins the arguments with single spaces, so quotes around
        ' an argument that contains spaces are not kept.
        Return String.Join(" ", Environment.GetCommandLineArgs().Skip(1))
    End Function

    Public Function Get_AppPath() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Function Get_AppPath2() As String
        Return Get_AppPath()
    End Function

    'ORCA接続設定を読込
    Public Function Get_Sys_ORCA2() As Integer
        ' A missing key gives the stated default, so a first start gets an empty host, database,
        ' user and password with port 5432; the return value is always 0.
        strORCAIPAddress = GetSetting(strAppName, "ORCA", "IPAddress", "")
        strORCAPort = GetSetting(strAppName, "ORCA", "Port", "5432")
        strORCADBName = GetSetting(strAppName, "ORCA", "DBName", "")
        strORCAUser = GetSetting(strAppName, "ORCA", "User", "")
        strORCAPassword = GetSetting(strAppName, "ORCA", "Password", "")
        Return 0
    End Function

    Public Function Create_Connection_Npgsql2() As String
        Dim csb As New NpgsqlConnectionStringBuilder
        csb.Host = strORCAIPAddress
        csb.Port = Integer.Parse(strORCAPort)
        csb.Database = strORCADBName
        csb.Username = strORCAUser
        csb.Password = strORCAPassword
        Return csb.ConnectionString
    End Function

    Public Function Execute_QueryNpgSQL(ByVal strSQL As String, ByVal intMode As Integer) As Integer
        '前回のリーダーが開いていれば閉じる
        If Not NpgsqlDataRdr Is Nothing AndAlso Not NpgsqlDataRdr.IsClosed Then NpgsqlDataRdr.Close()
        NpgsqlCmd.Connection = NpgsqlConn
        NpgsqlCmd.CommandText = strSQL
        NpgsqlDataRdr = NpgsqlCmd.ExecuteReader()
        Return 0
    End Function

    Public Function Is_Numeric(ByVal strValue As String) As Boolean
        ' Matches one or more ASCII digits only, so an empty string, 3.5 and full-width digits all
        ' give False.
        Return System.Text.RegularExpressions.Regex.IsMatch(strValue, "^[0-9]+$")
    End Function

    'YYYYMMDD → 和暦(S45.01.02)
    Public Function Convert_ORCADate_Wareki2(ByVal strDate As String) As String
        ' The eras run newest first, so the first start that the input reaches is its era;
        ' fixed-width yyyyMMdd strings compare as text in the same order as the dates they hold.
        Dim strEra() As String = {"R", "H", "S", "T", "M"}
        Dim strStart() As String = {"20190501", "19890108", "19261225", "19120730", "18680908"}
        Dim i As Integer

        ' Input that is not eight characters long, or that comes before every era start, gives an
        ' empty string.
        If strDate.Length <> 8 Then Return ""
        For i = 0 To strStart.Length - 1
            If strDate >= strStart(i) Then
                ' The era year is the calendar year minus the era's start year plus one, in two
                ' digits: a 1970 input in S gives 1970 - 1926 + 1 = 45, so S45, and the month and
                ' day are copied unchanged.
                Return strEra(i) + (Integer.Parse(strDate.Substring(0, 4)) - Integer.Parse(strStart(i).Substring(0, 4)) + 1).ToString("00") + "." + strDate.Substring(4, 2) + "." + strDate.Substring(6, 2)
            End If
        Next i
        Return ""
    End Function

    '数量の末尾の0を除く(3.00000 → 3)
    Public Function Convert_Suryo(ByVal strSuryo As String) As String
        ' Val reads the leading number with a period as the decimal point, and Double.ToString
        ' drops the padding zeros, so 1.50000 becomes 1.5.
        Return Val(strSuryo).ToString
    End Function

    Public Function Save_FileName(ByVal strDefFile As String, ByVal strFolder As String, ByVal strFilter As String, ByVal strTitle As String) As String
        Using dlg As New SaveFileDialog
            dlg.FileName = strDefFile
            dlg.InitialDirectory = strFolder
            dlg.Filter = strFilter
            dlg.Title = strTitle
            ' Cancelling the dialog falls through to the empty-string return.
            If dlg.ShowDialog() = DialogResult.OK Then Return dlg.FileName
        End Using
        Return ""
    End Function

    Public Function DGV2CSV(ByVal dgv As DataGridView, ByVal strFileName As String) As Integer
        Dim lstLine As New List(Of String)
        Try
            ' Writes the header line first, then one line per grid row using each cell's displayed
            ' text; any failure, including the file write, returns -1 instead of throwing.
            lstLine.Add(String.Join(",", dgv.Columns.Cast(Of DataGridViewColumn).Select(Function(c) CSV_Field(c.HeaderText))))
            For Each r As DataGridViewRow In dgv.Rows
                lstLine.Add(String.Join(",", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CSV_Field(c.FormattedValue.ToString))))
            Next
            System.IO.File.WriteAllLines(strFileName, lstLine, System.Text.Encoding.GetEncoding("shift_jis"))
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Private Function CSV_Field(ByVal strValue As String) As String
        ' Every field is quoted and any quote inside it is doubled, so a"b becomes "a""b" and
        ' commas stay inside the field.
        Return """" + strValue.Replace("""", """""") + """"
    End Function

    'strUpdateURLのページにある最新バージョンと比べる
    Public Function Auto_Update() As Integer
        Dim strPage As String
        Dim verNew As New Version(0, 0)
        Try
            Using wc As New System.Net.WebClient
                wc.Encoding = System.Text.Encoding.UTF8
                ' If the download fails, a message is shown and the method returns -1 before
                ' parsing anything.
                strPage = wc.DownloadString(strUpdateURL)
            End Using
        Catch ex As Exception
            MessageBox.Show("バージョン情報を取得できません。" + vbCrLf + ex.Message, "バージョンアップ確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return -1
        End Try
        ' Collects every dotted number of two to four parts on the page and keeps the largest; a
        ' lone number such as 5432 has no dot and is ignored.
        For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(strPage, "\d+(\.\d+){1,3}")
            Dim ver As New Version(m.Value)
            If ver > verNew Then verNew = ver
        Next
        If verNew > My.Application.Info.Version Then
            If MessageBox.Show("新しいバージョン " + verNew.ToString + " があります。" + vbCrLf + "ダウンロードページを開きますか？", "バージョンアップ確認", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                Process.Start(strUpdateURL)
            End If
            ' Returns 1 whether or not the user chose to open the page.
            Return 1
        End If
        MessageBox.Show("最新のバージョンです。", "バージョンアップ確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return 0
    End Function
End Module
