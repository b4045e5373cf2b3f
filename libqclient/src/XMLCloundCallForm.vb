' A modal progress dialog that runs one cloud settings call on a background worker while the
' caller waits. A public method stores its arguments in fields, picks the call type, then shows
' the form modally. Showing the form starts the worker, which calls APIWrapper and stores
' resultObj and result. The completion handler closes the dialog, so the public method returns
' resultObj. Cancel sets a flag and aborts the wrapper, and completion then discards the result.
Imports System.ComponentModel
Public Enum CloundFunctions
    GetDefaultSettingsForUserEx
    UpdateSetting
End Enum
Public Class XMLCloundCallForm
    ''' <summary>
    ''' Kept in a field so the Cancel handler can abort the call that is running.
    ''' </summary>
    Dim wrapper As APIWrapper = Nothing
    ''' <summary>
    ''' Reset each time the form is shown and checked at completion to discard the result.
    ''' </summary>
    Private m_bCancelled As Boolean
    ''' <summary>
    ''' Selects the branch DoWork runs; the fields below carry arguments from the UI thread to the
    ''' worker.
    ''' </summary>
    Private typeOfCall As CloundFunctions
    Private useridParam As Integer
    Private settingUseridParam As Integer
    Private settingIDParam As Integer
    Private createNewSettingsParam As Boolean
    Private settingFileParam() As Byte
    Private friendlyNameParam As String
    Private descriptionParam As String
    Private dailyEmailOption As Integer
    Private dailyEmailAccount As String
    Private lastUpdateParam As DateTime
    Public resultObj As Object
    ''' <summary>
    ''' True only when the worker's call finished without throwing.
    ''' </summary>
    Public result As Boolean

    Public Sub CallServiceMethodThread()
        'now the form is also the thread 
        'see http://msdn.microsoft.com/en-us/library/etebkkf9%28vs.71%29.aspx
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns Nothing on failure or cancellation.
    ''' </summary>
    Public Function GetDefaultSettingsForUserEx(Userid As Integer, settingID As Integer, createNew As Boolean, FriendlyName As String, Description As String) As SettingsForGUI
        typeOfCall = CloundFunctions.GetDefaultSettingsForUserEx
        Me.label1.Text = "Downloading from cloud, This may take a minute or two..."
        useridParam = Userid
        settingIDParam = settingID
        createNewSettingsParam = createNew
        friendlyNameParam = FriendlyName
        descriptionParam = Description
        Me.CallServiceMethodThread()
        Return Me.resultObj
    End Function

    ''' <summary>
    ''' When resultObj is Nothing, VB converts it to False.
    ''' </summary>
    Public Function UpdateSetting(UserID As Integer, SettingID As Integer, SettingFile() As Byte, FriendlyName As String, Description As String) As Boolean
        typeOfCall = CloundFunctions.UpdateSetting
        Me.label1.Text = "Updating settings file..."
        useridParam = UserID
        settingIDParam = SettingID
        settingFileParam = SettingFile
        friendlyNameParam = FriendlyName
        descriptionParam = Description
        Me.CallServiceMethodThread()
        Return Me.resultObj
    End Function

    Private Sub XMLCloundCallForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub XMLCloundCallForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        m_bCancelled = False
        ' Starting here rather than in the method means the Close in the completion handler acts
        ' on a visible dialog.
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' With no ComputerID, no call is made and result and resultObj keep their earlier values.
        If String.IsNullOrEmpty(BeldaZoTree.GlobalSettings.AuthInfo.ComputerID) Then
            Return
        End If
        Try
            wrapper = New APIWrapper
            Select Case typeOfCall
                Case CloundFunctions.GetDefaultSettingsForUserEx
                    Dim defaultSettings As SettingsForGUI = Nothing
                    wrapper.GetDefaultSettingsEx(useridParam, createNewSettingsParam, settingIDParam, BeldaZoTree.GlobalSettings.AuthInfo.ComputerID, friendlyNameParam, descriptionParam, GlobalObjects.APIKey, defaultSettings)
                    ' Stores whatever defaultSettings holds after the wrapper call, which stays
                    ' Nothing unless the wrapper fills it.
                    Me.resultObj = defaultSettings
                Case CloundFunctions.UpdateSetting

                    Me.resultObj = wrapper.UpdateSetting(useridParam, settingIDParam, settingFileParam, friendlyNameParam, descriptionParam, GlobalObjects.APIKey)

            End Select

            Me.result = True
        Catch ex As Exception
            ' Any exception yields False with a Nothing result.
            Me.result = False
            Me.resultObj = Nothing
        End Try
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Cancellation wins even if the call completed successfully.
        If m_bCancelled Then
            Me.result = False
            Me.resultObj = Nothing
        End If
        ' Closing ends ShowDialog and hands control back to the waiting public method.
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        m_bCancelled = True
        ' Nothing if Cancel comes before the worker creates the wrapper; then only the flag
        ' discards the outcome.
        If wrapper IsNot Nothing Then
            wrapper.Abort()
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub XMLCloundCallForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

    End Sub
End Class
