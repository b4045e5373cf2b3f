Imports BeldaZoTree

''' <summary>
''' The blocking engine. Main makes one pass over the settings: the browsers' recent URLs (in
''' GlobalObjects' Recent*Uri fields) and the running programs. The lists are matched as the older
''' engine (004 clsMain) matches its own.
''' </summary>
Public Class clsIMLBlocker

    ''' <summary>
    ''' One blocking pass. A URL on the white list or allowed for a while (TemporaryURLs) passes; one
    ''' on the blocked or adult lists, or any other when IsBlockAllOthers is set, is blocked. A
    ''' running program on the programs list or the system list (GetSystemBlockingCategory) is
    ''' ended. Each block is counted in the day's block count; in free mode, once that count
    ''' reaches blockLimit, nothing more is blocked that day.
    ''' </summary>
    Public Shared Sub Main(ByVal oBeldaZoData As BeldaZoData, ByVal isFree As Boolean, ByVal blockLimit As Integer)
        oBeldaZoData.CheckForTemporaryURLExpiry()
        Dim blockedURL As String = ""
        Dim blBlocked As Boolean = False

        Dim urls As String() = {TakeURL(GlobalObjects.RecentChromeUri), TakeURL(GlobalObjects.RecentFirefoxUri), TakeURL(GlobalObjects.RecentIEUri), TakeURL(GlobalObjects.RecentUri)}
        For Each url As String In urls.Where(Function(s) s <> "").Distinct()
            GlobalObjects.NuUrlsVisited += 1
            Dim host As String = url
            Dim u As Uri = Nothing
            If Uri.TryCreate(url, UriKind.Absolute, u) Then host = u.Host
            If oBeldaZoData.TemporaryURLs.ContainsKey(host) OrElse IsListed(url, host, oBeldaZoData.WhiteListURL2, oBeldaZoData.IsMatchPatternForWhiteList) Then
                Continue For
            End If
            Dim isPorn As Boolean = IsListed(url, host, oBeldaZoData.PornURL2, True)
            If (isPorn OrElse oBeldaZoData.IsBlockAllOthers OrElse IsListed(url, host, oBeldaZoData.BlockURL2, oBeldaZoData.IsMatchPatternForBlocked)) AndAlso Not IsLimitReached(isFree, blockLimit) Then
                GlobalObjects.NuUrlsBlocked += 1
                If isPorn Then GlobalObjects.NuCategoryBlocked += 1
                CountBlock(isFree, blockLimit)
                blockedURL = url
                blBlocked = True
            End If
        Next

        Dim systemCategory As Category = oBeldaZoData.GetSystemBlockingCategory()
        Dim systemPrograms As String = oBeldaZoData.GetCategoryCombined(systemCategory)
        For Each proc As Process In Process.GetProcesses()
            Try
                Dim name As String = proc.ProcessName & ".exe"
                If (libLANTETRAClient.clsMain.IsListed(name, systemPrograms, "0") OrElse libLANTETRAClient.clsMain.IsListed(name, oBeldaZoData.ProgramsStr2, If(oBeldaZoData.IsMatchPatternForPrograms, "1", "0"))) AndAlso Not IsLimitReached(isFree, blockLimit) Then
                    proc.Kill()
                    GlobalObjects.NuAppsBlocked += 1
                    CountBlock(isFree, blockLimit)
                    blBlocked = True
                End If
            Catch ex As Exception
            End Try
        Next

        If blBlocked AndAlso oBeldaZoData.IsShowNotification AndAlso IsFormAlreadyOpen(GetType(SiteBlockedMsgForm)) Is Nothing Then
            Dim frm As New SiteBlockedMsgForm
            frm.strURL = blockedURL
            Dim msg As String = String.Join(vbCrLf, {oBeldaZoData.NotificationMessage1, oBeldaZoData.NotificationMessage2, oBeldaZoData.NotificationMessage3}.Where(Function(m) m <> ""))
            If msg <> "" Then frm.Label2.Text = msg
            frm.Show()
        End If
    End Sub

    ''' <summary>
    ''' The URL a browser last showed, once: the field is emptied so the next pass does not count it
    ''' again.
    ''' </summary>
    Private Shared Function TakeURL(ByRef recentUri As Object) As String
        Dim url As String = (recentUri & "").Trim()
        recentUri = ""
        Return url
    End Function

    ''' <summary>
    ''' True when the URL or its host is on the "^"-joined list.
    ''' </summary>
    Private Shared Function IsListed(ByVal url As String, ByVal host As String, ByVal list As String, ByVal isPattern As Boolean) As Boolean
        Dim pMatch As String = If(isPattern, "1", "0")
        Return libLANTETRAClient.clsMain.IsListed(url, list, pMatch) OrElse libLANTETRAClient.clsMain.IsListed(host, list, pMatch)
    End Function

    ''' <summary>
    ''' In free mode a day allows blockLimit blocks.
    ''' </summary>
    Private Shared Function IsLimitReached(ByVal isFree As Boolean, ByVal blockLimit As Integer) As Boolean
        Return isFree AndAlso Val(GlobalObjects.ReadBlockCount()) >= blockLimit
    End Function

    ''' <summary>
    ''' Adds one to the day's block count. The block that uses up a free day's allowance reports the
    ''' free-version counters (UploadFreeData, SendEmail) and starts them again.
    ''' </summary>
    Private Shared Sub CountBlock(ByVal isFree As Boolean, ByVal blockLimit As Integer)
        Dim count As Integer = CInt(Val(GlobalObjects.ReadBlockCount())) + 1
        GlobalObjects.SaveBlockCount(count.ToString())
        If isFree AndAlso count = blockLimit Then
            Try
                Dim oApiWrapper As New APIWrapper
                oApiWrapper.UploadFreeData(GlobalSettings.AuthInfo.UserID, GlobalObjects.NuUrlsVisited, GlobalObjects.NuUrlsBlocked, GlobalObjects.NuCategoryBlocked, GlobalObjects.NuAppsBlocked)
                GlobalObjects.NuUrlsVisited = 0
                GlobalObjects.NuUrlsBlocked = 0
                GlobalObjects.NuCategoryBlocked = 0
                GlobalObjects.NuAppsBlocked = 0
                oApiWrapper.SendEmail(GlobalSettings.AuthInfo.UserID, GlobalSettings.AuthInfo.Email)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The open form of the given type, or Nothing.
    ''' </summary>
    Public Shared Function IsFormAlreadyOpen(ByVal formType As Type) As Form
        For Each frm As Form In Application.OpenForms
            If frm.GetType() Is formType Then
                Return frm
            End If
        Next
        Return Nothing
    End Function

End Class
