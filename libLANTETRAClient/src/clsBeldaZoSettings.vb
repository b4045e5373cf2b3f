''' <summary>
''' The values clsReadXML reads from the settings XML: one field for each argument of
''' IMainInterface.Start.
''' </summary>
Public Class clsBeldaZoSettings
    Public TITLEBlockString As String = ""
    Public strAdHocURL As String = ""
    Public gTitlePMatch As String = ""
    Public gWebReportEnabled As Boolean = False
    Public gBlockReportEnabled As Boolean = False
    Public gDoNotBlockString As String = ""
    Public gWhiteListPMatch As String = ""
    Public gBlockAllOthers As Boolean = False
    Public URLBlockString As String = ""
    Public gPatternMatch As String = ""
    Public gLogpath As String = ""
    Public gReportFormat As String = ""
    Public EXEBlockString As String = ""
    Public strNotify As String = ""
    Public NotificationMsg1 As String = ""
    Public NotificationMsg2 As String = ""
    Public NotificationMsg3 As String = ""
    Public strPorn As String = ""
    Public strUsers As String = ""
End Class
