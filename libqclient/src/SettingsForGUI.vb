Imports System.IO
Imports BeldaZoTree

''' <summary>
''' One cloud settings record as the client works on it: the record's fields and its BeldaZoData.
''' </summary>
Public Class SettingsForGUI
    Public UserID As Integer = -1
    Public SettingID As Integer = -1
    Public FriendlyName As String = ""
    Public Description As String = ""
    Public lockData As BeldaZoData = New BeldaZoData()

    ''' <summary>
    ''' The settings as the compressed XML kept in the cloud, or Nothing if they cannot be saved.
    ''' </summary>
    Public Function LockDataAsStream() As Byte()
        Dim memStream As New MemoryStream()
        If BeldaZoData.SaveToXMLData(lockData, memStream) Then
            Return memStream.ToArray()
        End If
        Return Nothing
    End Function
End Class
