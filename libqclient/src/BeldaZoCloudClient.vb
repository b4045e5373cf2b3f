Imports BeldaZoTree

Public Class BeldaZoCloudClient
    
    ''' <summary>
    ''' Parses the downloaded lock data bytes as XML into an BeldaZoData.
    ''' </summary>
    Private Shared Function LockDataFromStream(lockdataStream As Byte()) As BeldaZoData
        Return BeldaZoData.LoadFromXMLData(lockdataStream)
    End Function

End Class
