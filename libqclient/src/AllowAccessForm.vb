' A dialog that re-checks the signed-in user's password before either whitelisting the URL in
' URLStr or letting it be opened for a chosen time. All three action buttons go through
' LoginAndDoAction, which validates the fields and calls LoginUser. On success it either appends a
' site to the first whitelist category of the user's default cloud settings and saves them, or
' builds a "whitelisturl;minutes;domain" message. A non-empty message is then written to the
' shared message file. The caller sets URLStr before showing the form and reads userOptionSelected
' after it closes.
Imports System.Threading
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports System.ComponentModel

Public Class AllowAccessForm
    ''' <summary>
    ''' Set only by a successful action button or by Cancel, so it keeps its previous value when the
    ''' form closes any other way.
    ''' </summary>
    Public userOptionSelected As UserSelectionType
    ''' <summary>
    ''' For OpenURL and WLDomain this must parse as an absolute Uri; otherwise the Uri constructor
    ''' throws, the catch returns 0, and the user sees a failure message.
    ''' </summary>
    Public URLStr As String
    ''' <summary>
    ''' Returns -1 when a field check fails (a prompt is shown and focus moved), 0 when login fails
    ''' or anything throws, and 1 otherwise; callers show an error only for 0.
    ''' </summary>
    Private Function LoginAndDoAction(ByVal userSel As UserSelectionType) As Integer

        If String.IsNullOrEmpty(UsernameTextBox.Text) Then
            MessageBox.Show("Please enter Email.", Application.ProductName)
            UsernameTextBox.Focus()
            Return -1
        ElseIf String.IsNullOrEmpty(PasswordTextBox.Text) Then
            MessageBox.Show("Please enter password.", Application.ProductName)
            PasswordTextBox.Focus()
            Return -1
        Else
            ' Only the entered text is lowercased and it is not trimmed, although the login call
            ' below trims it, so trailing spaces fail this check.
            If UsernameTextBox.Text.ToLower = BeldaZoTree.GlobalSettings.AuthInfo.Email Then
            Else
                MessageBox.Show("Please enter user email.", Application.ProductName)
                UsernameTextBox.Focus()
                Return -1
            End If
        End If

        Dim loginForm As New LoginServiceCallForm
        Try
            Dim result As String = loginForm.LoginUser(UsernameTextBox.Text.Trim, PasswordTextBox.Text.Trim)
            If result = "Success" Then
                Dim domainName = URLStr
                Dim msgstr As String = ""
                If userSel = UserSelectionType.OpenURL Or userSel = UserSelectionType.WLDomain Then
                    Dim u As Uri = New Uri(URLStr)
                    domainName = u.Host
                End If
                If userSel = UserSelectionType.WLURL Or userSel = UserSelectionType.WLDomain Then
                    Dim cloudCallForm As New XMLCloundCallForm
                    Dim settingData As SettingsForGUI = cloudCallForm.GetDefaultSettingsForUserEx(GlobalObjects.CurrentUserInfo.UserID, 0, False, "", "")
                    ' When no settings come back nothing is saved and msgstr stays empty, yet the
                    ' function still returns 1.
                    If settingData IsNot Nothing Then
                        Dim lckData As BeldaZoTree.BeldaZoData = settingData.lockData
                        ' Creates a category when the list is empty, so the WhiteList(0) access
                        ' below always has an element.
                        If lckData.WhiteList.Count = 0 Then
                            Dim catWhiteList As New BeldaZoTree.Category
                            catWhiteList.CategoryID = lckData.GetNextID(lckData.WhiteList)
                            catWhiteList.Description.Add(New BeldaZoTree.Descriptionitem(1, "WhiteList"))
                            catWhiteList.Checked = True
                            lckData.WhiteList.Add(catWhiteList)
                        End If
                        Dim newSite As New BeldaZoTree.Site
                        ' New sites always go into the first whitelist category, whatever others
                        ' exist.
                        newSite.SiteID = lckData.WhiteList(0).GetNextSiteID
                        newSite.Description.Add(New BeldaZoTree.Descriptionitem(1, domainName))
                        newSite.Checked = True
                        lckData.WhiteList(0).Sites.Add(newSite)
                        Dim saveCallForm As New XMLCloundCallForm
                        saveCallForm.UpdateSetting(GlobalObjects.CurrentUserInfo.UserID, settingData.SettingID, settingData.LockDataAsStream, settingData.FriendlyName, settingData.Description)
                        msgstr = "update"
                    End If
                Else
                    ' Maps the combo index to minutes: 0 is 10, 1 is 60, 2 is 240, 3 is 720 and 4
                    ' is 1440; any other index keeps 10. Index 2 with host "x.org" gives
                    ' "whitelisturl;240;x.org".
                    Dim interval As Integer = 10
                    Select Case cmbTimeInterval.SelectedIndex
                        Case 0
                            interval = 10
                        Case 1
                            interval = 60
                        Case 2
                            interval = 240
                        Case 3
                            interval = 720
                        Case 4
                            interval = 1440
                    End Select
                    msgstr = "whitelisturl;" + interval.ToString() + ";" + domainName
                End If
                If Not String.IsNullOrEmpty(msgstr) Then
                    ' WriteAllText replaces any earlier message rather than appending to it.
                    File.WriteAllText(BeldaZoTree.GlobalSettings.GetMessageFilePath, msgstr)
                End If
            Else
                Return 0
            End If
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Private Sub btnWhiteListURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWhiteListURL.Click
        ' With either box checked, login is skipped entirely: the executable is tried at the x86
        ' path, then the 64-bit path, and the form closes with userOptionSelected unchanged.
        If ChkFb.Checked Or ChkGp.Checked Then
            Dim path As String = "C:\Program Files (x86)\BeldaZo\BELDAZO.exe"
            If File.Exists(path) Then
                System.Diagnostics.Process.Start(path)
            Else
                path = "C:\Program Files\BeldaZo\BELDAZO.exe"
                If File.Exists(path) Then
                    System.Diagnostics.Process.Start(path)
                Else
                    MessageBox.Show("You need to login BeldaZo for updating settings", Application.ProductName)
                End If
            End If
            Me.Close()
            Exit Sub
        End If
        Dim res As Integer = LoginAndDoAction(UserSelectionType.WLURL)
        ' A result of -1 leaves the form open with only the validation prompt already shown.
        If res > 0 Then
            userOptionSelected = UserSelectionType.WLURL
            Me.Close()
        ElseIf res = 0 Then
            MessageBox.Show("Failed to update setting", Application.ProductName)
        End If
    End Sub
    Private Sub btnWhiteListDomain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWhiteListDomain.Click
        ' Same launch-and-close path as the whitelist URL button.
        If ChkFb.Checked Or ChkGp.Checked Then
            Dim path As String = "C:\Program Files (x86)\BeldaZo\BELDAZO.exe"
            If File.Exists(path) Then
                System.Diagnostics.Process.Start(path)
            Else
                path = "C:\Program Files\BeldaZo\BELDAZO.exe"
                If File.Exists(path) Then
                    System.Diagnostics.Process.Start(path)
                Else
                    MessageBox.Show("You need to login BeldaZo for updating settings", Application.ProductName)
                End If
            End If
            Me.Close()
            Exit Sub
        End If
        Dim res As Integer = LoginAndDoAction(UserSelectionType.WLDomain)
        If res > 0 Then
            userOptionSelected = UserSelectionType.WLDomain
            Me.Close()
        ElseIf res = 0 Then
            MessageBox.Show("Failed to update setting", Application.ProductName)
        End If
    End Sub
    Private Sub btnOpenURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenURL.Click
        Dim res As Integer = LoginAndDoAction(UserSelectionType.OpenURL)
        If res > 0 Then
            userOptionSelected = UserSelectionType.OpenURL
            ' Blocks the UI thread for one second after the message file is written and before the
            ' browser starts.
            Thread.Sleep(1000)
            Dim psi As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(URLStr)
            Try
                System.Diagnostics.Process.Start(psi)
            Catch ex As Exception
                ' Falls back to Internet Explorer when the default handler for the URL cannot be
                ' started.
                System.Diagnostics.Process.Start("iexplore.exe", psi.FileName)
            End Try
        ElseIf res = 0 Then
            MessageBox.Show("Failed to Open URL", Application.ProductName)
        End If
        ' Unlike the whitelist buttons, this also closes the form when the login fails, leaving
        ' userOptionSelected unchanged; after a prompt for the email or password it stays open.
        If res >= 0 Then Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        userOptionSelected = UserSelectionType.Cancelled
        Me.Close()
    End Sub

    Private Sub AllowAccessForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        URLTextBox.Text = URLStr
        ' Index 0 makes 10 minutes the default interval.
        cmbTimeInterval.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Together with the next handler this makes the two boxes mutually exclusive; unchecking the
    ''' other box raises its handler, which finds its pair unchecked and stops.
    ''' </summary>
    Private Sub ChkFb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkFb.CheckedChanged
        If ChkGp.Checked And ChkFb.Checked Then
            ChkGp.Checked = False
        End If
    End Sub

    Private Sub ChkGp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkGp.CheckedChanged
        If ChkFb.Checked And ChkGp.Checked Then
            ChkFb.Checked = False
        End If
    End Sub
End Class
