' A dialog for editing one crew member: Populate fills the name, birth year and credit boxes and
' the section and role lists from a clsCrew, and the CrewMember property builds a new clsCrew from
' what was entered. Populate must run before CrewMember is read, because the property uses the
' department and job kept from that first call. Each step reports its errors through
' clsError.ShowError instead of throwing them.
Imports System.Windows

Partial Public Class winCrewEdit

    Private m_Crew As clsCrew
    ''' <summary>
    ''' Taken from the member passed to Populate, forced True when its job is not in the role list,
    ''' and written back by CrewMember.
    ''' </summary>
    Private isSelectable As Boolean


    Sub Populate(ByVal CrewMember As clsCrew, JobFunction As clsCrewJob)

        Try

            m_Crew = CrewMember

            'Parse FirstName | MiddleName | LastName:
            Dim NameParts() As String = CrewMember.ParsedName.Split("|")

            ' ParsedName needs at least three "|" parts, so "Tom||Hanks" gives an empty middle
            ' name. With fewer parts the error is shown and the fields that follow stay empty.
            txtFirstName.Text = NameParts(0)
            txtMiddleName.Text = NameParts(1)
            txtLastName.Text = NameParts(2)

            With CrewMember

                txtBirthYear.Text = .BirthYear.ToString()
                txtCreditedAs.Text = .CreditedAs
                isSelectable = .IsSelectable

            End With

            ' The section list is filled first because the choice of roles depends on the section.
            PopulateSection(JobFunction.Department)
            PopulateRole(JobFunction.Department, JobFunction.Job)


        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub PopulateSection(pSection As String)

        Try

            For Each section As String In clsCommon.CrewSectionList

                cboSection.Items.Add(section)

                If section = pSection Then
                    cboSection.SelectedItem = section
                End If

            Next


        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub PopulateRole(pSection As String, pRole As String)

        Try

            For Each rolename In clsCommon.CrewRoleList(pSection)

                cboRole.Items.Add(rolename)

                If rolename = pRole Then
                    cboRole.SelectedItem = rolename
                End If

            Next

            ' A job missing from the list leaves no role selected, so it falls back to "Other",
            ' which selects only if the list contains it.
            If cboRole.SelectedIndex = -1 Then
                cboRole.SelectedItem = "Other"
                isSelectable = True
            End If



        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub


    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.DialogResult = True
    End Sub
    Private Sub btnCopyName_Click(sender As Object, e As RoutedEventArgs) Handles btnCopyName.Click

        ' "Tom", "" and "Hanks" give "Tom  Hanks", which becomes "Tom Hanks".
        txtCreditedAs.Text = String.Format("{0} {1} {2}", txtFirstName.Text, txtMiddleName.Text, txtLastName.Text).Trim().Replace("  ", " ")

    End Sub

    Public ReadOnly Property CrewMember As clsCrew
        Get

            Try

                'Compile FullName:
                Dim strFullName As String = String.Format("{0} {1} {2}", txtFirstName.Text, txtMiddleName.Text, txtLastName.Text)
                ' An empty middle name gives "Tom  Hanks", collapsed here to "Tom Hanks"; Trim drops
                ' the space an empty first or last name leaves, as Copy Name does.
                strFullName = strFullName.Trim().Replace("  ", " ")

                ' This uses the same "|" format that Populate splits.
                Dim strParsedName As String = String.Format("{0}|{1}|{2}", txtFirstName.Text, txtMiddleName.Text, txtLastName.Text)

                CrewMember = New clsCrew(strFullName, m_Crew.Department, m_Crew.Job)
                With CrewMember

                    'Simple Properties:
                    ' An empty or non-numeric birth year is kept as 0, unknown, as Tmdb gives none.
                    Integer.TryParse(txtBirthYear.Text, .BirthYear)
                    .CreditedAs = txtCreditedAs.Text
                    .ParsedName = strParsedName
                    .IsSelectable = isSelectable

                    'Tooltip for Credited As Name:
                    If txtCreditedAs.Text <> String.Empty Then
                        ' When the credited name is empty, these stay at the constructor's values.
                        .HasCreditedAs = True
                        .CreditedTooltip = String.Format("Credited as {0}", txtCreditedAs.Text)
                    End If

                    ' The items are plain strings, so SelectedValue is the selected string, or
                    ' Nothing when none is selected.
                    .Department = cboSection.SelectedValue
                    .Job = cboRole.SelectedValue

                End With

                Return CrewMember

            Catch ex As Exception
                clsError.ShowError(ex)
                ' Callers get Nothing when building the member fails.
                Return Nothing
            End Try

        End Get
    End Property

End Class
