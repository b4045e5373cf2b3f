Imports System.Net
Imports Newtonsoft.Json
Imports System.Collections.Specialized
Imports System.Text
Imports BeldaZoTree

Public Class APIWrapper

    Private Const LoginURL = "LoginandRetreiveUser?Appname={0}&Apikey={1}&Username={2}&Password={3}&Devicename={4}"
    Private Const IsLicenseValidURL = "IsLicenseValid?Appname={0}&Apikey={1}&Username={2}&Computerid={3}"
    Private Const GetBlocks = "GetBlocksAllowed"
    Private Const SendEmailFreeHistory = "SendFreeHistory?UserID={0}&Email={1}"
    Private Const IsNewVersionAvailableURL = "IsNewVersionAvailable?Appname={0}&Apikey={1}&Oldversion={2}&Platform={3}&InstallerType={4}"
    Private Const UploadBlockingReportURL = "UploadBlockingReport"
    Private Const UploadUsageReportURL = "UploadUsageReport"
    Private Const UploadFreeUserHistory = "UpdateFreeVersionHistory?Apikey={0}&Appname={1}&Userid={2}&UrlsVisited={3}&UrlsBlocked={4}&CategoriesBlocked={5}&AppsBlocked={6}&SMSLog={7}&CallLog={8}&GeoLocation={9}"
    Private Const IsUpdateAvailableURL = "IsUpdateAvailable?Appname={0}&Apikey={1}&Computerid={2}&Userid={3}&Lastfetchdate={4}"
    Private Const MakeDefaultforThisComputerURL = "MakeDefaultforThisComputer?Appname={0}&Apikey={1}&SettingName={2}&Userid={3}&Computerid={4}"
    Private Const GetSettingsObjectURL = "GetSettingsObject?Appname={0}&Apikey={1}&Userid={2}&Settingid={3}"
    Private Const GetAmazonCredentialsURL = "GetAmazonCredentials?Appname={0}&Apikey={1}"
    Private Const GetSettingsFileURL = "GetSettingsFile?Appname={0}&Apikey={1}&Userid={2}&Computerid={3}"
    Private Const MakeandReturnDefaultSettingURL = "MakeandReturnDefaultSetting?Appname={0}&Apikey={1}&Userid={2}&Devicename={3}&Friendlyname={4}&Createnew={5}&Settingidtocopy={6}&Newname={7}&Newdesc={8}&Platform={9}"
    Private Const UpdateSettingURL = "UpdateSetting?Appname={0}&Apikey={1}&Userid={2}&Settingid={3}&Friendlyname={4}&Description={5}"
    Private Const ActivateDeviceURL = "ActivateDevice?Appname={0}&Apikey={1}&username={2}&Computername={3}"

    ' The WebClient of the call in flight, so that Abort can cancel it from another thread.
    Private client As WebClient = Nothing

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Cancels the pending call: the waiting method then fails as on a network error.
    ''' </summary>
    Public Sub Abort()
        Dim pending As WebClient = client
        If pending IsNot Nothing Then
            pending.CancelAsync()
        End If
    End Sub

    Public Function ActivateDevice(ByVal userName As String, ByVal computername As String, ByVal apiKey As String) As Integer
        Dim result As Integer = 0
        Try
            Dim fullURL As String = GlobalObjects.UsersAPIName + "/"
            fullURL += String.Format(ActivateDeviceURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), EncodeQueryValue(userName), EncodeQueryValue(computername))
            Dim response As String = GenericHTTPCall(fullURL)
            If response = "Success" Then
                result = 1
            End If
        Catch ex As Exception
            result = 0
        End Try
        Return result
    End Function

    Public Function LoginUser(ByVal Userid As String, ByVal password As String, ByVal deviceName As String, ByVal apiKey As String, ByRef userInfo As BeldaZoUserInfo) As String
        Dim result As String = ""
        Try
            Dim fullURL As String = GlobalObjects.UsersAPIName + "/"
            fullURL += String.Format(LoginURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), EncodeQueryValue(Userid), EncodeQueryValue(password), EncodeQueryValue(deviceName))
            result = GenericHTTPCall(fullURL)
            If Not String.IsNullOrEmpty(result) Then
                userInfo = JsonConvert.DeserializeObject(Of BeldaZoUserInfo)(result)
            End If
        Catch ex As Exception
            userInfo = Nothing
            result = "Failed"
        End Try
        Return result
    End Function

    Public Function IsLicenseValid(ByVal Userid As String, ByVal deviceName As String, ByVal apiKey As String) As String
        Dim result As String
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(IsLicenseValidURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), EncodeQueryValue(Userid), EncodeQueryValue(deviceName))
            result = GenericHTTPCall(fullURL)
        Catch ex As Exception
            result = "Failed"
        End Try
        Return result
    End Function

    Public Function GetBlocksAllowed() As Integer
        Dim result As Integer
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(GetBlocks)
            result = Convert.ToInt32(GenericHTTPCall(fullURL))
        Catch ex As Exception
            result = -1
        End Try
        Return result
    End Function

    Public Function SendEmail(ByVal Userid As Integer, ByVal Email As String)
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(SendEmailFreeHistory, Userid, EncodeQueryValue(Email))
            Dim result = GenericHTTPCall(fullURL)
        Catch ex As Exception

        End Try
    End Function

    Public Function IsNewVersionAvailable(ByVal oldVersion As String, ByVal platform As String, ByVal installerType As String, ByVal apiKey As String, ByRef vInfo As VersionInfoRecord) As String
        Dim result As String = ""
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(IsNewVersionAvailableURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), EncodeQueryValue(oldVersion), EncodeQueryValue(platform), EncodeQueryValue(installerType))
            result = GenericHTTPCall(fullURL)
            If Not String.IsNullOrEmpty(result) Then
                vInfo = JsonConvert.DeserializeObject(Of VersionInfoRecord)(result)
            End If
        Catch ex As Exception
            result = "Failed"
        End Try
        Return result
    End Function

    Public Function IsUpdateAvailable(ByVal computerid As String, ByVal userid As Integer, ByVal lastfetchdate As Date, ByVal apiKey As String) As String
        Dim result As String = String.Empty
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(IsUpdateAvailableURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), EncodeQueryValue(computerid), userid.ToString, lastfetchdate.ToString("dd/MM/yyyy HH:mm:ss"))
            result = GenericHTTPCall(fullURL)
        Catch ex As Exception
            result = "No"
        End Try
        Return result
    End Function

    Public Function MakeDefaultforThisComputer(ByVal settingName As String, ByVal userid As Integer, ByVal computerid As String, ByVal apiKey As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(MakeDefaultforThisComputerURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), EncodeQueryValue(settingName), userid.ToString, EncodeQueryValue(computerid))
            Dim resp As String = GenericHTTPCall(fullURL)
            If resp = "Success" Then
                result = True
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    Public Function UpdateSetting(ByVal UserID As Integer, ByVal SettingID As Integer, ByVal SettingFile() As Byte, ByVal FriendlyName As String, ByVal Description As String, ByVal apiKey As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim existingSetting As SettingsForDB = Nothing
            GetSettingsObjectWithoutStream(UserID, SettingID, apiKey, existingSetting)
            If existingSetting IsNot Nothing AndAlso Not String.IsNullOrEmpty(existingSetting.XmlFileName) AndAlso UploadS3File(existingSetting.XmlFileName, SettingFile, apiKey) Then
                If existingSetting.FriendlyName <> FriendlyName Or existingSetting.Description <> Description Then
                    Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
                    fullURL += String.Format(UpdateSettingURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), UserID.ToString, SettingID.ToString, EncodeQueryValue(FriendlyName), EncodeQueryValue(Description))
                    Dim response As String = GenericHTTPCall(fullURL)
                    If response = "Success" Then
                        result = True
                    End If
                Else
                    result = True
                End If
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    Public Function GetDefaultSettingsEx(ByVal userid As Integer, ByVal createNew As Boolean, ByVal settingID As Integer, ByVal computerid As String, ByVal newName As String, ByVal newDesc As String, ByVal apiKey As String, ByRef sett As SettingsForGUI) As String
        Dim result As String = ""
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(MakeandReturnDefaultSettingURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), userid.ToString, EncodeQueryValue(computerid), "", createNew.ToString, settingID.ToString, EncodeQueryValue(newName), EncodeQueryValue(newDesc), "1")
            result = GenericHTTPCall(fullURL)
            Dim resultSDB As SettingsForDB = Nothing
            If Not String.IsNullOrEmpty(result) Then
                resultSDB = JsonConvert.DeserializeObject(Of SettingsForDB)(result)
            End If
            If resultSDB IsNot Nothing Then
                Dim setStream() As Byte = Nothing
                setStream = DownloadS3File(resultSDB.XmlFileName, apiKey)
                If setStream IsNot Nothing Then
                    sett = New SettingsForGUI
                    sett.UserID = resultSDB.UserID
                    sett.SettingID = resultSDB.SettingID
                    sett.FriendlyName = resultSDB.FriendlyName
                    sett.Description = resultSDB.Description
                    sett.lockData = LockDataFromStream(setStream)
                End If
            End If
        Catch ex As Exception
            result = "Failed"
        End Try
        Return result
    End Function

    Public Function GetSettingsFile(ByVal computerid As String, ByVal userid As Integer, ByVal apiKey As String, ByRef sett As SettingsForGUI) As String
        Dim result As String = ""
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(GetSettingsFileURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), userid.ToString, EncodeQueryValue(computerid))
            result = GenericHTTPCall(fullURL)
            Dim resultSDB As SettingsForDB = Nothing
            If Not String.IsNullOrEmpty(result) Then
                resultSDB = JsonConvert.DeserializeObject(Of SettingsForDB)(result)
            End If
            If resultSDB IsNot Nothing Then
                Dim setStream() As Byte = Nothing
                setStream = DownloadS3File(resultSDB.XmlFileName, apiKey)
                If setStream IsNot Nothing Then
                    sett = New SettingsForGUI
                    sett.UserID = resultSDB.UserID
                    sett.SettingID = resultSDB.SettingID
                    sett.FriendlyName = resultSDB.FriendlyName
                    sett.Description = resultSDB.Description
                    sett.lockData = LockDataFromStream(setStream)
                End If
            End If
        Catch ex As Exception
            result = "Failed"
        End Try
        Return result

    End Function

    Private Function GetSettingsObjectWithoutStream(ByVal userid As Integer, ByVal settid As Integer, ByVal apiKey As String, ByRef sett As SettingsForDB) As String
        Dim result As String = ""
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(GetSettingsObjectURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), userid.ToString, settid.ToString)
            result = GenericHTTPCall(fullURL)
            sett = Nothing
            If Not String.IsNullOrEmpty(result) Then
                sett = JsonConvert.DeserializeObject(Of SettingsForDB)(result)
            End If
        Catch ex As Exception
            result = "Failed"
        End Try
        Return result
    End Function

    Public Function GetSettingsObject(ByVal userid As Integer, ByVal settid As Integer, ByVal apiKey As String, ByRef sett As SettingsForGUI) As String
        Dim result As String = ""
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(GetSettingsObjectURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey), userid.ToString, settid.ToString)
            result = GenericHTTPCall(fullURL)
            Dim resultSDB As SettingsForDB = Nothing
            If Not String.IsNullOrEmpty(result) Then
                resultSDB = JsonConvert.DeserializeObject(Of SettingsForDB)(result)
            End If
            If resultSDB IsNot Nothing Then
                Dim setStream() As Byte = Nothing
                setStream = DownloadS3File(resultSDB.XmlFileName, apiKey)
                If setStream IsNot Nothing Then
                    sett = New SettingsForGUI
                    sett.UserID = resultSDB.UserID
                    sett.SettingID = resultSDB.SettingID
                    sett.FriendlyName = resultSDB.FriendlyName
                    sett.Description = resultSDB.Description
                    sett.lockData = LockDataFromStream(setStream)
                End If
            End If
        Catch ex As Exception
            result = "Failed"
        End Try
        Return result
    End Function

    Public Function UploadBlockingReport(ByVal records As String, ByVal apiKey As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim collection As New NameValueCollection
            collection.Add("Appname", GlobalObjects.APIAppName)
            collection.Add("Apikey", apiKey)
            collection.Add("Records", records)
            Dim fullURL As String = GlobalObjects.GlobalAPIURL + GlobalObjects.ReportsAPIName + "/UploadBlockingReport"
            Dim response As String = GenericHTTPPostCall(fullURL, collection)
            If response = "Success" Then
                result = True
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    Public Function UploadUsageReport(ByVal records As String, ByVal apiKey As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim collection As New NameValueCollection
            collection.Add("Appname", GlobalObjects.APIAppName)
            collection.Add("Apikey", apiKey)
            collection.Add("Records", records)
            Dim fullURL As String = GlobalObjects.GlobalAPIURL + GlobalObjects.ReportsAPIName + "/UploadUsageReport"
            Dim response As String = GenericHTTPPostCall(fullURL, collection)
            If response = "Success" Then
                result = True
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    Public Function UploadFreeData(ByVal UserId As Integer, ByVal UrlVisited As Integer, ByVal BlockUrl As Integer,
                                   ByVal Category As Integer, ByVal Apps As Integer)
        Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
        fullURL += String.Format(UploadFreeUserHistory, GlobalObjects.APIKey, GlobalObjects.APIAppName, UserId,
                                 UrlVisited, BlockUrl, Category, Apps,
                                 0, 0, 0)
        GenericHTTPCall(fullURL)
    End Function

    Private Function GenericHTTPPostCall(ByVal url As String, ByRef paramFormatted As NameValueCollection) As String
        client = New WebClient()
        Dim backlink() As Byte = client.UploadValues(url, paramFormatted)
        Dim response As String = Encoding.UTF8.GetString(backlink)
        Return response
    End Function

    Private Function GenericHTTPCall(ByVal paramFormatted As String) As String
        paramFormatted = GlobalObjects.GlobalAPIURL + paramFormatted
        client = New WebClient()
        Return client.DownloadString(paramFormatted)
    End Function

    Private Shared Function LockDataFromStream(lockdataStream() As Byte) As BeldaZoData
        Return BeldaZoData.LoadFromXMLData(lockdataStream)
    End Function

    Private Shared Function EncodeQueryValue(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        End If
        Return Uri.EscapeDataString(value)
    End Function

    Private Function DownloadS3File(ByVal fileName As String, ByVal apiKey As String) As Byte()
        Dim b As Byte() = Nothing
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(GetAmazonCredentialsURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey))
            Dim result As String = GenericHTTPCall(fullURL)
            Dim s3cred As S3Credentials = Nothing
            If Not String.IsNullOrEmpty(result) Then
                s3cred = JsonConvert.DeserializeObject(Of S3Credentials)(result)
            End If
            If s3cred IsNot Nothing Then
                b = clsS3Handler.DownloadFilefromS3(fileName, s3cred)
                Return b
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Private Function UploadS3File(ByVal fileName As String, ByVal fileObj() As Byte, ByVal apiKey As String) As Boolean
        Try
            Dim fullURL As String = GlobalObjects.SettingsAPIName + "/"
            fullURL += String.Format(GetAmazonCredentialsURL, GlobalObjects.APIAppName, EncodeQueryValue(apiKey))
            Dim result As String = GenericHTTPCall(fullURL)
            Dim s3cred As S3Credentials = Nothing
            If Not String.IsNullOrEmpty(result) Then
                s3cred = JsonConvert.DeserializeObject(Of S3Credentials)(result)
            End If
            If s3cred IsNot Nothing Then
                Return clsS3Handler.UploadFileToS3(fileName, fileObj, s3cred)
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

End Class
