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

End Class
