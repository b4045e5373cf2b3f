''' <summary>
''' A settings record as the cloud API sends it; XmlFileName is the key of its file in S3.
''' </summary>
Public Class SettingsForDB
    Public UserID As Integer = -1
    Public SettingID As Integer = -1
    Public FriendlyName As String = ""
    Public Description As String = ""
    Public XmlFileName As String = ""
End Class
