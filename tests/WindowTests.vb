Imports System.Globalization
Imports System.Threading

Public Class WindowTests

    ' A dropped file becomes the video; a folder is refused in DragEnter.
    <Fact>
    Public Sub DroppedFileBecomesTheVideoAndAFolderIsRefused()
        Dim folder As String = NewTempFolder()
        Dim video As String = Path.Combine(folder, "a.mp4")
        ' Only the path matters to the drop, so the file is left empty.
        File.WriteAllText(video, "")
        Using f As New frmMain
            ' Effect starts as None, so any other value afterwards was set by OnDragEnter.
            Dim fileDrop As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {video}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            CallPrivate(f, "OnDragEnter", fileDrop)
            Assert.Equal(DragDropEffects.Copy, fileDrop.Effect)
            ' The same event args, now with Copy, are passed on to OnDragDrop.
            CallPrivate(f, "OnDragDrop", fileDrop)
            Assert.Equal(video, Ctl(Of TextBox)(f, "txtSourceFilePath").Text)

            Dim folderDrop As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {folder}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            CallPrivate(f, "OnDragEnter", folderDrop)
            ' A folder path leaves Effect at None, so no drop would follow.
            Assert.Equal(DragDropEffects.None, folderDrop.Effect)
        End Using
        Directory.Delete(folder, True)
    End Sub

    ' The version dialog, under a Japanese UI culture whose satellite lookup reaches frmMain's
    ' resolve handler.
    <Fact>
    Public Sub VersionDialogShowsTheFileVersionAndEscCloses()
        ' The UI culture is kept here and restored in Finally, so the Japanese culture does not
        ' carry over past this test.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("ja-JP")
        ' A config beside the executable lets main.Show's Load find a file; it is deleted in
        ' Finally.
        WriteConfig(ConfigPath)
        Try
            Using main As New frmMain
                main.Show()
                Using f As New frmVersion
                    f.Show()
                    ' The expected caption is built from the assembly's file version rather than a
                    ' fixed string.
                    Dim version As String = FileVersionInfo.GetVersionInfo(GetType(frmMain).Assembly.Location).FileVersion
                    Assert.Equal("commein Ver. " & version, Ctl(Of Label)(f, "lblAppName").Text)
                    CallPrivate(f, "OnKeyDown", New KeyEventArgs(Keys.Escape))
                    ' Escape hides the dialog, so it is no longer visible.
                    Assert.False(f.Visible)
                End Using
            End Using
        Finally
            Thread.CurrentThread.CurrentUICulture = culture
            File.Delete(ConfigPath)
        End Try
    End Sub

    ' Ctrl+A in the log selects all of it.
    <Fact>
    Public Sub CtrlASelectsTheWholeLog()
        Using f As New frmMain
            Dim log As TextBox = Ctl(Of TextBox)(f, "txtLog")
            log.Text = "ffmpeg -y -i a.mp4"
            ' Control combined with A, sent straight to the log TextBox's own protected OnKeyDown.
            Dim keys As New KeyEventArgs(Windows.Forms.Keys.A Or Windows.Forms.Keys.Control)
            CallPrivate(log, "OnKeyDown", keys)
            Assert.Equal(log.Text.Length, log.SelectionLength)
            ' SuppressKeyPress keeps the A from also arriving as a typed character that would
            ' replace the selection.
            Assert.True(keys.SuppressKeyPress)
        End Using
    End Sub
End Class
