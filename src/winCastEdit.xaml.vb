Imports System.Windows

Partial Public Class winCastEdit

    ''' <summary>
    ''' Copies a cast member into the boxes and check boxes; CastMember later reads everything back
    ''' from these controls, so they hold nothing of the member until this runs.
    ''' </summary>
    Sub Populate(ByVal CastMember As clsCast)

        Try

            'Parse FirstName | MiddleName | LastName:
            Dim NameParts() As String = CastMember.ParsedName.Split("|")

            ' Split keeps empty parts, so "Tom||Hanks" gives three items; a ParsedName with fewer
            ' than two "|" throws here, the error is shown and the remaining boxes stay empty.
            txtFirstName.Text = NameParts(0)
            txtMiddleName.Text = NameParts(1)
            txtLastName.Text = NameParts(2)

            With CastMember

                txtBirthYear.Text = .BirthYear.ToString()
                txtRole.Text = .Role
                txtCreditedAs.Text = .CreditedAs

                chkVoice.IsChecked = .Voice
                chkUncredited.IsChecked = .Uncredited
                chkPuppeteer.IsChecked = .Puppeteer

            End With

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' Setting DialogResult closes the modal window and makes ShowDialog return True, after
        ' which the caller reads CastMember.
        Me.DialogResult = True
    End Sub
    Private Sub btnCopyName_Click(sender As Object, e As RoutedEventArgs) Handles btnCopyName.Click

        txtCreditedAs.Text = String.Format("{0} {1} {2}", txtFirstName.Text, txtMiddleName.Text, txtLastName.Text).Trim().Replace("  ", " ")

    End Sub

    ''' <summary>
    ''' Each read builds a new clsCast from the controls and leaves the member given to Populate
    ''' untouched; on any error it shows the report and gives Nothing.
    ''' </summary>
    Public ReadOnly Property CastMember As clsCast
        Get

            Try

                'Compile FullName:
                Dim strFullName As String = String.Format("{0} {1} {2}", txtFirstName.Text, txtMiddleName.Text, txtLastName.Text)
                ' For "Tom", "" and "Hanks" the format gives "Tom  Hanks", which the Replace folds
                ' to "Tom Hanks"; an empty first or last name only leaves a space at the edge,
                ' which Trim removes.
                strFullName = strFullName.Trim().Replace("  ", " ")

                Dim strParsedName As String = String.Format("{0}|{1}|{2}", txtFirstName.Text, txtMiddleName.Text, txtLastName.Text)

                CastMember = New clsCast(strFullName, txtRole.Text)
                With CastMember

                    'Simple Properties:
                    ' An empty or non-numeric birth year is kept as 0, unknown, as Tmdb gives none.
                    Integer.TryParse(txtBirthYear.Text, .BirthYear)
                    .CreditedAs = txtCreditedAs.Text

                    .ParsedName = strParsedName
                    .Puppeteer = chkPuppeteer.IsChecked
                    .Uncredited = chkUncredited.IsChecked
                    .Voice = chkVoice.IsChecked

                    'Tooltip for Credited As Name:
                    If txtCreditedAs.Text <> String.Empty Then
                        ' These two are set only for a non-empty Credited As; otherwise they keep
                        ' whatever the new clsCast starts with.
                        .HasCreditedAs = True
                        .CreditedTooltip = String.Format("Credited as {0}", txtCreditedAs.Text)
                    End If

                End With

                Return CastMember

            Catch ex As Exception
                clsError.ShowError(ex)
                Return Nothing
            End Try

        End Get
    End Property

End Class
