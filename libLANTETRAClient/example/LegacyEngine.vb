' README example for 004: what a host program of the older blocking engine does. In the current
' folder it writes the settings file that the engine reads, c:/programdata/iml/iml.xml (under Mono a
' path relative to that folder): the <config> tree, gzip-compressed and base64-encoded, as the text
' of the <iml> root. The settings list the program named on the command line (as "sleep" for
' sleep.exe) and turn the notice on. Then it runs one pass of the engine, clsReadXML.ProcessRun,
' which ends that program and shows the "Site Blocked" notice; this prints the notice's texts and
' ends when the notice closes (a click, or after 4 s).
Imports System.IO.Compression
Imports libLANTETRAClient

Module LegacyEngine

    <STAThread>
    Sub Main(args() As String)
        ' The notification texts are read from g<lan>1 to g<lan>3, lan being the registry's language.
        Dim g As String = "g" & clsReadXML.QueryValue("lan")
        Dim config As String = "<config><application><notify>1</notify></application>" &
            "<definitions><blocknodes><blockitem><type>exe</type><blocked>1</blocked><instructions>" & args(0) &
            "</instructions></blockitem></blocknodes></definitions><titleblock/><donotblock/><reports/><active/><porn/>" &
            "<notifications><" & g & "1>" & args(0) & " is blocked.</" & g & "1><" & g & "2>Ask a parent.</" & g & "2>" &
            "<" & g & "3>This block is logged.</" & g & "3></notifications></config>"
        Dim buffer As New MemoryStream
        Using gz As New GZipStream(buffer, CompressionMode.Compress, True), writer As New StreamWriter(gz)
            writer.Write(config)
        End Using
        Directory.CreateDirectory("c:/programdata/iml")
        File.WriteAllText("c:/programdata/iml/iml.xml", "<iml>" & Convert.ToBase64String(buffer.ToArray()) & "</iml>")

        clsReadXML.ProcessRun()
        For Each notice As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Console.WriteLine(notice.Text & ": " & String.Join(" / ", {"Label1", "Label2", "Label3", "Label4"}.Select(Function(n) notice.Controls.Find(n, True)(0).Text)))
            Application.Run(notice)
        Next
    End Sub

End Module
