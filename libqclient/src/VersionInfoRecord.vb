''' <summary>
''' The newer version the cloud API offers: its number and where its installer is.
''' </summary>
Public Class VersionInfoRecord
    Public versionStr As String = ""
    Public downloadURL As String = ""
End Class
