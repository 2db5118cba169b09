' Mirrors application activation into the shared IsActive flag, raising ActiveChanged with the new
' value whenever the Activated or Deactivated event fires.
Imports System.Windows

Public Class Application
  Public Shared IsActive As Boolean
  Public Shared Event ActiveChanged(IsActive As Boolean)

  Private Sub Application_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    IsActive = True

    RaiseEvent ActiveChanged(IsActive)

  End Sub

  Private Sub Application_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
    IsActive = False
    RaiseEvent ActiveChanged(IsActive)

  End Sub

End Class
