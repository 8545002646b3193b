''' <summary>
''' Edits the ORCA connection settings: the boxes start from the shared fields, and OK writes them
''' to the registry section ORCA, trimming every value except the password. It then reloads the
''' shared fields through Get_Sys_ORCA2, so the next connection uses what was saved. Cancel closes
''' without saving anything.
''' </summary>
Public Class frmORCASetting2_2
    Private Sub frmORCASetting2_2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtIPAddress.Text = strORCAIPAddress
        txtPort.Text = strORCAPort
        txtDBName.Text = strORCADBName
        txtUser.Text = strORCAUser
        txtPassword.Text = strORCAPassword
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        SaveSetting(strAppName, "ORCA", "IPAddress", txtIPAddress.Text.Trim)
        SaveSetting(strAppName, "ORCA", "Port", txtPort.Text.Trim)
        SaveSetting(strAppName, "ORCA", "DBName", txtDBName.Text.Trim)
        SaveSetting(strAppName, "ORCA", "User", txtUser.Text.Trim)
        SaveSetting(strAppName, "ORCA", "Password", txtPassword.Text)
        Get_Sys_ORCA2()
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
