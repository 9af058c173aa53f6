''' <summary>
''' About box that shows the running executable's file version next to the app name on load, closes
''' on OK or Escape, and opens a web page through clsCommon.openWebBrowser when the link is clicked.
''' </summary>
Public Class frmVersion
    Public fMain As frmMain

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close() 'ﾌｫｰﾑを閉じる。プロセスはまだ残ってる
        Return
    End Sub

    Private Sub frmVersion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' FileVersion comes from the version resource of the file on disk at the assembly's
        ' location.
        Dim fvi As System.Diagnostics.FileVersionInfo = _
            System.Diagnostics.FileVersionInfo.GetVersionInfo( _
                System.Reflection.Assembly.GetExecutingAssembly().Location)
        lblAppName.Text = "commein Ver. " & fvi.FileVersion
    End Sub

    Private Sub llHomePage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llHomePage.LinkClicked
        clsCommon.openWebBrowser("http://homepage.example/commein/")
    End Sub

    Private Sub frmVersion_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
End Class
