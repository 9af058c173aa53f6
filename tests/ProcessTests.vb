''' <summary>
''' Runs frmMain's private processStartWait directly, with shell commands in place of ffmpeg, after
''' creating the form's window handle. The first test pumps messages with DoEvents for up to 5 s
''' until the echoed output appears in txtLog, after the logged command line. The second sets bAbort
''' before starting, expects False back, then waits past the 2 s sleep to show that touch never ran.
''' </summary>
Public Class ProcessTests

    ' Start and Abort run ffmpeg through processStartWait.
    <Fact>
    Public Sub ProcessRunsToTheEndWithItsOutputInTheLog()
        Using f As New frmMain
            Dim unused As IntPtr = f.Handle
            Assert.True(CBool(CallPrivate(f, "processStartWait", "/bin/echo", "frame done")))
            Dim log As TextBox = Ctl(Of TextBox)(f, "txtLog")
            Dim until As Date = Now.AddSeconds(5)
            Do While Not log.Text.Contains("frame done" & vbCrLf) AndAlso Now < until
                Application.DoEvents()
            Loop
            Assert.StartsWith("/bin/echo frame done" & vbCrLf, log.Text)
            Assert.Contains(vbCrLf & "frame done" & vbCrLf, log.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AbortKillsTheRunningProcess()
        Dim folder As String = NewTempFolder()
        Dim marker As String = Path.Combine(folder, "marker")
        Using f As New frmMain
            Dim unused As IntPtr = f.Handle
            SetPrivate(f, "bAbort", True)
            Assert.False(CBool(CallPrivate(f, "processStartWait", "/bin/sh", "-c ""sleep 2; touch " & marker & """")))
        End Using
        Threading.Thread.Sleep(3000)
        Assert.False(File.Exists(marker))
        Directory.Delete(folder, True)
    End Sub
End Class
