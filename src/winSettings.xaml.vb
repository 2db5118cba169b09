Imports System.Windows
Imports System.Windows.Controls

Public Class winSettings
  Private m_dblClickTab As Integer

  Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
    Me.DialogResult = False

  End Sub

  Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
    Try
      clsSettings.ShowNonContributable = chkShow.IsChecked.Value
      ' CSng throws on non-numeric text, and the settings before it are already stored while the
      ' ones after it are not.
      clsSettings.OpacitySelected = CSng(txtTransparencySelected.Text)
      clsSettings.OpacityUnselected = CSng(txtTransparencyUnselected.Text)
      clsSettings.NarrowSearch = chkNarrow.IsChecked.Value
      clsSettings.DblClickTab = m_dblClickTab
      clsSettings.IncludeAdult = chkAdult.IsChecked.Value
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    Me.DialogResult = True

  End Sub

  Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
      txtTransparencySelected.Text = CStr(clsSettings.OpacitySelected)
      txtTransparencyUnselected.Text = CStr(clsSettings.OpacityUnselected)
      chkShow.IsChecked = clsSettings.ShowNonContributable
      chkNarrow.IsChecked = clsSettings.NarrowSearch
      chkAdult.IsChecked = clsSettings.IncludeAdult
      m_dblClickTab = clsSettings.DblClickTab
      ' Any stored value other than 1 or 2 checks Info, but m_dblClickTab keeps that value until a
      ' button is clicked.
      Select Case m_dblClickTab
        Case 1
          rboCast.IsChecked = True
        Case 2
          rboCrew.IsChecked = True
        Case Else
          rboInfo.IsChecked = True
      End Select
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub

  Private Sub rboTabs_Click(sender As Object, e As RoutedEventArgs) Handles rboInfo.Click, rboCrew.Click, rboCast.Click
    Dim rbo As RadioButton = CType(e.Source, RadioButton)
    ' Tag values in the XAML must match the cases in winSettings_Loaded.
    m_dblClickTab = CInt(rbo.Tag)
  End Sub

End Class
