''' <summary>
''' Shared free-mode flag, block limit and settings folder, set by CheckForExpiry and read
''' elsewhere.
''' </summary>
Public Class GlobalData

    Public Shared IsFreeVersion As Boolean = False
    Public Shared BlockLimit As Integer = -1
    Public Shared BeldaZoSettingsCommonFolder As Object = "Dratavex\\BeldaZo"
    Public Shared IsDeviceAvailable As Boolean = True

End Class
