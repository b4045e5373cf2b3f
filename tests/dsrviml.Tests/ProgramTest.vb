' The tests run one at a time: they share the program's state (GlobalObjects, CheckForExpiry) and
' the files in its folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the tests: keeps the files that the program writes in its folder and puts them back
''' afterwards, ends the test programs and closes the forms. The cloud API stand-in (stubs/start.sh)
''' serves the parents and their settings.
''' </summary>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.GetDirectoryName(GlobalSettings.GetMessageFilePath())
    Protected ReadOnly BlockCountFile As String = Path.Combine(Folder, "BeldaZoBlockLimit.txt")
    Protected ReadOnly Today As String = Date.Now.ToShortDateString()
    Private ReadOnly m_saved As New Dictionary(Of String, String)
    Private ReadOnly m_probes As New List(Of Process)
    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "dsrviml-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Directory.CreateDirectory(m_dir)
        For Each name In {"BeldaZo.ini", "BeldaZoMsgs.txt", "BeldaZoBlockLimit.txt", "BeldaZoCategory.txt"}
            Dim file = Path.Combine(Folder, name)
            m_saved(file) = If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
        Next
        ' No blocks yet today.
        File.Delete(BlockCountFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
        For Each probe In m_probes.Where(Function(p) Not p.HasExited)
            probe.Kill()
        Next
        For Each kv In m_saved
            If kv.Value Is Nothing Then File.Delete(kv.Key) Else File.WriteAllText(kv.Key, kv.Value)
        Next
        Directory.Delete(m_dir, True)
    End Sub

    ''' <summary>
    ''' Starts a test program of a name of its own (a copy of sleep); returns its name.
    ''' </summary>
    Protected Function StartProbe(ByRef probe As Process) As String
        Dim name = "blk" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim exe = Path.Combine(m_dir, name)
        File.Copy("/bin/sleep", exe)
        Process.Start("chmod", "+x " & exe).WaitForExit()
        probe = Process.Start(exe, "60")
        m_probes.Add(probe)
        Return name
    End Function

    ''' <summary>
    ''' A parent signs up and signs in, sets this computer's settings in the cloud and, as the admin
    ''' program does, leaves its user in BeldaZo.ini.
    ''' </summary>
    Protected Function NewParent(configure As Action(Of BeldaZoData)) As SettingsForGUI
        Dim email = "parent" & Guid.NewGuid().ToString("N") & "@example.com"
        Call New WebClient().DownloadString(GlobalObjects.GlobalAPIURL & "IMLAdvancedUserSettings/AddNewUser?Username=" & email & "&Password=pw")
        GlobalObjects.InitMachineID()
        Dim api As New APIWrapper, user As BeldaZoUserInfo = Nothing, sett As SettingsForGUI = Nothing
        api.LoginUser(email, "pw", GlobalSettings.AuthInfo.ComputerID, GlobalObjects.APIKey, user)
        api.GetDefaultSettingsEx(user.UserID, False, 0, GlobalSettings.AuthInfo.ComputerID, "", "", GlobalObjects.APIKey, sett)
        configure(sett.lockData)
        Upload(sett)
        GlobalSettings.AuthInfo.UserID = user.UserID
        GlobalSettings.AuthInfo.Email = email
        GlobalSettings.AuthInfo.SaveUIDToRegistry()
        Return sett
    End Function

    Protected Shared Sub Upload(sett As SettingsForGUI)
        Assert.True(New APIWrapper().UpdateSetting(sett.UserID, sett.SettingID, sett.LockDataAsStream(), sett.FriendlyName, sett.Description, GlobalObjects.APIKey))
    End Sub

    ''' <summary>
    ''' A checked category of checked entries.
    ''' </summary>
    Protected Shared Function Listing(ParamArray entries() As String) As Category
        Dim cat As New Category With {.CategoryID = 1, .Checked = True}
        For Each entry In entries
            Dim site As New Site With {.SiteID = cat.GetNextSiteID(), .Checked = True}
            site.Description.Add(New Descriptionitem(1, entry))
            cat.Sites.Add(site)
        Next
        Return cat
    End Function

    ''' <summary>
    ''' Opens the program's form as the program starts it, turns its timer off with "Enabled" and
    ''' waits until the licence check and the settings download are done.
    ''' </summary>
    Protected Function StartForm() As DSrvForm1
        File.Delete(Path.Combine(Folder, "BeldaZoCategory.txt"))
        Dim form As New DSrvForm1
        form.Show()
        Click(form, "Button1")
        WaitForChecks()
        Return form
    End Function

    ''' <summary>
    ''' Starts a test program, puts it on a new parent's programs list and starts the form.
    ''' </summary>
    Protected Function StartWithListedProbe(ByRef probe As Process) As DSrvForm1
        Dim name = StartProbe(probe)
        NewParent(Sub(data) data.Programs.Add(Listing(name & ".exe")))
        Return StartForm()
    End Function

    ''' <summary>
    ''' Waits for the settings that CheckForExpiry.RefreshData downloads and, when the category file
    ''' was removed before, for the licence check that writes it.
    ''' </summary>
    Protected Sub WaitForChecks()
        WaitFor(Function() CheckForExpiry.IsUpdateDownloaded AndAlso File.Exists(Path.Combine(Folder, "BeldaZoCategory.txt")))
    End Sub

    Protected Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 20)
        Dim until = Date.Now.AddSeconds(seconds)
        While Not condition()
            Assert.True(Date.Now < until, "timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Protected Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Protected Shared Sub Click(form As Form, name As String)
        Find(Of Button)(form, name).PerformClick()
    End Sub

End Class
