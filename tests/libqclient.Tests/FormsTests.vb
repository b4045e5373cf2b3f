Public Class FormsTests

    <Fact>
    Public Sub EachFormIsLaidOutFromItsResources()
        Using blocked As New SiteBlockedMsgForm With {.strURL = "http://games.example/"}
            blocked.Show()
            Assert.True(StandIn.Find(Of Button)(blocked, "btnAllowAccess").Visible)
            Assert.Equal("Access Denied!", StandIn.Find(Of Label)(blocked, "Label4").Text)
        End Using
        Using blocked As New SiteBlockedMsgForm
            blocked.Show()
            Assert.False(StandIn.Find(Of Button)(blocked, "btnAllowAccess").Visible)
        End Using
        Using allow As New AllowAccessForm With {.URLStr = "http://games.example/"}
            allow.Show()
            Dim times = StandIn.Find(Of ComboBox)(allow, "cmbTimeInterval")
            Assert.Equal(5, times.Items.Count)
            Assert.Equal("10 minutes", times.Text)
            Assert.Equal("http://games.example/", StandIn.Find(Of TextBox)(allow, "URLTextBox").Text)
        End Using
        Using wait As New LoginServiceCallForm
            Assert.Equal("Cancel", StandIn.Find(Of Button)(wait, "btnCancel").Text)
        End Using
        Using wait As New XMLCloundCallForm
            Assert.Equal("Cancel", StandIn.Find(Of Button)(wait, "btnCancel").Text)
        End Using
    End Sub

    <Fact>
    Public Sub AParentWhiteListsTheBlockedSiteFromTheNotice()
        Dim email = StandIn.NewUser("pw")
        Dim savedEmail = GlobalSettings.AuthInfo.Email
        Dim msgFile = GlobalSettings.GetMessageFilePath()
        Directory.CreateDirectory(Path.GetDirectoryName(msgFile))
        Dim savedMsg = If(File.Exists(msgFile), File.ReadAllText(msgFile), Nothing)
        GlobalSettings.AuthInfo.Email = email
        Dim guard = StandIn.CloseMessageBoxesAfter(1)
        Try
            Using blocked As New SiteBlockedMsgForm With {.strURL = "http://games.example/page"}
                blocked.Show()
                StandIn.Find(Of Button)(blocked, "btnAllowAccess").PerformClick()
            End Using
            Dim allow = clsIMLBlocker.IsFormAlreadyOpen(GetType(AllowAccessForm))
            ' Asked for the email, the parent can still enter it.
            StandIn.Find(Of Button)(allow, "btnOpenURL").PerformClick()
            Assert.False(allow.IsDisposed)
            StandIn.Find(Of TextBox)(allow, "UsernameTextBox").Text = email
            StandIn.Find(Of TextBox)(allow, "PasswordTextBox").Text = "pw"
            StandIn.Find(Of Button)(allow, "btnWhiteListDomain").PerformClick()
            Assert.Equal("update", File.ReadAllText(msgFile))

            Dim fetched As SettingsForGUI = Nothing
            Call New APIWrapper().GetSettingsFile(GlobalSettings.AuthInfo.ComputerID, GlobalObjects.CurrentUserInfo.UserID, GlobalObjects.APIKey, fetched)
            Assert.Contains(fetched.lockData.WhiteList(0).Sites, Function(s) s.GetText(1) = "games.example")
        Finally
            guard.Stop()
            GlobalSettings.AuthInfo.Email = savedEmail
            If savedMsg Is Nothing Then File.Delete(msgFile) Else File.WriteAllText(msgFile, savedMsg)
        End Try
    End Sub

End Class
