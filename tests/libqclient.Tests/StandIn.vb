' The tests run one at a time: they share the client's state (GlobalObjects, GlobalSettings) and forms.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers around the cloud API stand-in that stubs/start.sh starts.
''' </summary>
Module StandIn

    ''' <summary>
    ''' Signs up a new user with the given password, as the admin program's sign-up does; returns its email.
    ''' </summary>
    Function NewUser(password As String) As String
        Dim email = "user" & Guid.NewGuid().ToString("N") & "@example.com"
        Dim id = New WebClient().DownloadString(GlobalObjects.GlobalAPIURL & "IMLAdvancedUserSettings/AddNewUser?Appname=BeldaZoWindows&Username=" & email & "&Password=" & password)
        Assert.True(CInt(id) > 0)
        Return email
    End Function

    ''' <summary>
    ''' Closes any message box still open after the given time, so that a failing test ends.
    ''' </summary>
    Function CloseMessageBoxesAfter(seconds As Integer) As Timer
        Dim guard As New Timer With {.Interval = seconds * 1000}
        AddHandler guard.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name.Contains("MessageBox")).ToList()
                                       f.Close()
                                   Next
                               End Sub
        guard.Start()
        Return guard
    End Function

    Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

End Module
