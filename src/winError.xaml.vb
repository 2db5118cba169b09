' Shows an error report: on load it fills in program, version, time, OS and a trimmed exception
' text. The email button opens a mailto link built from those fields and closes the window either
' way.
Imports System.Windows

Public Class winError
  Private m_Ex As Exception

  Public Sub New(ex As Exception)
    InitializeComponent()
    m_Ex = ex
  End Sub

  Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
    Me.Close()
  End Sub

  Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    With My.Application.Info
      txtProgram.Text = .ProductName
      txtVersion.Text = String.Format("{0}.{1}.{2}",
                                      .Version.Major, .Version.Minor, .Version.Build)
    End With
    txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
    txtOS.Text = My.Computer.Info.OSFullName
    txtError.Text = FilterErrorText(m_Ex.ToString)

  End Sub

  Private Function FilterErrorText(ErrorText As String) As String
    ' Keeps the first line (exception type and message) plus the stack lines that point into .vb
    ' files; after splitting on carriage return each later line still starts with a line feed, so
    ' the joined text keeps its line breaks.
    Dim lines() As String = ErrorText.Split(CChar(vbCr))
    Dim sb As New System.Text.StringBuilder
    sb.Append(lines(0))
    For Each Line As String In lines
      If Line.Contains(".vb:") Then sb.Append(Line)
    Next
    Return sb.ToString()

  End Function

  Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
    Try
      Dim mailTo As String = "developer@example.com"
      Dim subject As String = String.Format("Error in {0}", txtProgram.Text)
      ' The line feeds left in the filtered text become %0D%0A, so the mailto body keeps its line
      ' breaks.
      Dim body As String = String.Format("{0} ver. {1}%0D%0ATime: {2}%0D%0AOS: {3}%0D%0A%0D%0A{4}",
                                         txtProgram.Text, txtVersion.Text,
                                         txtTime.Text, txtOS.Text,
                                         txtError.Text.Replace(vbLf, "%0D%0A"))
      Process.Start(String.Format("mailto:{0}?subject={1}&body={2}", mailTo, subject, body))
    Catch ex As Exception
      MessageBox.Show("Unable to create email")
    Finally

      Close()
    End Try
  End Sub

End Class
