Public Class clsUtils
    Public Shared Sub checkStart(ByVal ProcessNameWithoutEXE As String, ProcessFullPath As String)
        Dim foundflag As Boolean
        foundflag = False
        Dim procs() As Process = Process.GetProcessesByName(ProcessNameWithoutEXE)
        Dim proc As Process
        Dim ex As Exception
        Try
            For Each proc In procs
                If proc.MainWindowHandle <> 0 Then
                    foundflag = True
                    Exit For
                End If
            Next
            If foundflag = False Then
                Process.Start(ProcessFullPath)
            Else

            End If
        Catch ex
        End Try
    End Sub
    Public Shared Sub CopyIfMissing()
        ' Copy Service Files back if missing.
        Dim filename As String
        Dim destination As String
        Try
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "bClientPW.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "bClientPW.exe"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "imlocknet.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "imlocknet.exe"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "qClientSrvc.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "qClientSrvc.exe"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "zClientUpdateSrvc.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "zClientUpdateSrvc.exe"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "Interop.SHDocVw.dll" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "Interop.SHDocVw.dll"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "libbClientSvc.dll" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "libbClientSvc.dll"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "libBClient.dll" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "libBClient.dll"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "NDde.dll" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "NDde.dll"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "bl_uninstaller.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "bl_uninstaller.exe"  'destination dir
            If System.IO.File.Exists(destination) Then
            Else
                System.IO.File.Copy(filename, destination)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "bClientPW.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "bClientPW.exe"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "imlocknet.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "imlocknet.exe"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "qClientSrvc.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "qClientSrvc.exe"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "zClientUpdateSrvc.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "zClientUpdateSrvc.exe"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "Interop.SHDocVw.dll" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "Interop.SHDocVw.dll"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "libbClientSvc.dll" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "libbClientSvc.dll"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "libBClient.dll" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "libBClient.dll"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "NDde.dll" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "NDde.dll"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
            filename = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + modGlobalSettings.GlobalSettings.commondata + "bl_uninstaller.exe" 'sourcedir
            destination = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + modGlobalSettings.GlobalSettings.appdata + "bl_uninstaller.exe"  'destination dir
            If System.IO.File.Exists(filename) Then
            Else
                System.IO.File.Copy(destination, filename)
            End If
        Catch ex As Exception

        End Try
    End Sub
    Shared Function CheckScheduler() As Boolean
        Dim allowScan As String
        Dim day As String
        Dim dow As Integer
        Dim weekoffstr As String
        Dim starttime As Object
        Dim endtime As Object
        Dim nowtime As Object
        Dim clientxml As String
        Dim dayofweek As Integer
        Dim xmlDoc As New CHILKATXMLLib.ChilkatXml
        Dim Xnode As New CHILKATXMLLib.ChilkatXml
        Dim ex As Exception
        Try
            If clsReadXML.ReadData("application", "version") = "E" And clsReadXML.QueryValue("mode") = "C" Then
                xmlDoc.LoadXmlFile(modGlobalSettings.GlobalSettings.clientxml)
            Else
                xmlDoc.LoadXmlFile(modGlobalSettings.GlobalSettings.homeloc)
            End If
            xmlDoc.DecompressSubtree()
            clientxml = "0"
            Xnode = xmlDoc.SearchForTag(Xnode, "config")
            Xnode = xmlDoc.SearchForTag(Xnode, "timer")
            Xnode = Xnode.FindChild("ScheduleItem")
            If Xnode Is Nothing Then
                clientxml = "1"
                xmlDoc = Nothing
                Xnode = Nothing
                CheckScheduler = False
                Exit Function
            End If
            Do While Not Xnode Is Nothing
                Xnode = Xnode.FindChild("day")
                day = Xnode.Content
                Xnode = Xnode.NextSibling
                starttime = Xnode.Content
                Xnode = Xnode.NextSibling
                endtime = Xnode.Content
                weekoffstr = ""
                allowScan = "False"
                Select Case day
                    Case "Sunday"
                        dow = 1
                    Case "Monday"
                        dow = 2
                    Case "Tuesday"
                        dow = 3
                    Case "Wednesday"
                        dow = 4
                    Case "Thursday"
                        dow = 5
                    Case "Friday"
                        dow = 6
                    Case "Saturday"
                        dow = 7
                    Case "WeekDays"
                        dow = 8
                    Case "Every Day"
                        dow = 9
                        allowScan = "True"
                    Case Else
                        dow = 9
                End Select
                dayofweek = DateAndTime.Weekday(DateAndTime.Now, vbSunday)
                Select Case dow
                    Case dayofweek
                        allowScan = "True"
                    Case 8
                        If dayofweek = 1 Or dayofweek = 7 Then
                            allowScan = "False"
                        Else
                            allowScan = "True"
                        End If
                    Case 9
                        allowScan = "True"
                End Select
                If allowScan = "True" Then
                    starttime = DateTime.Parse(starttime).ToShortTimeString
                    endtime = DateTime.Parse(endtime).ToShortTimeString
                    nowtime = DateTime.Now.ToShortTimeString
                    If DateTime.Parse(nowtime).TimeOfDay >= DateTime.Parse(starttime).TimeOfDay And DateTime.Parse(nowtime).TimeOfDay <= DateTime.Parse(endtime).TimeOfDay Then
                        clientxml = "1"
                        CheckScheduler = True
                        Exit Function
                    Else
                        clientxml = "0"
                    End If
                Else
                    clientxml = "0"
                End If
                Xnode = Xnode.GetParent
                Xnode = Xnode.NextSibling
            Loop
        Catch ex
            CheckScheduler = False
            Exit Function
        End Try
        xmlDoc = Nothing
        Xnode = Nothing
        If clientxml = "1" Then
            Return True
        Else
            Return False
        End If
    End Function
    Function CheckUninstall() As Boolean
        Dim blres As Boolean
        blres = QueryValue("uninstall")
        Return blres
    End Function
    Public Shared Function QueryValue(ByVal strSetting) As String
        Dim objResults As Object
        Dim strResults As String
        objResults = My.Computer.Registry.GetValue(modGlobalSettings.GlobalSettings.regvalue, strSetting, Nothing)
        strResults = objResults
        Return strResults
    End Function
    Shared Function IsSetToRun() As Boolean
        Dim blRes As Boolean
        blRes = clsReadXML.ReadData("application", "tlnvt")
        Return blRes
    End Function

End Class
