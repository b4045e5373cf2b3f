''' <summary>
''' The program 001 as it runs: its form loads the user's settings and licence state, "Run Block"
''' and the timer run passes of the blocking engine (005 clsIMLBlocker), and the other parts'
''' messages steer it.
''' </summary>
Public Class BlockingTests
    Inherits ProgramTest

    <Fact>
    Public Sub RunBlockEndsAProgramOnTheProgramsListAndCountsTheBlock()
        Dim probe As Process = Nothing
        Dim form = StartWithListedProbe(probe)
        Click(form, "Button6")
        Assert.True(probe.WaitForExit(5000))
        Assert.Equal("1," & Today, File.ReadAllText(BlockCountFile))
    End Sub

    <Fact>
    Public Sub TheRefusedLicenceStopsBlockingPastTheFreeDailyLimit()
        Dim probe As Process = Nothing
        Dim form = StartWithListedProbe(probe)
        Assert.True(GlobalData.IsFreeVersion)
        Assert.Equal(New APIWrapper().GetBlocksAllowed(), GlobalData.BlockLimit)

        File.WriteAllText(BlockCountFile, GlobalData.BlockLimit & "," & Today)
        Click(form, "Button6")
        Assert.False(probe.WaitForExit(1000))

        ' The block that uses up the day's allowance reports the free-version counters.
        File.WriteAllText(BlockCountFile, GlobalData.BlockLimit - 1 & "," & Today)
        Click(form, "Button6")
        Assert.True(probe.WaitForExit(5000))
        Assert.Equal(GlobalData.BlockLimit & "," & Today, File.ReadAllText(BlockCountFile))
        Assert.Equal(0, GlobalObjects.NuAppsBlocked)
    End Sub

    <Fact>
    Public Sub ANewDayStartsTheFreeBlockCountAgain()
        Dim probe As Process = Nothing
        Dim form = StartWithListedProbe(probe)
        File.WriteAllText(BlockCountFile, GlobalData.BlockLimit & "," & Date.Now.AddDays(-1).ToShortDateString())
        Click(form, "Button6")
        Assert.True(probe.WaitForExit(5000))
        Assert.Equal("1," & Today, File.ReadAllText(BlockCountFile))
    End Sub

    <Fact>
    Public Sub EnabledTurnsTheTimedPassesOffAndOn()
        Dim probe As Process = Nothing
        Dim form = StartWithListedProbe(probe)
        Assert.Equal("Disabled - Click to Enable", Find(Of Button)(form, "Button1").Text)
        Dim until = Date.Now.AddSeconds(4)
        WaitFor(Function() Date.Now > until)
        Assert.False(probe.HasExited)

        Click(form, "Button1")
        Assert.Equal("Enabled", Find(Of Button)(form, "Button1").Text)
        WaitFor(Function() probe.HasExited, 10)
    End Sub

    <Fact>
    Public Sub ABlockedSiteIsNoticedUntilTheParentAllowsIt()
        NewParent(Sub(data)
                      data.Blocked.Add(Listing("games.example"))
                      data.IsShowNotification = True
                  End Sub)
        Dim form = StartForm()
        GlobalObjects.RecentChromeUri = "http://games.example/play"
        Click(form, "Button6")
        Dim notice = CType(clsIMLBlocker.IsFormAlreadyOpen(GetType(SiteBlockedMsgForm)), SiteBlockedMsgForm)
        Assert.Equal("http://games.example/play", notice.strURL)
        notice.Close()
        Assert.Equal("1," & Today, File.ReadAllText(BlockCountFile))

        ' The parent's "Open URL" on the notice allows the site for ten minutes.
        File.WriteAllText(GlobalSettings.GetMessageFilePath(), "whitelisturl;10;games.example")
        GlobalObjects.RecentChromeUri = "http://games.example/play"
        Click(form, "Button6")
        Assert.Null(clsIMLBlocker.IsFormAlreadyOpen(GetType(SiteBlockedMsgForm)))
        Assert.Equal("1," & Today, File.ReadAllText(BlockCountFile))
    End Sub

    <Fact>
    Public Sub UpdateNewUserAndUninstallMessagesAreFollowed()
        Dim first = NewParent(Sub(data)
                              End Sub)
        Dim form = StartForm()

        ' "update": the parent changed the settings in the cloud.
        Dim probe1 As Process = Nothing
        first.lockData.Programs.Add(Listing(StartProbe(probe1) & ".exe"))
        Upload(first)
        File.WriteAllText(GlobalSettings.GetMessageFilePath(), "update")
        Click(form, "Button6")
        WaitFor(Function() CheckForExpiry.IsUpdateDownloaded)
        Click(form, "Button6")
        Assert.True(probe1.WaitForExit(5000))

        ' "userfirsttime": another parent signed in on this computer with the admin program, which
        ' keeps the user in BeldaZo.ini.
        Dim probe2 As Process = Nothing
        Dim name2 = StartProbe(probe2)
        NewParent(Sub(data) data.Programs.Add(Listing(name2 & ".exe")))
        GlobalSettings.AuthInfo.UserID = first.UserID
        File.Delete(Path.Combine(Folder, "BeldaZoCategory.txt"))
        File.WriteAllText(GlobalSettings.GetMessageFilePath(), "userfirsttime")
        Click(form, "Button6")
        WaitForChecks()
        Click(form, "Button6")
        Assert.True(probe2.WaitForExit(5000))

        ' "uninstall": the uninstall sign-in check passed; the program ends.
        File.WriteAllText(GlobalSettings.GetMessageFilePath(), "uninstall")
        Click(form, "Button6")
        Assert.True(form.IsDisposed)
    End Sub

End Class
