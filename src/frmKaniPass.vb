' ライセンス認証ダイアログ。試用期間は初回起動日から intFreeDay 日。
' パスワードの照合は作者の方式が手に入らないため、代わりに Check_Password がすべてのパスワードを拒否する（スタンドイン）。
Public Class frmKaniPass
    Private Sub frmKaniPass_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strFirstDay As String
        Dim intLeft As Integer

        ' Starts as unregistered, so closing the dialog any way other than Trial or a successful
        ' registration leaves -1.
        intUserComplet = -1
        '初回起動日を記録
        strFirstDay = GetSetting(strAppName, "Pass", "FirstDay", "")
        ' The first run stores today's date and later runs keep it, so the trial always counts
        ' from the first start.
        If strFirstDay.Length = 0 Then
            strFirstDay = Date.Today.ToString("yyyyMMdd")
            SaveSetting(strAppName, "Pass", "FirstDay", strFirstDay)
        End If
        ' Days left are intFreeDay minus the whole days since the first start: 14 free days with a
        ' first start 14 days ago gives 0, which ends the trial and disables the Trial button.
        intLeft = intFreeDay - (Date.Today - Date.ParseExact(strFirstDay, "yyyyMMdd", Nothing)).Days

        If intLeft > 0 Then
            lblMessage.Text = "試用期間はあと " + intLeft.ToString + " 日です。"
        Else
            lblMessage.Text = "試用期間は終了しました。パスワードを登録して下さい。"
            cmdTrial.Enabled = False
        End If
    End Sub

    Private Sub cmdRegist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegist.Click
        If Check_Password(txtPassword.Text) = False Then
            MessageBox.Show("パスワードが正しくありません。", "認証エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        intUserComplet = 1
        Me.Close()
    End Sub

    'スタンドイン: 作者のパスワード照合の代わりに、すべて拒否する
    Private Function Check_Password(ByVal strPassword As String) As Boolean
        Return False
    End Function

    Private Sub cmdTrial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTrial.Click
        ' 0 marks trial use for whatever code showed this dialog.
        intUserComplet = 0
        Me.Close()
    End Sub

    Private Sub cmdEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnd.Click
        Me.Close()
    End Sub

    Private Sub lnkMember_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkMember.LinkClicked
        Process.Start(strMemberHP)
    End Sub
End Class
