''' <summary>
''' Holds one cast member's name and role plus flags for display and editing; the constructor starts
''' the entry unchecked and fills ParsedName by passing the raw name through clsName.
''' </summary>
Public Class clsCast
  Public Property Name As String
  Public Property Role As String
  Public Property IsChecked As Boolean
  Public Property ParsedName As String
  Public Property CreditedAs As String
  Public Property BirthYear As Integer
  Public Property Voice As Boolean
  Public Property Uncredited As Boolean
  Public Property Puppeteer As Boolean
  Public Property IsEdited As Boolean
  Public Property HasCreditedAs As Boolean
  Public Property CreditedTooltip As String

  Public Sub New(Name As String, Role As String)
    Me.Name = Name
    Me.Role = Role
    IsChecked = False
    ParsedName = New clsName(Name).ParsedName
  End Sub
End Class
