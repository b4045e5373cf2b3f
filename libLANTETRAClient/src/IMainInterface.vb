''' <summary>
''' Defines the contract for a component that is started with blocking, whitelist, reporting,
''' logging and notification settings, and that can launch a program from a path.
''' </summary>
Public Interface IMainInterface
    ''' <summary>
    ''' Every argument is passed ByRef, so an implementation may overwrite the caller's variables.
    ''' </summary>
    Sub Start(ByRef TITLEBlockstring As String, ByRef strAdHocURL As String, ByRef gTitlePMatch As String, ByRef gWebReportEnabled As Boolean, ByRef gBlockReportEnabled As Boolean, ByRef gDoNotBlockString As String, ByRef gWhiteListPMatch As String, ByRef gBlockAllOthers As Boolean, ByRef URLBlockString As String, ByRef gPatternMatch As String, ByRef gLogpath As String, ByRef gReportFormat As String, ByRef EXEBlockString As String, ByRef strNotify As String, ByRef NotificationMsg1 As String, ByRef NotificationMsg2 As String, ByRef NotificationMsg3 As String, ByRef strPorn As String, ByRef strUsers As String)
    ''' <summary>
    ''' Path is ByRef too, so the caller's string may change.
    ''' </summary>
    Sub ShellProgram(ByRef Path As String)
End Interface
