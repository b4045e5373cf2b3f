Imports BeldaZoTree
Imports libqclient

''' <summary>
''' Test form for running blocking and the scheduler by hand.
''' </summary>
Public Class DSrvForm1

    Dim oBeldaZoDataLocal As BeldaZoData = Nothing

    ''' <summary>
    ''' Fires every 3 seconds while enabled. Errors are swallowed and the next tick retries.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Try
            If oBeldaZoDataLocal.IsBeldaZoEnabled Then
                If oBeldaZoDataLocal.CheckScheduler() Then 'check scheduler if enabled
                    clsIMLBlocker.Main(oBeldaZoDataLocal, GlobalData.IsFreeVersion, GlobalObjects.BlockLimit)
                End If
            End If
        Catch oExc As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The button text is the on/off state, so renaming "Enabled" breaks the toggle.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Button1.Text = "Enabled" Then
            Timer1.Enabled = False
            Button1.Text = "Disabled - Click to Enable"
        Else
            Timer1.Enabled = True
            Button1.Text = "Enabled"
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        clsUtils.checkStart("notepad", "C:/windows/system32/notepad.exe")
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        MsgBox(IO.File.GetLastWriteTime("C:/programdata/iml/iml.xml").ToString)
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub


    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click

    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Try
            ' Passes GlobalData.BlockLimit, the value the licence check sets, and shows any error.
            clsIMLBlocker.Main(oBeldaZoDataLocal, GlobalData.IsFreeVersion, GlobalData.BlockLimit)
        Catch oExc As Exception
            MsgBox(oExc.Message)
        End Try
    End Sub


    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        MsgBox(oBeldaZoDataLocal.IsBeldaZoEnabled)
    End Sub
End Class
