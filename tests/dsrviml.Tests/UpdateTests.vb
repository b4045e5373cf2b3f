''' <summary>
''' At its start the program asks the cloud API for a newer version and starts the updater with it;
''' the updater stand-in (stubs/start.sh) records what it was started with.
''' </summary>
Public Class UpdateTests
    Inherits ProgramTest

    Private Const UpdaterRecord As String = "/tmp/beldazo-update.txt"

    <Fact>
    Public Sub TheStartStartsTheUpdaterWithTheNewerVersionOnOffer()
        Dim offered As VersionInfoRecord = Nothing
        Call New APIWrapper().IsNewVersionAvailable("", "Windows", "Update", GlobalObjects.APIKey, offered)
        File.Delete(UpdaterRecord)
        NewParent(Sub(data)
                  End Sub)
        StartForm()
        WaitFor(Function() File.Exists(UpdaterRecord) AndAlso File.ReadAllLines(UpdaterRecord).Length = 2)
        Assert.Equal({offered.versionStr, offered.downloadURL}, File.ReadAllLines(UpdaterRecord))
    End Sub

    <Fact>
    Public Sub WithoutTheUpdaterTheProgramGoesOnRunning()
        ' The program runs in a process of its own, pointed at the stand-in as the README does,
        ' because the test host lets an exception that escapes a thread pass.
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dsrviml.exe")
        Dim config = File.ReadAllText(exe & ".config")
        If Not config.Contains("ApiURL") Then
            File.WriteAllText(exe & ".config", config.Replace("<configuration>", "<configuration><appSettings><add key=""ApiURL"" value=""" & GlobalSettings.ApiURL & """ /></appSettings>"))
        End If
        NewParent(Sub(data)
                  End Sub)
        Dim updater = "/windows/syswow64/BeldaZoUpdate.exe"
        File.Move(updater, updater & ".away")
        Try
            Using program = Process.Start("mono", exe)
                Assert.False(program.WaitForExit(5000))
                program.Kill()
            End Using
        Finally
            File.Move(updater & ".away", updater)
        End Try
    End Sub

End Class
