''' <summary>
''' The older enforcement engine. InternalStart hands the values clsReadXML read to Start, which
''' makes one pass over the running programs: one named on the EXE list is ended, and a window
''' whose title matches the title, porn or URL lists, and not the do-not-block list, is closed.
''' After a block, Form1 shows the notification texts when notify is "1".
''' </summary>
Public Class clsMain
    Implements IMainInterface

    Public Shared Sub InternalStart(ByVal oSettings As clsBeldaZoSettings)
        Dim oMain As IMainInterface = New clsMain
        With oSettings
            oMain.Start(.TITLEBlockString, .strAdHocURL, .gTitlePMatch, .gWebReportEnabled, .gBlockReportEnabled, .gDoNotBlockString, .gWhiteListPMatch, .gBlockAllOthers, .URLBlockString, .gPatternMatch, .gLogpath, .gReportFormat, .EXEBlockString, .strNotify, .NotificationMsg1, .NotificationMsg2, .NotificationMsg3, .strPorn, .strUsers)
        End With
    End Sub

    Public Sub Start(ByRef TITLEBlockstring As String, ByRef strAdHocURL As String, ByRef gTitlePMatch As String, ByRef gWebReportEnabled As Boolean, ByRef gBlockReportEnabled As Boolean, ByRef gDoNotBlockString As String, ByRef gWhiteListPMatch As String, ByRef gBlockAllOthers As Boolean, ByRef URLBlockString As String, ByRef gPatternMatch As String, ByRef gLogpath As String, ByRef gReportFormat As String, ByRef EXEBlockString As String, ByRef strNotify As String, ByRef NotificationMsg1 As String, ByRef NotificationMsg2 As String, ByRef NotificationMsg3 As String, ByRef strPorn As String, ByRef strUsers As String) Implements IMainInterface.Start
        Dim blBlocked As Boolean = False
        For Each proc As Process In Process.GetProcesses()
            Try
                Dim strTitle As String = proc.MainWindowTitle
                If IsListed(proc.ProcessName & ".exe", EXEBlockString, "0") Then
                    proc.Kill()
                    blBlocked = True
                ElseIf strTitle <> "" AndAlso Not IsListed(strTitle, gDoNotBlockString, gWhiteListPMatch) AndAlso
                        (IsListed(strTitle, TITLEBlockstring, gTitlePMatch) OrElse IsListed(strTitle, strPorn, "1") OrElse
                         IsListed(strTitle, URLBlockString, gPatternMatch) OrElse IsListed(strTitle, strAdHocURL, gPatternMatch)) Then
                    proc.CloseMainWindow()
                    blBlocked = True
                End If
            Catch ex As Exception
            End Try
        Next
        If blBlocked And strNotify = "1" Then
            Dim frm As New Form1
            frm.Label2.Text = NotificationMsg1
            frm.Label3.Text = NotificationMsg2
            frm.Label4.Text = NotificationMsg3
            frm.Show()
        End If
    End Sub

    Public Sub ShellProgram(ByRef Path As String) Implements IMainInterface.ShellProgram
        Process.Start(Path)
    End Sub

    ''' <summary>
    ''' True when strText matches an entry of the "^"-joined list, case ignored: anywhere in the
    ''' text when strPMatch is "1" (pattern), else the whole text (exact).
    ''' </summary>
    Public Shared Function IsListed(ByVal strText As String, ByVal strList As String, ByVal strPMatch As String) As Boolean
        For Each strEntry As String In Split(strList & "", "^")
            strEntry = Trim(strEntry)
            If strEntry = "" Then
            ElseIf strPMatch = "1" Then
                If InStr(1, strText, strEntry, CompareMethod.Text) > 0 Then Return True
            ElseIf StrComp(strText, strEntry, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
