''' <summary>
''' Where and how to reach the S3 storage of the settings files, as the cloud API sends it.
''' </summary>
Public Class S3Credentials
    Public accessKey As String = ""
    Public secretKey As String = ""
    Public serviceURL As String = ""
    Public bucketName As String = ""
End Class
