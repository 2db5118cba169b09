''' <summary>
''' Hold crew credits, job pairs, parsed names and search results. Building a crew entry parses its
''' name into a first|middle|last key and ranks its department by its position in the shared crew
''' section list. An unknown department, or a failed lookup, ranks 9.
''' </summary>
Public Class clsCrew
    Public Property Department As String
    Public Property Job As String
    Public Property Name As String
    Public Property IsChecked As Boolean
    Public Property IsSelectable As Boolean
    Public Property ParsedName As String
    Public Property BirthYear As Integer
    Public Property CreditedAs As String
    Public Property IsEdited As Boolean
    Public Property DepartmentNumber As Integer
    Public Property HasCreditedAs As Boolean
    Public Property CreditedTooltip As String

    Public Sub New(Name As String, Department As String, Job As String)
        Me.Department = Department
        Me.Job = Job
        Me.Name = Name
        ' A null name leaves ParsedName empty, because the parser catches the failure and reports
        ' it.
        Me.ParsedName = New clsName(Name).ParsedName
        Me.IsChecked = False
        Me.IsSelectable = False
        Me.DepartmentNumber = GetOrder(Department)
    End Sub

    Private Function GetOrder(Department As String) As Integer

        Dim ret As Integer
        Try
            ' The rank is the department's zero-based position in the list, so the first section
            ' ranks 0.
            Dim index = clsCommon.CrewSectionList.IndexOf(Department)
            If index = -1 Then index = 9
            ret = index
        Catch ex As Exception
            clsError.ShowError(ex)
            ret = 9
        End Try
        Return ret

    End Function
End Class
Public Class clsCrewJob
    Public Department As String
    Public Job As String
    Public Sub New(Department As String, Job As String)
        Me.Department = Department
        Me.Job = Job
    End Sub
End Class
Public Class clsName
    Public FirstName As String
    Public MiddleName As String
    Public LastName As String
    Public ParsedName As String

    Public Sub New(Fullname As String)

        FirstName = String.Empty
        MiddleName = String.Empty
        LastName = String.Empty
        ParsedName = String.Empty
        Try
            ' Split with no arguments splits on whitespace and keeps the empty entries between
            ' repeated spaces, so "Ann  Lee" gives three words and an empty middle name.
            Dim arrWords() As String = Fullname.Split
            Select Case arrWords.Count
                Case 1
                    FirstName = Fullname
                Case 2
                    FirstName = arrWords(0)
                    LastName = arrWords(1)
                Case 0
                    ' Do nothing
                Case Else
                    ' For "Mary Ann Lee Smith", the first and last words are blanked and the rest
                    ' are joined to " Ann Lee ", which is trimmed to "Ann Lee".
                    FirstName = arrWords(0)
                    LastName = arrWords(arrWords.Count - 1)
                    arrWords(0) = String.Empty
                    arrWords(arrWords.Count - 1) = String.Empty
                    MiddleName = String.Join(" ", arrWords).Trim
            End Select
            ' The pipes keep the three parts apart, so "Mary Smith" gives "Mary||Smith".
            ParsedName = $"{FirstName}|{MiddleName}|{LastName}"
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub
End Class
Public Class clsSearchItem
    Public Title As String
    Public Year As Integer
    Public ID As Integer

    Public Sub New(Title As String, Year As Integer, ID As Integer)
        Me.Title = Title
        Me.Year = Year
        Me.ID = ID
    End Sub
End Class
