''' <summary>
''' The blocking engine. Here only the look-up of an open form, which the notice uses so that one
''' access request form is open at a time.
''' </summary>
Public Class clsIMLBlocker

    ''' <summary>
    ''' The open form of the given type, or Nothing.
    ''' </summary>
    Public Shared Function IsFormAlreadyOpen(ByVal formType As Type) As Form
        For Each frm As Form In Application.OpenForms
            If frm.GetType() Is formType Then
                Return frm
            End If
        Next
        Return Nothing
    End Function

End Class
