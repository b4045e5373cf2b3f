Imports System.Net.Sockets

Public Class CloudApiTests

    <Fact>
    Public Sub LoginUserSignsInWithTheRightPasswordOnly()
        Dim email = StandIn.NewUser("secret1")
        Assert.Equal("Cannot get user information", New LoginServiceCallForm().LoginUser(email, "wrong"))
        Assert.Equal("Success", New LoginServiceCallForm().LoginUser(email, "secret1"))
        Assert.Equal(email, GlobalObjects.CurrentUserInfo.Email)
    End Sub

    <Fact>
    Public Sub TheLicenceCheckIsRefusedAndTheFreeBlockLimitIsRead()
        Dim api As New APIWrapper
        Assert.NotEqual("Success", api.IsLicenseValid(StandIn.NewUser("pw"), GlobalSettings.AuthInfo.ComputerID, GlobalObjects.APIKey))
        Assert.True(api.GetBlocksAllowed() > 0)
    End Sub

    <Fact>
    Public Sub AnUpdatedSettingIsWhatTheNextFetchReturns()
        Dim email = StandIn.NewUser("pw")
        Assert.Equal("Success", New LoginServiceCallForm().LoginUser(email, "pw"))
        Dim userID = GlobalObjects.CurrentUserInfo.UserID
        Dim sett = New XMLCloundCallForm().GetDefaultSettingsForUserEx(userID, 0, False, "", "")
        sett.lockData.RedirectURL = "http://redirect.example/blocked.html"
        Assert.True(New XMLCloundCallForm().UpdateSetting(userID, sett.SettingID, sett.LockDataAsStream(), "Kids", "School days"))

        Dim fetched As SettingsForGUI = Nothing
        Call New APIWrapper().GetSettingsFile(GlobalSettings.AuthInfo.ComputerID, userID, GlobalObjects.APIKey, fetched)
        Assert.Equal(sett.SettingID, fetched.SettingID)
        Assert.Equal("Kids", fetched.FriendlyName)
        Assert.Equal("http://redirect.example/blocked.html", fetched.lockData.RedirectURL)
    End Sub

    <Fact>
    Public Sub AnOlderVersionIsOfferedTheNewOneAndTheNewOneNothing()
        Dim api As New APIWrapper
        Dim offer As VersionInfoRecord = Nothing
        api.IsNewVersionAvailable("1.0", "Windows", "Update", GlobalObjects.APIKey, offer)
        Assert.StartsWith("http", offer.downloadURL)

        Dim none As VersionInfoRecord = Nothing
        api.IsNewVersionAvailable(offer.versionStr, "Windows", "Update", GlobalObjects.APIKey, none)
        Assert.Null(none)
    End Sub

    <Fact>
    Public Sub BlockingAndUsageReportsAreUploaded()
        Dim records = "[{""Date"":""" & Date.Today.ToString("yyyy-MM-dd") & """,""UserID"":1,""Device"":""" & GlobalSettings.AuthInfo.ComputerID & """,""Kind"":""site"",""Name"":""games.example""}]"
        Assert.True(New APIWrapper().UploadBlockingReport(records, GlobalObjects.APIKey))
        Assert.True(New APIWrapper().UploadUsageReport(records, GlobalObjects.APIKey))
        Assert.False(New APIWrapper().UploadUsageReport("games.example;" & Date.Now.ToString("s"), GlobalObjects.APIKey))
    End Sub

    <Fact>
    Public Sub CancelOnTheWaitDialogEndsACallTheServerNeverAnswers()
        Dim server As New TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Dim saved = GlobalObjects.GlobalAPIURL
        GlobalObjects.GlobalAPIURL = "http://127.0.0.1:" & CType(server.LocalEndpoint, IPEndPoint).Port & "/"
        Dim arrived = server.AcceptTcpClientAsync()
        Dim dialog As New LoginServiceCallForm
        Dim clickCancel As New Timer With {.Interval = 100}
        AddHandler clickCancel.Tick, Sub()
                                         If arrived.IsCompleted Then
                                             clickCancel.Stop()
                                             StandIn.Find(Of Button)(dialog, "btnCancel").PerformClick()
                                         End If
                                     End Sub
        clickCancel.Start()
        Dim started = Date.Now
        Try
            Assert.Null(dialog.LoginUser("someone@example.com", "pw"))
            Assert.True((Date.Now - started).TotalSeconds < 10)
        Finally
            GlobalObjects.GlobalAPIURL = saved
            server.Stop()
        End Try
    End Sub

End Class
