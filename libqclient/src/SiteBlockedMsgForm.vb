''' <summary>
''' Message window shown for a blocked site; it closes itself when Timer1 ticks or when Label3 is
''' clicked. strURL must be set before the form loads, because Load hides the allow-access button
''' when it is empty. Clicking that button stops the timer, closes this form and opens an
''' AllowAccessForm for the same URL, unless one is already open. Exceptions while opening it are
''' swallowed.
''' </summary>
Public Class SiteBlockedMsgForm
    Public strURL As String = ""

    Private Sub Form1_Click(sender As Object, e As EventArgs) Handles Me.Click

    End Sub

    Private Sub SiteBlockedMsgForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If String.IsNullOrEmpty(strURL) Then
            btnAllowAccess.Visible = False
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        Me.Close()
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click
        Me.Close()
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub btnAllowAccess_Click(sender As Object, e As EventArgs) Handles btnAllowAccess.Click
        Timer1.Stop()
        Me.Close()
        AllowUserOption()
    End Sub

    Private Sub AllowUserOption()
        Try

            Dim existForm = clsIMLBlocker.IsFormAlreadyOpen(GetType(AllowAccessForm))
            If Not existForm Is Nothing Then
                Return
            End If

            Dim frmAllow = New AllowAccessForm
            frmAllow.URLStr = strURL
            frmAllow.Show()
        Catch ex As Exception

        End Try
    End Sub

End Class
