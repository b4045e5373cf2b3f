' Checks the licence, downloads this computer's settings and asks for a newer version, each on a
' background thread started by a public Shared method. It also keeps a per-day block count in a
' text file under the common application data folder. The licence check sets the free-mode flags
' here and in GlobalData. Downloaded settings wait in temporaryObj, under a write lock, for
' DSrvForm1.ReadSettingsAndMessages to take and clear.
Imports System.IO
Imports System.Threading
Imports BeldaZoTree
Imports libqclient

Public Class CheckForExpiry

    ' When the licence and the version were last checked.
    Public Shared LastTimeExpiredChecked As Date
    Public Shared LastVersionCheck As Date
    ' What the last licence check found: a lapsed licence means free mode with a daily block limit.
    Public Shared BlockLimit As Integer = -1
    Public Shared IsExpired As Boolean = False
    Public Shared IsFree As Boolean = False
    ' Settings that RefreshData downloaded, for the blocking loop to take (under lockSettingsData).
    Public Shared lockSettingsData As New ReaderWriterLockSlim()
    Public Shared IsUpdateDownloaded As Boolean = False
    ''' <summary>
    ''' DSrvForm1.ReadSettingsAndMessages takes its lockData and clears IsUpdateDownloaded under the
    ''' same write lock.
    ''' </summary>
    Public Shared temporaryObj As libqclient.SettingsForGUI = Nothing
    Public Shared dtLastUpdateTime As DateTime

    Private Shared Sub ThreadCheckForExpiry()
        ' Stamped before the API call, so it records when the check started.
        LastTimeExpiredChecked = Date.Now
        Dim oAPiWrapper As New libqclient.APIWrapper
        Dim strResult As String = oAPiWrapper.IsLicenseValid(GlobalSettings.AuthInfo.Email, GlobalSettings.AuthInfo.ComputerID, GlobalObjects.APIKey)
        ' Any result but the exact string Success, an error text included, switches to free mode.
        If strResult <> "Success" Then
            BlockLimit = oAPiWrapper.GetBlocksAllowed()
            IsExpired = True
            IsFree = True
            GlobalData.IsFreeVersion = True
            GlobalData.BlockLimit = BlockLimit
            SaveCategory("")
        Else
            IsExpired = False
            IsFree = False
            GlobalData.IsFreeVersion = False
            ' A valid licence restarts today's block count at zero.
            SaveBlockCount("0")
        End If
    End Sub

    Public Shared Function ReadBlockCount() As String
        Try


            ' The file holds "count,date" as SaveBlockCount writes it; a missing or unreadable
            ' file ends in the Catch and yields "0".
            Dim str As String = File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), CStr(GlobalData.BeldaZoSettingsCommonFolder)) & "\\BeldaZoBlockLimit.txt")
            If String.IsNullOrEmpty(str) Then
                Return "0"
            Else
                Dim strTmp As Char = ","c
                Dim arrVals() As String = str.Split(strTmp)
                If arrVals.Count > 1 Then
                    Dim dt As String = arrVals(1).Replace(vbCr, "").Replace(vbLf, "")
                    ' A count saved on another day is reset: the file becomes "0" plus today's
                    ' date and an empty string is returned instead of "0".
                    If dt <> Date.Now.ToShortDateString Then
                        SaveBlockCount("0")
                        Return String.Empty
                    Else
                        Return arrVals(0)
                    End If
                Else
                    Return "0"
                End If
            End If
        Catch ex As Exception
            Return "0"
        End Try
    End Function


    Public Shared Function SaveBlockCount(Block As String) As Boolean
        Try
            Dim str As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), CStr(GlobalData.BeldaZoSettingsCommonFolder)) & "\\BeldaZoBlockLimit.txt"
            ' Today's short date lets ReadBlockCount spot a stale count, so "3" is written as "3,"
            ' followed by the date.
            Block = Block & "," & Date.Now.ToShortDateString
            File.WriteAllText(str, Block)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub CheckExpiry()

        Dim myThread As New Thread(New ThreadStart(AddressOf ThreadCheckForExpiry))
        myThread.IsBackground = True
        myThread.Start()
    End Sub


    Public Shared Sub RefreshData()
        Dim myThread As New Thread(New ThreadStart(AddressOf ThreadRefreshData))
        myThread.IsBackground = True
        myThread.Start()
    End Sub

    Private Shared Sub ThreadRefreshData()
        Try
            Dim oApiWrapper As New libqclient.APIWrapper
            Dim downloadedSettings As libqclient.SettingsForGUI = Nothing
            oApiWrapper.GetSettingsFile(GlobalSettings.AuthInfo.ComputerID, GlobalSettings.AuthInfo.UserID, GlobalObjects.APIKey, downloadedSettings)

            ' A failed or empty download keeps the earlier settings, and exceptions end the thread
            ' quietly.
            If downloadedSettings IsNot Nothing Then

                ' Flag and object change together under the lock, so the reader never sees the
                ' flag without the new settings.
                lockSettingsData.EnterWriteLock()
                Try
                    IsUpdateDownloaded = True
                    temporaryObj = downloadedSettings
                Finally
                    lockSettingsData.ExitWriteLock()
                End Try
                dtLastUpdateTime = DateTime.UtcNow

            End If
        Catch ex As Exception
        End Try
    End Sub


    Public Shared Sub CheckForUpdate()
        Dim myThread As New Thread(New ThreadStart(AddressOf ThreadCheckForUpdate))
        myThread.IsBackground = True
        myThread.Start()
    End Sub

    Private Shared Sub ThreadCheckForUpdate()
        ' Set before the Try, so even a failed check updates the time.
        LastVersionCheck = Date.Now
        Try
            Dim oAPiWrapper As New libqclient.APIWrapper
            Dim oVersion As VersionInfoRecord = Nothing

            oAPiWrapper.IsNewVersionAvailable(GlobalSettings.AuthInfo.IMLVersion, "Windows", "Update", GlobalObjects.APIKey, oVersion)
            If oVersion IsNot Nothing Then
                Dim updaterPath As String = ""
                If Environment.Is64BitProcess Then
                    updaterPath = "c:/windows/syswow64/BeldaZoUpdate.exe"
                Else
                    updaterPath = "c:/windows/system32/BeldaZoUpdate.exe"
                End If
                Process.Start(New ProcessStartInfo(updaterPath) With {.Arguments = QuoteArgument(oVersion.versionStr) & " " & QuoteArgument(oVersion.downloadURL)})
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Quotes a value by Windows command-line rules, doubling backslashes only before a quote or
    ''' the closing quote: a\"b becomes "a\\\"b", C:\dir\ becomes "C:\dir\\", and null becomes "".
    ''' </summary>
    Private Shared Function QuoteArgument(value As String) As String
        If value Is Nothing Then value = ""
        Dim sb As New System.Text.StringBuilder()
        sb.Append(""""c)
        Dim backslashes As Integer = 0
        For Each c As Char In value
            If c = "\"c Then
                backslashes += 1
            ElseIf c = """"c Then
                ' Of the 2n+1 backslashes, 2n stand for the n literal ones and one escapes the
                ' quote.
                sb.Append("\"c, backslashes * 2 + 1)
                sb.Append(""""c)
                backslashes = 0
            Else
                If backslashes > 0 Then sb.Append("\"c, backslashes)
                backslashes = 0
                sb.Append(c)
            End If
        Next
        ' Doubled so the closing quote is not read as escaped.
        If backslashes > 0 Then sb.Append("\"c, backslashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function
End Class
