' Holds process-wide Shared state for the client: the logged-in user, usage counters, API names
' and product flags. It also reads and writes two small text files under the common application
' data folder, one holding a category string and one holding a block count with the date it was
' saved. ReadBlockCount resets the count whenever the stored date is not today, so the count only
' lasts one day. InitMachineID loads the machine authentication info from the registry, or
' recreates it when it is missing or invalid.
Imports BeldaZoTree

Public Class GlobalObjects
    
    ''' <summary>
    ''' Set by the login dialog after a successful login; Nothing until then.
    ''' </summary>
    Public Shared CurrentUserInfo As BeldaZoUserInfo = Nothing
    
    Public Shared DefaultSettingsID As Integer = -1
    Public Shared LanguageEnglishName As String = "English"

    Public Shared RecentChromeUri = ""
    Public Shared RecentFirefoxUri = ""
    Public Shared RecentIEUri = ""
    Public Shared RecentUri = ""
    Public Shared RecentApp = ""
    Public Shared APIAppName As String = "BeldaZoWindows"
    Public Shared GlobalAPIURL As String = GlobalSettings.ApiURL
    Public Shared NuUrlsBlocked As Integer = 0
    Public Shared NuUrlsVisited As Integer = 0
    Public Shared NuCategoryBlocked As Integer = 0
    Public Shared NuAppsBlocked As Integer = 0

    Public Shared IsFreeVersion As Boolean = False
    Public Shared IsFreeLevel As Boolean = False
    Public Shared BlockLimit As Integer = -1

    Public Shared SettingsAPIName As String = "BeldaZoSettingsWebApi"
    Public Shared ReportsAPIName As String = "BeldaZoReportWebApi"
    Public Shared UsersAPIName As String = "BeldaZoUserWebApi"
    Public Shared APIKey As String = "YOUR_API_KEY"
    ''' <summary>
    ''' VB does not treat backslash as an escape, so this path really contains two backslashes
    ''' between the folder names.
    ''' </summary>
    Public Shared BeldaZoSettingsCommonFolder = "Dratavex\\BeldaZo"
    
    Public Shared Function ReadCategory() As String
        ' Unlike the block count methods, this has no exception handling, so a missing file or
        ' folder throws to the caller.
        Return System.IO.File.ReadAllText(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), BeldaZoSettingsCommonFolder) & "\\BeldaZoCategory.txt")
    End Function

    Public Shared Function SaveCategory(category As String) As Boolean
        ' Overwrites the whole file and returns True; a write failure surfaces as an exception,
        ' not as False.
        System.IO.File.WriteAllText(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), BeldaZoSettingsCommonFolder) & "\\BeldaZoCategory.txt", category)
        Return True
    End Function

    ''' <summary>
    ''' Traces: file "3,&lt;today&gt;" returns "3"; "3,&lt;yesterday&gt;" rewrites the file as
    ''' "0,&lt;today&gt;" and returns an empty string; "3" with no comma returns "0"; a missing file
    ''' is caught and returns "0".
    ''' </summary>
    Public Shared Function ReadBlockCount() As String

        Try
            Dim blockCount = System.IO.File.ReadAllText(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), BeldaZoSettingsCommonFolder) & "\\BeldaZoBlockLimit.txt")
            If (String.IsNullOrEmpty(blockCount)) Then
                Return "0"
            End If

            Dim separators As Char() = New Char() {","}
            Dim words = blockCount.Split(separators)

            If words.Count > 1 Then
                Dim x = words(1)
                ' Strips line breaks so a trailing newline in the file does not make the date
                ' comparison fail.
                x = x.Replace(vbCr, "").Replace(vbLf, "")
                ' Both sides use the current culture's short date format, matching what
                ' SaveBlockCount writes.
                If x <> DateTime.Now.ToShortDateString Then
                    SaveBlockCount("0")
                    Return String.Empty
                End If
                Return words(0)
            Else
                Return "0"
            End If
        Catch ex As Exception
            Return "0"
        End Try
    End Function

    Public Shared Function SaveBlockCount(Block As String) As Boolean
        Try
            ' Appending today's date is what lets ReadBlockCount discard counts from earlier days.
            Block = Block + "," + DateTime.Now.ToShortDateString
            System.IO.File.WriteAllText(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), BeldaZoSettingsCommonFolder) & "\\BeldaZoBlockLimit.txt", Block)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    
    ''' <summary>
    ''' The steps run in order. LoadCFromRegistry runs first. If that fails, or the loaded data is
    ''' not valid, CreateAsNew builds a new identity. LoadUFromRegistry runs in every case
    ''' afterwards.
    ''' </summary>
    Public Shared Sub InitMachineID()
        Dim result As Boolean = True
        If Not GlobalSettings.AuthInfo.LoadCFromRegistry() Then
            result = False
        End If

        If result AndAlso Not GlobalSettings.AuthInfo.IsValid() Then
            result = False
        End If

        If Not result Then
            GlobalSettings.AuthInfo.CreateAsNew()
        End If
        GlobalSettings.AuthInfo.LoadUFromRegistry()
    End Sub


End Class
