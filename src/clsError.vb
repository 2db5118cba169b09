Public Class clsError

    ''' <summary>
    ''' Shows the error report for the exception and waits until it is closed.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        Dim report As New winError(ex)
        report.ShowDialog()
    End Sub

End Class
