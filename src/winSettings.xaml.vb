' Settings dialog that copies values from clsSettings into its controls on load, writes them back
' on OK and reports the outcome through DialogResult. The double-click tab choice is carried in
' m_dblClickTab from load through radio button clicks to save, since it comes from three radio
' buttons rather than one control.
Imports System.Windows
Imports System.Windows.Controls

Public Class winSettings
  Private m_dblClickTab As Integer

  Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
    Me.DialogResult = False

  End Sub

  Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
    Try
      ' CSng throws on non-numeric text before any setting is stored, and the dialog then stays open.
      Dim OpacitySelected As Single = CSng(txtTransparencySelected.Text)
      Dim OpacityUnselected As Single = CSng(txtTransparencyUnselected.Text)
      clsSettings.ShowNonContributable = chkShow.IsChecked.Value
      clsSettings.OpacitySelected = OpacitySelected
      clsSettings.OpacityUnselected = OpacityUnselected
      clsSettings.NarrowSearch = chkNarrow.IsChecked.Value
      clsSettings.DblClickTab = m_dblClickTab
      clsSettings.IncludeAdult = chkAdult.IsChecked.Value
      Me.DialogResult = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub

  Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
      txtTransparencySelected.Text = CStr(clsSettings.OpacitySelected)
      txtTransparencyUnselected.Text = CStr(clsSettings.OpacityUnselected)
      chkShow.IsChecked = clsSettings.ShowNonContributable
      chkNarrow.IsChecked = clsSettings.NarrowSearch
      chkAdult.IsChecked = clsSettings.IncludeAdult
      m_dblClickTab = clsSettings.DblClickTab
      ' Values 1 and 2 select Cast and Crew; any other stored value, including 0, falls back to
      ' Info.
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
    ' CInt reads the clicked button's Tag as the tab number that OK later stores, so each Tag must
    ' be numeric text that matches the values mapped on load.
    m_dblClickTab = CInt(rbo.Tag)
  End Sub

End Class
