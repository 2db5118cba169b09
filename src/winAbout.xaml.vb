''' <summary>
''' Shows the product name and a three-part version, Major.Minor.Build, from the assembly
''' information on load; OK just closes it.
''' </summary>
Public Class winAbout

  Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
    Me.Close()
  End Sub

  Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    With My.Application.Info
      txtProgram.Text = .ProductName
      txtVersion.Text = String.Format("Version {0}.{1}.{2}", .Version.Major, .Version.Minor, .Version.Build)
    End With
  End Sub

End Class
