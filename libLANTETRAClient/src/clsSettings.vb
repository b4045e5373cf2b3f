' Fixed file locations and registry access for the client: each function returns a constant path
' or GlobalSettings.regvalue. QueryValue reads a registry value the same way as
' clsReadXML.QueryValue. xmlloc and HomeLoc return the same path.
Imports Microsoft.Win32

Public Class clsSettings

    Public Shared Function xmlloc() As String

        Return "C:/ProgramData/iml/iml.xml"
    End Function
    Public Shared Function clientXML() As String

        Return "C:/ProgramData/iml/imlshare.xml"
    End Function
    Public Shared Function HomeLoc() As String

        Return "C:/ProgramData/iml/iml.xml"
    End Function
    Public Shared Function ShareLoc() As String

        Return "C:/ProgramData/imlshare.xml"
    End Function
    Public Shared Function RegistryLoc() As String

        Return GlobalSettings.regvalue
    End Function
    Public Shared Function QueryValue(ByVal strSetting) As String
        Dim v As Object
        v = My.Computer.Registry.GetValue(GlobalSettings.regvalue, strSetting, Nothing)

        QueryValue = CStr(v)

    End Function


End Class
