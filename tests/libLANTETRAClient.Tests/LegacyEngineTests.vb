Imports System.IO.Compression
Imports libLANTETRAClient
Imports Microsoft.Win32

' The legacy engine reads fixed Windows paths; under Mono "c:/programdata/iml/iml.xml" and
' "C:\ProgramData\iml\iml.xml" are relative paths, so each test runs in a scratch folder where
' both name one file (through links, as Windows ignores case). Registry values the code reads
' are set and put back.
Public Class LegacyEngineTests
    Implements IDisposable

    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "lantetra-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_oldDir As String = Environment.CurrentDirectory
    Private ReadOnly m_saved As New Dictionary(Of String, Object)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(m_dir, "c:/programdata/iml"))
        Environment.CurrentDirectory = m_dir
        Process.Start("ln", "-s c: C:").WaitForExit()
        Process.Start("ln", "-s programdata c:/ProgramData").WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key = Registry.LocalMachine.CreateSubKey("Software\Microsoft\CMU")
            For Each kv In m_saved
                If kv.Value Is Nothing Then key.DeleteValue(kv.Key, False) Else key.SetValue(kv.Key, kv.Value)
            Next
        End Using
        Environment.CurrentDirectory = m_oldDir
        Directory.Delete(m_dir, True)
    End Sub

    Private Sub SetRegistry(name As String, value As String)
        Using key = Registry.LocalMachine.CreateSubKey("Software\Microsoft\CMU")
            If Not m_saved.ContainsKey(name) Then m_saved(name) = key.GetValue(name)
            key.SetValue(name, value)
        End Using
    End Sub

    ' Writes the settings as the program keeps them: the <config> tree gzip-compressed and
    ' base64-encoded in the root's text.
    Private Sub WriteSettings(config As String)
        Dim buffer As New MemoryStream
        Using gz As New GZipStream(buffer, CompressionMode.Compress, True), writer As New StreamWriter(gz)
            writer.Write("<config>" & config & "</config>")
        End Using
        Dim xml As String = "<iml>" & Convert.ToBase64String(buffer.ToArray()) & "</iml>"
        File.WriteAllText("c:/programdata/iml/iml.xml", xml)
    End Sub

    Private Function StartProbe(name As String) As Process
        Dim exe As String = Path.Combine(m_dir, name)
        File.Copy("/bin/sleep", exe)
        Process.Start("chmod", "+x " & exe).WaitForExit()
        Return Process.Start(exe, "60")
    End Function

    <Fact>
    Public Sub ProcessRunEndsBlockedProgramsAndShowsTheNotice()
        SetRegistry("lan", "9")
        WriteSettings("<application><notify>1</notify><PTB>lantetraptb.exe</PTB></application>" &
            "<definitions><blocknodes>" &
            "<blockitem><type>exe</type><blocked>1</blocked><instructions>LantetraItem</instructions></blockitem>" &
            "<blockitem><type>exe</type><blocked>0</blocked><instructions>lantetrafree</instructions></blockitem>" &
            "</blocknodes></definitions><titleblock/><donotblock/><reports/><active/><porn/>" &
            "<notifications><g91>Blocked by settings</g91><g92>Ask a parent</g92><g93>Logged</g93></notifications>")
        Dim item = StartProbe("lantetraitem"), ptb = StartProbe("lantetraptb"), free = StartProbe("lantetrafree")
        Try
            clsReadXML.ProcessRun()

            Assert.True(item.WaitForExit(5000))
            Assert.True(ptb.WaitForExit(5000))
            Assert.False(free.HasExited)
            Dim notice As Form = Application.OpenForms.OfType(Of Form1)().Single()
            Assert.Equal({"Blocked by settings", "Ask a parent", "Logged"},
                {"Label2", "Label3", "Label4"}.Select(Function(n) notice.Controls.Find(n, True)(0).Text))
            notice.Close()
        Finally
            For Each p In {item, ptb, free}
                If Not p.HasExited Then p.Kill()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub CheckSchedulerIsTrueOnlyInsideAScheduleItem()
        Dim tomorrow As String = Date.Today.AddDays(1).DayOfWeek.ToString()
        WriteSettings("<timer><ScheduleItem><day>" & tomorrow & "</day><starttime>00:00</starttime><endtime>23:59</endtime></ScheduleItem></timer>")
        Assert.False(clsUtils.CheckScheduler())

        WriteSettings("<timer><ScheduleItem><day>" & tomorrow & "</day><starttime>00:00</starttime><endtime>23:59</endtime></ScheduleItem>" &
            "<ScheduleItem><day>Every Day</day><starttime>00:00</starttime><endtime>23:59</endtime></ScheduleItem></timer>")
        Assert.True(clsUtils.CheckScheduler())
    End Sub

    <Fact>
    Public Sub CheckStartStartsAProgramThatIsNotRunning()
        Dim script As String = Path.Combine(m_dir, "lantetrastart")
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch started" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()

        clsUtils.checkStart("lantetrastart", script)

        Dim waited As Integer = 0
        Do Until File.Exists("started") OrElse waited > 5000
            Threading.Thread.Sleep(100) : waited += 100
        Loop
        Assert.True(File.Exists("started"))
    End Sub

    <Fact>
    Public Sub CopyIfMissingCopiesServiceFilesBackToProgramData()
        ' Under Mono ProgramData is /usr/share and Program Files is "", so the two folders are
        ' /usr/share/iml and /IM_Lock.
        Dim source As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "/iml"
        Dim installed As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "/IM_Lock"
        Dim names = {"bClientPW.exe", "imlocknet.exe", "qClientSrvc.exe", "zClientUpdateSrvc.exe", "Interop.SHDocVw.dll",
                     "libbClientSvc.dll", "libBClient.dll", "NDde.dll", "bl_uninstaller.exe"}
        Dim created = {source, installed}.Where(Function(d) Not Directory.Exists(d)).ToList()
        Dim copied = names.Where(Function(n) Not File.Exists(source & "/" & n)).ToList()
        Try
            Directory.CreateDirectory(source)
            Directory.CreateDirectory(installed)
            For Each name In names.Where(Function(n) Not File.Exists(installed & "/" & n))
                File.WriteAllText(installed & "/" & name, name)
                If Not created.Contains(installed) Then created.Add(installed & "/" & name)
            Next

            clsUtils.CopyIfMissing()

            Assert.All(copied, Sub(n) Assert.Equal(File.ReadAllText(installed & "/" & n), File.ReadAllText(source & "/" & n)))
        Finally
            For Each n In copied
                File.Delete(source & "/" & n)
            Next
            For Each p In created
                If Directory.Exists(p) Then Directory.Delete(p, True) Else File.Delete(p)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub UninstallAndRunFlagsAreRead()
        SetRegistry("uninstall", "1")
        WriteSettings("<application><tlnvt>1</tlnvt></application>")
        Assert.True(New clsUtils().CheckUninstall())
        Assert.True(clsUtils.IsSetToRun())
    End Sub
End Class
