' Modal progress dialog that runs a login API call on a BackgroundWorker while the caller waits
' synchronously. A public method such as LoginUser stores the call type and parameters, sets the
' status label and then blocks in ShowDialog. The Shown event starts the worker, DoWork makes the
' call and fills resultObj, and RunWorkerCompleted closes the form. Closing lets ShowDialog
' return, so the method can return resultObj. Cancel sets a flag and aborts the wrapper, and the
' completion handler then clears the results.
Imports BeldaZoTree

Public Class LoginServiceCallForm


    ''' <summary>
    ''' Created inside DoWork for each call and kept as a field so the Cancel button can abort it
    ''' from the UI thread.
    ''' </summary>
    Private wrapper As APIWrapper = Nothing
    Private m_bCancelled As Boolean
    
    Private typeOfCall As LoginFunctions
    
    Private useridParam As String
    Private passwordParam As String
    Private oldPasswordParam As String
    Private firstNameParam As String
    Private lastNameParam As String
    Private computerIDParam As String
    Private serialKeyParam As String
    Private languageParam As String
    Private productParam As String

    ''' <summary>
    ''' Filled on the worker thread and read by the calling method once ShowDialog has returned.
    ''' </summary>
    Public resultObj As Object
    Public result As Boolean

    Public Sub CallServiceMethodThread()

        ' Blocks until RunWorkerCompleted calls Close, so every parameter field must be set before
        ' this call, because Shown starts the worker immediately.
        Me.ShowDialog()

    End Sub

    Public Function LoginUser(Userid As String, password As String) As String
        Me.typeOfCall = LoginFunctions.Login
        Me.label1.Text = "Logging In..."
        Me.useridParam = Userid
        Me.passwordParam = password
        Me.CallServiceMethodThread()
        ' Either "Success", an error message, or Nothing when the call was cancelled or no
        ' computer ID was available.
        Return Me.resultObj
    End Function

    Public Function ActivateUser(Userid As String, serialKey As String, computerid As String) As Integer
        Me.typeOfCall = LoginFunctions.ActivateUser
        Me.label1.Text = "Activating user..."
        Me.useridParam = Userid
        Me.serialKeyParam = serialKey
        Me.computerIDParam = computerid
        Me.CallServiceMethodThread()
        Return resultObj
    End Function


    Public Function ActivateDevice(Userid As String, computerid As String) As Integer
        Me.typeOfCall = LoginFunctions.ActivateDevice
        Me.label1.Text = "Activating computer..."
        Me.useridParam = Userid
        Me.computerIDParam = computerid
        Me.CallServiceMethodThread()
        Return resultObj
    End Function

    Private Sub LoginServiceCallForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub LoginServiceCallForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        m_bCancelled = False
        ' Starting here rather than in Load means the dialog is already on screen when the work
        ' begins.
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    ' thread to make synchronous process appear async.
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' Without a machine ID no call is made; resultObj keeps its previous value and the
        ' completion handler just closes the dialog.
        If String.IsNullOrEmpty(GlobalSettings.AuthInfo.ComputerID) Then
            Return
        End If


        Try

            Me.wrapper = New APIWrapper
            Select Case Me.typeOfCall
                Case LoginFunctions.Login

                    Dim user As BeldaZoUserInfo = Nothing
                    Dim output As String

                    output = Me.wrapper.LoginUser(useridParam, passwordParam, GlobalSettings.AuthInfo.ComputerID, GlobalObjects.APIKey, user)
                    ' A login succeeds only when a user object came back with Status "OK"; that
                    ' user then becomes the process-wide current user.
                    If (Not user Is Nothing) AndAlso user.Status = "OK" Then
                        GlobalObjects.CurrentUserInfo = user
                        output = True
                        If Not String.IsNullOrEmpty(GlobalObjects.CurrentUserInfo.Product) Then
                            GlobalObjects.CurrentUserInfo.Product = GlobalObjects.CurrentUserInfo.Product.Trim()

                            ' Only a single-character product code is copied into
                            ' AuthInfo.Version; longer values stay on the user info alone.
                            If (GlobalObjects.CurrentUserInfo.Product.Length = 1) Then
                                GlobalSettings.AuthInfo.Version = GlobalObjects.CurrentUserInfo.Product
                            End If
                        End If
                        Me.resultObj = "Success"

                    Else

                        ' Maps the wrapper output to user-facing text: a wrong password gets a
                        ' specific message, and any other output gets the generic one.
                        If output = "Invalid password" Then
                            Me.resultObj = "Invalid User / Password combination"
                        ElseIf output = "Failed to process Api" Then
                            Me.resultObj = "Cannot get user information"
                        Else
                            Me.resultObj = "Cannot get user information"
                        End If


                    End If

            End Select

        Catch ex As Exception
            ' On an exception a login call gets the generic error text.
            Me.result = False
            If Me.typeOfCall = LoginFunctions.Login Then
                Me.resultObj = "Cannot get user information"
            End If
        End Try

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Cancellation overrides whatever DoWork produced, because the worker can still finish
        ' normally after Abort.
        If m_bCancelled = True Then
            Me.result = False
            Me.resultObj = Nothing
        End If

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        m_bCancelled = True
        If Not wrapper Is Nothing Then
            ' If Cancel is clicked before DoWork has created the wrapper, only the flag is set.
            wrapper.Abort()
        End If
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        'UpdateControls method must be called in descend method of derived class
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginServiceCallForm))

        ' Applying resources resets these controls' properties, including label1's text, so this
        ' replaces any status text set by the call methods.
        resources.ApplyResources(btnCancel, "btnCancel")
        resources.ApplyResources(label1, "label1")

    End Sub
End Class
