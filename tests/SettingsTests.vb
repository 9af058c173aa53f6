Imports System.Threading
Imports System.Xml

Public Class SettingsTests

    ' Load fills clsCommon and the controls from the file; Close writes the
    ' controls back through clsCommon into the file and keeps the previous file as a backup.
    <Fact>
    Public Sub SettingsRoundTripThroughLoadAndClose()
        ' The config beside the executable holds the required attributes, a work folder, an empty
        ' VIDEO_BIT_RATE and a part count of 300.
        WriteConfig(ConfigPath, "WORK_FOLDER=""/tmp/work""", "VIDEO_BIT_RATE=""""", "part_comment_count=""300""")
        Try
            Using f As New frmMain
                ' another copy keeps the load lock past Load's 10 s wait: Load still reads the file
                Dim held As New ManualResetEventSlim, done As New ManualResetEventSlim
                ' The mutex is acquired and released on this thread because a Mutex must be
                ' released by the thread that owns it; held is set only once the mutex is owned.
                Dim other As New Thread(Sub()
                                            Using mu As New Mutex(False, "commein akpg")
                                                mu.WaitOne()
                                                held.Set()
                                                done.Wait()
                                                mu.ReleaseMutex()
                                            End Using
                                        End Sub)
                other.Start()
                ' Waiting on held makes sure the mutex is already owned before Show runs Load.
                held.Wait()
                Try
                    f.Show()
                Finally
                    ' done is set in Finally, so the other thread releases the mutex and is joined
                    ' even when Show throws.
                    done.Set()
                    other.Join()
                End Try
                Assert.Equal("/tmp/work", Ctl(Of TextBox)(f, "txtWorkFolder").Text)
                ' 30 is the fps that WriteConfig always writes.
                Assert.Equal(30, clsCommon.FPS)
                Assert.Equal(300, clsCommon.PART_COMMENT_COUNT)
                ' blank encoder fields fall back
                Assert.Equal("6000k", Ctl(Of ComboBox)(f, "cbVideoBitRate").Text)
                Assert.Equal("23", Ctl(Of TextBox)(f, "txtCrf").Text)

                Ctl(Of TextBox)(f, "txtFfmpegPath").Text = "/usr/bin/ffmpeg"
                ' Closing the form writes the controls back to the config file, including the
                ' ffmpeg path typed just above.
                f.Close()
            End Using

            Dim doc As New XmlDocument
            doc.Load(ConfigPath)
            Dim setting As XmlElement = CType(doc.DocumentElement.SelectSingleNode("setting"), XmlElement)
            Assert.Equal("/usr/bin/ffmpeg", setting.GetAttribute("FFMPEG_PATH"))
            Assert.Equal("/tmp/work", setting.GetAttribute("WORK_FOLDER"))
            Assert.Equal("6000k", setting.GetAttribute("VIDEO_BIT_RATE"))
            Assert.Equal("300", setting.GetAttribute("part_comment_count"))
            ' The backup's name ends in "_" and the weekday number, 0 for Sunday to 6 for
            ' Saturday, taken from Now again here.
            Assert.Contains("WORK_FOLDER=""/tmp/work""", File.ReadAllText(ConfigPath & "_" & CInt(Now.DayOfWeek)))
        Finally
            File.Delete(ConfigPath)
            File.Delete(ConfigPath & "_" & CInt(Now.DayOfWeek))
        End Try
    End Sub

    <Fact>
    Public Sub LoadFallsBackOnOptionalAttributesAndNeedsTheRequiredOnes()
        Dim folder As String = NewTempFolder()
        ' Pointing CONFIG_FOLDER at a new, empty folder means load finds no file.
        clsCommon.CONFIG_FOLDER = folder
        Dim configFile As String = Path.Combine(folder, "commein.config")

        ' no file: load reports it and changes nothing
        clsConfig.fps = 42
        Assert.False(clsConfig.load())
        Assert.Equal(42, clsConfig.fps)

        ' unparsable and missing optional attributes take their defaults
        clsConfig.speed = 3
        clsConfig.part_comment_count = 7
        clsConfig.comment_aa_font_name = "x"
        WriteConfig(configFile, "speed=""fast""")
        Assert.True(clsConfig.load())
        Assert.Equal(1.0, clsConfig.speed)
        Assert.Equal(5000, clsConfig.part_comment_count)
        Assert.Equal("ＭＳ Ｐゴシック", clsConfig.comment_aa_font_name)
        Assert.Equal(30, clsConfig.fps)

        ' fps has no fallback
        File.WriteAllText(configFile, "<config><setting comment_rows=""12"" /></config>")
        ' With the fps attribute missing, its conversion throws InvalidCastException out of load.
        Assert.Throws(Of InvalidCastException)(Sub() clsConfig.load())
        Directory.Delete(folder, True)
    End Sub
End Class
