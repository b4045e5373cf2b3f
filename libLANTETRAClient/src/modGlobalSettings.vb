Module modGlobalSettings
    Public Structure GlobalSettings
        Public Shared portal As String = "0"
        Public Shared homeloc As String = "c:/programdata/iml/iml.xml"
        Public Shared xmlloc As String = "c:/programdata/iml/iml.xml"
        Public Shared xmlloc32 As String = "c:/windows/system32/iml.xml"
        Public Shared xmlloc64 As String = "c:/windows/sysWOW64/iml.xml"
        Public Shared sys32 As String = "c:/windows/system32/"
        Public Shared sys64 As String = "c:/windows/sysWOW64/"
        Public Shared clientxml As String = "c:/programdata/iml/imlshare.xml"
        Public Shared regvalue As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\CMU"
        Public Shared commondata As String = "\iml\"
        Public Shared appdata As String = "\IM_Lock\"
        Public Shared installdir32 As String = "C:\Program Files\IM_Lock\"
        Public Shared installdir64 As String = "C:\Program Files (x86)\IM_Lock\"
        Public Shared tag As String = ""
        Public Shared username As String = ""
    End Structure
End Module
