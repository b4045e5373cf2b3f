Imports BeldaZoTree
Imports libqclient

''' <summary>
''' Test form for running blocking and the scheduler by hand.
''' </summary>
Public Class DSrvForm1

    Dim oBeldaZoDataLocal As BeldaZoData = Nothing
    ' Write time of the message file when it was last read.
    Dim dtLastMessage As Date

    ''' <summary>
    ''' Fires every 3 seconds while enabled. Errors are swallowed and the next tick retries.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Try
            ReadSettingsAndMessages()
            If oBeldaZoDataLocal.IsBeldaZoEnabled Then
                If oBeldaZoDataLocal.CheckScheduler() Then 'check scheduler if enabled
                    clsIMLBlocker.Main(oBeldaZoDataLocal, GlobalData.IsFreeVersion, GlobalData.BlockLimit)
                End If
            End If
        Catch oExc As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The button text is the on/off state, so renaming "Enabled" breaks the toggle.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Button1.Text = "Enabled" Then
            Timer1.Enabled = False
            Button1.Text = "Disabled - Click to Enable"
        Else
            Timer1.Enabled = True
            Button1.Text = "Enabled"
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        clsUtils.checkStart("notepad", "C:/windows/system32/notepad.exe")
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        MsgBox(IO.File.GetLastWriteTime("C:/programdata/iml/iml.xml").ToString)
    End Sub

    ''' <summary>
    ''' Loads the machine's identity and user, then checks the licence, fetches this computer's
    ''' settings and asks for a newer version, each on its own thread; ReadSettingsAndMessages hands
    ''' the settings to the form.
    ''' Messages left before the start are not acted on.
    ''' </summary>
    Private Sub DSrvForm1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dtLastMessage = IO.File.GetLastWriteTime(GlobalSettings.GetMessageFilePath())
        GlobalObjects.InitMachineID()
        CheckForExpiry.CheckExpiry()
        CheckForExpiry.RefreshData()
        CheckForExpiry.CheckForUpdate()
    End Sub

    ''' <summary>
    ''' Takes the settings that CheckForExpiry.RefreshData downloaded, then acts on a new message
    ''' that the other parts wrote to the message file: "whitelisturl;&lt;minutes&gt;;&lt;host&gt;"
    ''' allows the host for that long, "update" fetches the settings again, "userfirsttime" and
    ''' "useridchanged" load the new user and check its licence and settings, "uninstall" ends the
    ''' program.
    ''' </summary>
    Public Sub ReadSettingsAndMessages()
        CheckForExpiry.lockSettingsData.EnterWriteLock()
        Try
            If CheckForExpiry.IsUpdateDownloaded AndAlso CheckForExpiry.temporaryObj.lockData IsNot Nothing Then
                If oBeldaZoDataLocal IsNot Nothing Then CheckForExpiry.temporaryObj.lockData.TemporaryURLs = oBeldaZoDataLocal.TemporaryURLs
                oBeldaZoDataLocal = CheckForExpiry.temporaryObj.lockData
            End If
            CheckForExpiry.IsUpdateDownloaded = False
        Finally
            CheckForExpiry.lockSettingsData.ExitWriteLock()
        End Try

        Dim msgFile As String = GlobalSettings.GetMessageFilePath()
        If IO.File.GetLastWriteTime(msgFile) = dtLastMessage Then Return
        dtLastMessage = IO.File.GetLastWriteTime(msgFile)
        If Not IO.File.Exists(msgFile) Then Return
        Dim msg() As String = IO.File.ReadAllText(msgFile).Trim().Split(";"c)
        Select Case msg(0)
            Case "whitelisturl"
                If oBeldaZoDataLocal IsNot Nothing AndAlso msg.Length = 3 Then
                    oBeldaZoDataLocal.TemporaryURLs(msg(2)) = Date.Now.AddMinutes(Val(msg(1)))
                End If
            Case "update"
                CheckForExpiry.RefreshData()
            Case "userfirsttime", "useridchanged"
                GlobalSettings.AuthInfo.LoadUFromRegistry()
                CheckForExpiry.CheckExpiry()
                CheckForExpiry.RefreshData()
            Case "uninstall"
                Timer1.Enabled = False
                Close()
        End Select
    End Sub


    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        MsgBox(oBeldaZoDataLocal IsNot Nothing AndAlso oBeldaZoDataLocal.CheckScheduler())
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click

    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Try
            ReadSettingsAndMessages()
            ' Passes GlobalData.BlockLimit, the value the licence check sets, and shows any error.
            clsIMLBlocker.Main(oBeldaZoDataLocal, GlobalData.IsFreeVersion, GlobalData.BlockLimit)
        Catch oExc As Exception
            MsgBox(oExc.Message)
        End Try
    End Sub


    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        MsgBox(oBeldaZoDataLocal IsNot Nothing AndAlso oBeldaZoDataLocal.IsBeldaZoEnabled)
    End Sub
End Class
