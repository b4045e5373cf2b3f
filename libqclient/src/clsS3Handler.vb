Imports System.IO
Imports Amazon.S3
Imports Amazon.S3.Model

''' <summary>
''' Reads and writes the settings files in the S3 bucket that the cloud API names.
''' </summary>
Public Class clsS3Handler

    Private Shared Function CreateClient(ByVal cred As S3Credentials) As AmazonS3Client
        Dim config As New AmazonS3Config()
        config.ServiceURL = cred.serviceURL
        config.ForcePathStyle = True
        Return New AmazonS3Client(cred.accessKey, cred.secretKey, config)
    End Function

    Public Shared Function DownloadFilefromS3(ByVal key As String, ByVal cred As S3Credentials) As Byte()
        Using client As AmazonS3Client = CreateClient(cred)
            Using response As GetObjectResponse = client.GetObject(cred.bucketName, key)
                Dim ms As New MemoryStream()
                response.ResponseStream.CopyTo(ms)
                Return ms.ToArray()
            End Using
        End Using
    End Function

    Public Shared Function UploadFileToS3(ByVal key As String, ByVal fileObj() As Byte, ByVal cred As S3Credentials) As Boolean
        Using client As AmazonS3Client = CreateClient(cred)
            Dim request As New PutObjectRequest()
            request.BucketName = cred.bucketName
            request.Key = key
            request.InputStream = New MemoryStream(fileObj)
            request.UseChunkEncoding = False
            Dim response As PutObjectResponse = client.PutObject(request)
            Return response.HttpStatusCode = Net.HttpStatusCode.OK
        End Using
    End Function

End Class
