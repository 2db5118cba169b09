' Searches The Movie Database by title, lists the hits, and on a double-click loads one movie's
' cast, crew and summary into tabs so that checked entries can be copied to the clipboard as XML.
' A search runs on a BackgroundWorker that pages through the results and hands a tuple back to
' RunWorkerCompleted, which fills the result list on the UI thread. Crew jobs are mapped through
' JobMap.dat and department names through Departments.dat, both read when the window loads. The
' cast and crew observable collections are shared by the list views, the edit dialogs, the
' select-all routines and the copy routines. Window opacity and topmost state follow the
' translucency menu check, the mouse position and whether the application is active.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Passed to the TMDbClient constructor when the window loads; every search and every movie
    ''' fetch goes through that one client.
    ''' </summary>
    Private Const APIKey As String = "YOUR_TMDB_API_KEY"
    ''' <summary>
    ''' Set only by SwapTransparency; while False, SetTransparency forces opacity 1 whatever the
    ''' focus or mouse position.
    ''' </summary>
    Private m_AllowTransparent As Boolean
    ''' <summary>
    ''' A new worker is created for each search in SearchTitles; because the field is WithEvents,
    ''' assigning it moves the DoWork and RunWorkerCompleted handlers to the new instance.
    ''' </summary>
    Private WithEvents m_Bgw As BackgroundWorker
    ''' <summary>
    ''' Backs lstCast; the edit dialog replaces items in place, and the collection is emptied when a
    ''' new movie is opened or a new search starts.
    ''' </summary>
    Private m_CastCollection As New ObjectModel.ObservableCollection(Of clsCast)
    Private m_Client As TMDbLib.Client.TMDbClient
    ''' <summary>
    ''' Backs lstCrew through a default view sorted by DepartmentNumber; AllCrew changes only the
    ''' items whose IsSelectable is True.
    ''' </summary>
    Private m_CrewCollection As New ObjectModel.ObservableCollection(Of clsCrew)
    ''' <summary>
    ''' Maps a TMDb department name to the name to show, read from Departments.dat; it is consulted
    ''' only for crew whose job is not in m_JobList.
    ''' </summary>
    Private m_Department As New SortedList(Of String, String)
    ''' <summary>
    ''' Delays focusing the search box after a tab change; each SelectionChanged starts it and Tick
    ''' stops it, so a burst of events is answered with a single focus.
    ''' </summary>
    Private WithEvents m_dTimer As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Number of hits kept by the last completed search, shown in txtNumHits; with NarrowSearch on
    ''' it counts only the kept titles.
    ''' </summary>
    Private m_HitCount As Integer
    ''' <summary>
    ''' Keyed by the lowercased TMDb job name; a match marks a crew member as selectable and
    ''' supplies the department and job that are written to the XML.
    ''' </summary>
    Private m_JobList As New SortedList(Of String, clsCrewJob)
    ''' <summary>
    ''' Tracked by MouseEnter and MouseLeave so that SetTransparency can use the selected opacity
    ''' while the pointer is over an inactive window.
    ''' </summary>
    Private m_MouseIsOver As Boolean
    ''' <summary>
    ''' Hits of the last completed search, in TMDb page order.
    ''' </summary>
    Private m_SearchList As List(Of clsSearchItem)
    ''' <summary>
    ''' The result-list text of the opened movie, such as "Some Title (1999)", year included; it
    ''' becomes the Title element of both copied XML fragments.
    ''' </summary>
    Private m_SelectedTitle As String
    ''' <summary>
    ''' True when the last search reported more than 40 pages; while it is set, Enter in the search
    ''' box does nothing until some other key is released.
    ''' </summary>
    Private m_TotalExceeded As Boolean

    ''' <summary>
    ''' Attached to Application.ActiveChanged at load so that opacity is recalculated when the
    ''' application gains or loses focus; the flag is ignored because SetTransparency reads
    ''' Application.IsActive itself.
    ''' </summary>
    Private Sub ActiveChanged(ByVal IsActive As Boolean)
        SetTransparency()
    End Sub

    ''' <summary>
    ''' Sets IsChecked on every cast entry; ItemsSource is detached before the loop and reattached
    ''' after it, so the list rebuilds its items and shows the new check states.
    ''' </summary>
    Private Sub AllCast(ByVal Check As Boolean)

        Try
            lstCast.ItemsSource = Nothing

            For i = 0 To m_CastCollection.Count - 1
                m_CastCollection.Item(i).IsChecked = Check
            Next

            lstCast.ItemsSource = m_CastCollection

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Works like AllCast, but entries with IsSelectable False keep their state. Reattaching the
    ''' plain collection still shows the DepartmentNumber order, because that sort was added to the
    ''' collection's default view.
    ''' </summary>
    Private Sub AllCrew(ByVal Check As Boolean)

        Try
            lstCrew.ItemsSource = Nothing

            For i = 0 To m_CrewCollection.Count - 1
                If m_CrewCollection.Item(i).IsSelectable Then
                    m_CrewCollection.Item(i).IsChecked = Check
                End If
            Next

            lstCrew.ItemsSource = m_CrewCollection

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike Enter in the search box, the button searches even when m_TotalExceeded is set.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnSearch.Click
        SearchTitles(txtTitleSearch.Text)
    End Sub

    ''' <summary>
    ''' Builds a CastInformation fragment with one Actor element per checked entry. ParsedName is
    ''' split on "|" into first, middle and last name, so "John|Q|Smith" gives FirstName John,
    ''' MiddleName Q and LastName Smith. The clipboard is written only when at least one entry is
    ''' checked; with none checked, earlier clipboard content stays as it was.
    ''' </summary>
    Private Sub CopyCast()

        Try
            Dim CheckCount As Integer = 0
            Dim CastText As New Text.StringBuilder

            CastText.AppendLine("<CastInformation>")
            CastText.AppendLine(String.Format("<Title>{0}</Title>", Security.SecurityElement.Escape(m_SelectedTitle)))
            CastText.AppendLine("<Actors>")

            For Each cast In m_CastCollection
                If cast.IsChecked Then
                    CheckCount += 1
                    Dim Name As String() = cast.ParsedName.Split("|")

                    CastText.Append("<Actor ")
                    CastText.Append(String.Format("FirstName=""{0}"" ", Name(0)))
                    CastText.Append(String.Format("MiddleName=""{0}"" ", Name(1)))
                    CastText.Append(String.Format("LastName=""{0}"" ", Name(2)))
                    CastText.Append("BirthYear=""0"" ")                             ' Not included in the Tmdb data
                    ' Quotes, ampersands and angle brackets in the role are escaped, so a role such
                    ' as Bob "The Hammer" stays inside the attribute and the XML stays well-formed.
                    CastText.Append(String.Format("Role=""{0}"" ", Security.SecurityElement.Escape(cast.Role)))
                    CastText.Append(String.Format("CreditedAs=""{0}"" ", cast.CreditedAs))
                    ' Booleans are lowercased because Boolean.ToString gives "True" and "False",
                    ' while the fragment uses "true" and "false".
                    CastText.Append(String.Format("Voice=""{0}"" ", cast.Voice.ToString.ToLower))
                    CastText.Append(String.Format("Uncredited=""{0}"" ", cast.Uncredited.ToString.ToLower))
                    CastText.Append(String.Format("Puppeteer=""{0}""", cast.Puppeteer.ToString.ToLower))
                    CastText.AppendLine("/>")

                End If
            Next

            CastText.AppendLine("</Actors>")
            CastText.AppendLine("</CastInformation>")

            If CheckCount > 0 Then
                Clipboard.SetDataObject(CastText.ToString)
            Else
                MessageBox.Show("No cast was checked", "TmdbCheck", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same pattern as CopyCast, producing Credit elements under CrewInformation.
    ''' Department and Job become CreditType and CreditSubtype, so for selectable crew these are the
    ''' values mapped from JobMap.dat or set in the crew editor.
    ''' </summary>
    Private Sub CopyCrew()

        Try
            Dim CheckCount As Integer = 0
            Dim CrewText As New Text.StringBuilder

            CrewText.AppendLine("<CrewInformation>")
            CrewText.AppendLine(String.Format("<Title>{0}</Title>", Security.SecurityElement.Escape(m_SelectedTitle)))
            CrewText.AppendLine("<Credits>")

            For Each member In m_CrewCollection
                If member.IsChecked Then

                    CheckCount += 1
                    Dim Name As String() = member.ParsedName.Split("|")

                    CrewText.Append("<Credit ")
                    CrewText.Append(String.Format("FirstName=""{0}"" ", Name(0)))
                    CrewText.Append(String.Format("MiddleName=""{0}"" ", Name(1)))
                    CrewText.Append(String.Format("LastName=""{0}"" ", Name(2)))
                    CrewText.Append(String.Format("BirthYear=""{0}"" ", member.BirthYear))         ' Not included in Tmdb
                    CrewText.Append(String.Format("CreditType=""{0}"" ", member.Department))
                    CrewText.Append(String.Format("CreditSubtype=""{0}"" ", member.Job))
                    CrewText.Append(String.Format("CreditedAs=""{0}"" ", member.CreditedAs))
                    CrewText.AppendLine("/>")

                End If
            Next

            CrewText.AppendLine("</Credits>")
            CrewText.AppendLine("</CrewInformation>")

            If CheckCount > 0 Then
                Clipboard.SetDataObject(CrewText.ToString)
            Else
                MessageBox.Show("No crew was checked", "TmdbCheck", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub imgClose_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles imgClose.MouseLeftButtonUp
        Me.Close()
    End Sub

    Private Sub imgMinimize_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles imgMinimize.MouseLeftButtonUp
        Try
            Me.WindowState = WindowState.Minimized
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the viewer by the raw wheel delta, so one notch of 120 moves the offset 120 units.
    ''' Marking the event handled keeps inner controls from scrolling it again.
    ''' </summary>
    Private Sub svwResult_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles svwResult.PreviewMouseWheel
        Try

            Dim scrollViewer As ScrollViewer = DirectCast(sender, ScrollViewer)
            scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset - e.Delta)
            e.Handled = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads Departments.dat beside the executable, one "TmdbDepartment;ShownDepartment" pair per
    ''' non-blank line. Exceptions are not caught here; they reach the Try in MainWindow_Loaded,
    ''' which then skips its remaining steps.
    ''' </summary>
    Private Sub LoadDepartmentList()

        Dim infile As String = My.Application.Info.DirectoryPath & "\Departments.dat"

        Using sr As New IO.StreamReader(infile)
            Dim line As String = sr.ReadLine

            Do Until line Is Nothing
                If Not line.Trim = String.Empty Then
                    Dim Words As String() = line.Trim.Split(";")
                    ' SortedList.Add throws on a repeated key, so each department may appear only
                    ' once in the file.
                    m_Department.Add(Words(0), Words(1))
                End If
                line = sr.ReadLine()
            Loop

        End Using

    End Sub

    ''' <summary>
    ''' Fills the info tab from a movie fetched with credits: poster, runtime, title link, countries
    ''' with year, and directors. Each part copes with its own missing value, so a movie with no
    ''' poster or release date still gets the other fields.
    ''' </summary>
    Private Sub LoadInfo(ByVal movie As TMDbLib.Objects.Movies.Movie)

        Try

            Dim ProdCountry As String
            Dim Director As New List(Of String)

            'Get the poster image file, if any
            If Not movie.PosterPath Is Nothing AndAlso Not movie.PosterPath = String.Empty Then
                ' PosterPath is appended straight after the size segment of the image address; the
                ' bitmap then loads from that URI.
                Dim imgFile As String = String.Format("https://image.tmdb.org/t/p/w600_and_h900_bestv2{0}", movie.PosterPath)
                Dim imgMedia As New BitmapImage
                imgMedia.BeginInit()
                imgMedia.UriSource = New Uri(imgFile)
                imgMedia.EndInit()
                imgPoster.Source = imgMedia
            Else
                imgPoster.Source = Nothing
            End If

            'Runtime, if listed
            If movie.Runtime.HasValue Then
                ' Runtime is in minutes and TimeSpan normalises it, so 135 is shown as 02:15:00.
                Dim ts As New TimeSpan(0, movie.Runtime.Value, 0)
                txtInfoRuntime.Text = ts.ToString
            Else
                txtInfoRuntime.Text = "not specified"
            End If

            txtInfoTitle.Text = movie.Title
            If Not movie.ImdbId = String.Empty Then
                ' The IMDb address is kept in Tag for txtInfoTitle_MouseLeftButtonDown to open.
                ' Without an id, Tag is emptied and the link styling is removed, so a click does
                ' nothing.
                txtInfoTitle.Tag = String.Format("https://www.imdb.com/title/{0}/", movie.ImdbId)
                txtInfoTitle.ToolTip = txtInfoTitle.Tag
                txtInfoTitle.TextDecorations = TextDecorations.Underline
                txtInfoTitle.Cursor = Input.Cursors.Hand
            Else
                txtInfoTitle.Tag = String.Empty
                txtInfoTitle.ToolTip = String.Empty
                txtInfoTitle.TextDecorations = Nothing
                txtInfoTitle.Cursor = Input.Cursors.Arrow
            End If

            'Production Country, if any
            ProdCountry = String.Empty
            ' Countries carry a trailing space so they sit before the year; two countries and 1999
            ' give "(France, Italy 1999)".
            If movie.ProductionCountries.Count > 0 Then
                If movie.ProductionCountries.Count = 1 Then
                    ProdCountry = String.Format("{0} ", movie.ProductionCountries.Item(0).Name)
                Else
                    Dim allList As New List(Of String)

                    For Each country In movie.ProductionCountries
                        allList.Add(country.Name)
                    Next
                    ProdCountry = String.Join(", ", allList.ToArray()) & " "
                End If
            End If

            'Release year, or 'Year unknown'
            If movie.ReleaseDate.HasValue Then
                txtInfoYear.Text = String.Format("({0}{1})", ProdCountry, movie.ReleaseDate.Value.Year.ToString)
            Else
                ' Without a release date the countries move outside the parentheses, as in "France
                ' (Year unknown)".
                txtInfoYear.Text = String.Format("{0}(Year unknown)", ProdCountry)
            End If

            ' Directors are found by an exact, case-sensitive match on the job "Director".
            For Each person In movie.Credits.Crew
                If person.Job = "Director" Then
                    Director.Add(person.Name)
                End If
            Next

            Select Case Director.Count
                Case = 0
                    txtInfoDirectors.Text = "not unspecified"
                Case = 1
                    txtInfoDirectors.Text = Director.Item(0)
                Case Else
                    txtInfoDirectors.Text = String.Join(", ", Director.ToArray)
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Reads JobMap.dat, one "job;department;mapped job" triple per non-blank line. The first field
    ''' is lowercased to match the lowercased lookup in lstResult_MouseDoubleClick. Errors are shown
    ''' here, and the entries read before the error stay in the list.
    ''' </summary>
    Private Sub LoadJobList()

        Try
            Dim infile As String = My.Application.Info.DirectoryPath & "\JobMap.dat"

            Using sr As New IO.StreamReader(infile)
                Dim line As String = sr.ReadLine

                Do Until line Is Nothing
                    If Not line.Trim = String.Empty Then
                        Dim Words As String() = line.Trim.Split(";")
                        Dim cjob As New clsCrewJob(Words(1), Words(2))
                        ' A repeated job, even one that differs only in case, makes Add throw and
                        ' ends the reading.
                        m_JobList.Add(Words(0).ToLower, cjob)
                    End If
                    line = sr.ReadLine()
                Loop

            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the cast editor on the selected entry. If the dialog is accepted, the edited object is
    ''' flagged IsEdited and replaces the original at the same index, and the ObservableCollection
    ''' updates the list.
    ''' </summary>
    Private Sub lstCast_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles lstCast.MouseDoubleClick
        Try
            If Not lstCast.SelectedIndex = -1 Then
                Dim old = DirectCast(lstCast.SelectedItem, clsCast)
                Dim ce = New winCastEdit()

                ce.Populate(old)
                If ce.ShowDialog() Then
                    Dim new_member = ce.CastMember
                    new_member.IsEdited = True

                    Dim index As Integer = m_CastCollection.IndexOf(old)

                    m_CastCollection.Item(index) = new_member

                End If
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the current department and job as a clsCrewJob, so the editor starts from the values
    ''' already shown. The accepted result replaces the old item, and the sorted view places it by
    ''' its DepartmentNumber.
    ''' </summary>
    Private Sub lstCrew_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles lstCrew.MouseDoubleClick
        Try
            If Not lstCrew.SelectedIndex = -1 Then
                Dim old = DirectCast(lstCrew.SelectedItem, clsCrew)
                Dim ce = New winCrewEdit()
                Dim cj As New clsCrewJob(old.Department, old.Job)

                ce.Populate(old, cj)
                If ce.ShowDialog() Then
                    Dim new_member = ce.CrewMember
                    new_member.IsEdited = True
                    Dim index As Integer = m_CrewCollection.IndexOf(old)

                    m_CrewCollection.Item(index) = new_member

                End If
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the double-clicked hit: the movie is fetched with credits by waiting on the task, then
    ''' the cast list, crew list and info tab are rebuilt, and the tab chosen in the settings is
    ''' shown.
    ''' </summary>
    Private Sub lstResult_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles lstResult.MouseDoubleClick

        Try
            If Not lstResult.SelectedIndex = -1 Then

                m_CastCollection.Clear()
                m_CrewCollection.Clear()

                ' Tag holds the TMDb movie id that RunWorkerCompleted stored when it built the
                ' item.
                Dim iMovieID As Integer = CType(CType(lstResult.SelectedItem, ListBoxItem).Tag, Integer)
                Dim movie = m_Client.GetMovieAsync(iMovieID, TMDbLib.Objects.Movies.MovieMethods.Credits).Result

                'Save and show the title in the tabs and in the window title bar
                m_SelectedTitle = lstResult.SelectedValue.Content
                txtMovieTitle.Text = m_SelectedTitle
                Me.Title = String.Format("TmdbCheck - {0}", m_SelectedTitle)

                'Handle the cast list
                For Each castMember In movie.Credits.Cast
                    m_CastCollection.Add(New clsCast(castMember.Name, castMember.Character))
                Next

                'Crew - parse to understand what the person actually did
                For Each crewMember In movie.Credits.Crew
                    ' Stays Nothing for a crew member whose job is unknown while
                    ' ShowNonContributable is off, so that person is left out.
                    Dim newCrewMember As clsCrew = Nothing

                    'First, check if the job is known for contributing members
                    If m_JobList.ContainsKey(crewMember.Job.ToLower) Then
                        Dim thisJob As clsCrewJob = m_JobList.Item(crewMember.Job.ToLower)
                        newCrewMember = New clsCrew(crewMember.Name, thisJob.Department, thisJob.Job)
                        newCrewMember.IsSelectable = True
                    Else
                        If clsSettings.ShowNonContributable Then
                            'Rewrite the department, if the dictionary includes it
                            Dim newdept As String
                            If m_Department.ContainsKey(crewMember.Department) Then
                                newdept = m_Department.Item(crewMember.Department)
                            Else
                                newdept = crewMember.Department
                            End If
                            newCrewMember = New clsCrew(crewMember.Name, newdept, crewMember.Job)
                            newCrewMember.IsSelectable = False
                        End If
                    End If

                    If Not newCrewMember Is Nothing Then
                        m_CrewCollection.Add(newCrewMember)
                    End If
                Next

                lstCast.ItemsSource = m_CastCollection


                ' The sort is placed on the collection's default view, so any binding to
                ' m_CrewCollection, including AllCrew reattaching it, keeps this order.
                Dim sortedView As ComponentModel.ICollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(m_CrewCollection)
                sortedView.SortDescriptions.Add(New ComponentModel.SortDescription("DepartmentNumber", ListSortDirection.Ascending))
                lstCrew.ItemsSource = sortedView

                'Finally, redirect to the requested tab
                tcMain.SelectedIndex = clsSettings.DblClickTab

                'Load the information
                LoadInfo(movie)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the TMDb client and loads both map files before any search can run. All steps share
    ''' one Try, so a failure in any of them skips the steps after it, including the settings load
    ''' and the ActiveChanged hook.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Try
            m_Client = New TMDbLib.Client.TMDbClient(APIKey)

            LoadJobList()
            LoadDepartmentList()

            clsSettings.LoadFromRegistry()
            AddHandler Application.ActiveChanged, AddressOf ActiveChanged

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Hover state matters only while translucency is on and the application is inactive.
    ''' </summary>
    Private Sub MainWindow_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles MyBase.MouseEnter
        m_MouseIsOver = True
        SetTransparency()
    End Sub

    Private Sub MainWindow_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles MyBase.MouseLeave
        m_MouseIsOver = False
        SetTransparency()
    End Sub

    ''' <summary>
    ''' Shortcuts act on the current tab: index 1 is the cast tab and index 2 the crew tab, matching
    ''' the lists each branch touches. Ctrl-A, Ctrl-C and Ctrl-U do nothing on other tabs.
    ''' </summary>
    Private Sub MainWindow_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs) Handles MyBase.PreviewKeyUp
        Try
            ' Either Ctrl key counts; Or evaluates both checks, and each only reads key state.
            If Input.Keyboard.IsKeyDown(Input.Key.LeftCtrl) Or Input.Keyboard.IsKeyDown(Input.Key.RightCtrl) Then
                Select Case e.Key
                    Case = Input.Key.A                          ' Ctrl-A : Select all
                        If tcMain.SelectedIndex = 1 Then
                            AllCast(True)
                        ElseIf tcMain.SelectedIndex = 2 Then
                            AllCrew(True)
                        End If
                    Case = Input.Key.C                          ' Ctrl-C : Copy
                        If tcMain.SelectedIndex = 1 Then
                            CopyCast()
                        ElseIf tcMain.SelectedIndex = 2 Then
                            CopyCrew()
                        End If
                    Case = Input.Key.T                          ' Ctrl-T : Translucency
                        ' The menu check is flipped first because SwapTransparency reads
                        ' mnuTranslucent.IsChecked to decide the new state.
                        mnuTranslucent.IsChecked = Not mnuTranslucent.IsChecked
                        SwapTransparency()
                    Case = Input.Key.U                          ' Ctrl-U : Unselect all
                        If tcMain.SelectedIndex = 1 Then
                            AllCast(False)
                        ElseIf tcMain.SelectedIndex = 2 Then
                            AllCrew(False)
                        End If
                End Select
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim about = New winAbout()
        about.ShowDialog()
    End Sub

    Private Sub mnuCastAll_Click(sender As Object, e As RoutedEventArgs) Handles mnuCastAll.Click
        AllCast(True)
    End Sub

    Private Sub mnuCastCopy_Click(sender As Object, e As RoutedEventArgs) Handles mnuCastCopy.Click
        CopyCast()
    End Sub

    Private Sub mnuCastNone_Click(sender As Object, e As RoutedEventArgs) Handles mnuCastNone.Click
        AllCast(False)
    End Sub

    Private Sub mnuCopyCast_Click(sender As Object, e As RoutedEventArgs) Handles mnuCopyCast.Click
        CopyCast()
    End Sub

    Private Sub mnuCopyCrew_Click(sender As Object, e As RoutedEventArgs) Handles mnuCopyCrew.Click
        CopyCrew()
    End Sub

    Private Sub mnuCrewAll_Click(sender As Object, e As RoutedEventArgs) Handles mnuCrewAll.Click
        AllCrew(True)
    End Sub

    Private Sub mnuCrewCopy_Click(sender As Object, e As RoutedEventArgs) Handles mnuCrewCopy.Click
        CopyCrew()
    End Sub

    Private Sub mnuCrewNone_Click(sender As Object, e As RoutedEventArgs) Handles mnuCrewNone.Click
        AllCrew(False)
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click

    End Sub

    ''' <summary>
    ''' Settings are written to the registry only when the dialog returns True; a cancelled or
    ''' closed dialog saves nothing.
    ''' </summary>
    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click
        Dim settings = New winSettings()

        If settings.ShowDialog() Then
            clsSettings.SaveToRegistry()
        End If

    End Sub

    ''' <summary>
    ''' SwapTransparency takes the new state from mnuTranslucent.IsChecked, not from this event.
    ''' </summary>
    Private Sub mnuTranslucent_Click(sender As Object, e As RoutedEventArgs) Handles mnuTranslucent.Click
        SwapTransparency()
    End Sub

    Private Sub m_Bgw_DoWork(sender As Object, e As DoWorkEventArgs) Handles m_Bgw.DoWork
        ' This runs on a worker thread, so results go only into this search's own list and counters,
        ' handed back in e.Result; the list is filled in RunWorkerCompleted, back on the UI thread.
        ' An earlier search that is still fetching thus never writes into a later one's results.
        Dim HitCount As Integer = 0
        Dim TotalExceeded As Boolean = False
        Dim SearchList As New List(Of clsSearchItem)
        Try
            'Process the searchstring from start to max 40 pages or max 20*40 hits

            Dim SearchText As String = e.Argument

            If Not SearchText.Trim = String.Empty Then

                Dim page As Integer = 1
                Do
                    Dim res As TMDbLib.Objects.General.SearchContainer(Of TMDbLib.Objects.Search.SearchMovie) = m_Client.SearchMovieAsync(SearchText, page, clsSettings.IncludeAdult, 0).Result

                    ' Recomputed on every page from TMDb's page total; with 55 pages it becomes
                    ' True, and the loop still stops after page 40.
                    TotalExceeded = res.TotalPages > 40

                    ' Ends once the page number passes the last page, so a 3-page result stops
                    ' when page reaches 4, and a search with no matches reports 0 pages and stops
                    ' on page 1.
                    If page > res.TotalPages Then Exit Do

                    For Each movie In res.Results
                        ' With NarrowSearch on, only titles containing the search text
                        ' (case-insensitive) are kept, and HitCount counts only those.
                        If Not clsSettings.NarrowSearch OrElse movie.Title.ToLower.Contains(SearchText.ToLower) Then
                            HitCount += 1
                            Dim hit As clsSearchItem
                            If movie.ReleaseDate.HasValue Then
                                hit = New clsSearchItem(movie.Title, movie.ReleaseDate.Value.Year, movie.Id)
                            Else
                                hit = New clsSearchItem(movie.Title, 0, movie.Id)
                            End If

                            SearchList.Add(hit)
                        End If
                    Next

                    page += 1

                Loop While page <= 40

            End If

        Catch ex As Exception
            ' Errors are reported here rather than through clsError, and the hits collected before
            ' the error are still returned.
            MessageBox.Show(ex.Message, "TmdbCheck", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        ' Set outside the Try so RunWorkerCompleted always receives a tuple, even when no page was
        ' fetched or the text was blank.
        e.Result = Tuple.Create(SearchList, HitCount, TotalExceeded)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread: stores the tuple's parts, replaces the placeholder with one
    ''' ListBoxItem per hit, and warns when TMDb reported more than 40 pages.
    ''' </summary>
    Private Sub m_Bgw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_Bgw.RunWorkerCompleted
        Try
            Dim Found As Tuple(Of List(Of clsSearchItem), Integer, Boolean) = e.Result
            m_SearchList = Found.Item1
            m_HitCount = Found.Item2
            m_TotalExceeded = Found.Item3

            lstResult.Items.Clear()

            For Each movie In m_SearchList
                Dim item As New ListBoxItem

                ' Year 0 stands for a missing release date and shows as "Title (0)"; this text is
                ' what becomes m_SelectedTitle when the item is opened.
                item.Content = String.Format("{0} ({1})", movie.Title, movie.Year)
                item.Tag = movie.ID

                lstResult.Items.Add(item)
            Next

            txtNumHits.Text = String.Format("{0} hits", m_HitCount)
            If m_TotalExceeded Then MessageBox.Show("Too many hits to fetch all from Tmdb." & vbCrLf &
                                                    "Try to limit your search", "TmdbCheck", MessageBoxButton.OK, MessageBoxImage.Exclamation)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stops first so that one burst of tab changes gives a single focus and select-all.
    ''' </summary>
    Private Sub m_dTimer_Tick(sender As Object, e As EventArgs) Handles m_dTimer.Tick
        Try

            m_dTimer.Stop()

            txtTitleSearch.Focus()
            txtTitleSearch.SelectAll()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a placeholder, starts a fresh worker with the search text, and clears the previously
    ''' opened movie right away; the hits arrive later in RunWorkerCompleted.
    ''' </summary>
    Private Sub SearchTitles(ByVal TitlePart As String)

        Try
            lstResult.Items.Clear()
            lstResult.Items.Add("*** Searching ***")
            txtNumHits.Text = String.Empty

            m_Bgw = New BackgroundWorker()
            m_Bgw.RunWorkerAsync(TitlePart)

            ClearResult()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Empties the cast, crew and info fields, but leaves txtInfoTitle's Tag and link styling and
    ''' the window title as they were.
    ''' </summary>
    Private Sub ClearResult()

        Try
            m_CastCollection.Clear()
            m_CrewCollection.Clear()

            txtInfoDirectors.Text = String.Empty
            txtInfoRuntime.Text = String.Empty
            txtInfoYear.Text = String.Empty

            txtInfoTitle.Text = String.Empty

            txtMovieTitle.Text = String.Empty
            imgPoster.Source = Nothing

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' With translucency off, opacity is 1. An active application, or an inactive one with the
    ''' mouse over the window, gets OpacitySelected; any other case gets OpacityUnselected.
    ''' </summary>
    Private Sub SetTransparency()

        Try

            If m_AllowTransparent Then
                'Get the main window active/inactive state

                If Application.IsActive = False Then
                    ' Inactive application
                    If m_MouseIsOver Then
                        ' Mouse is over the main window
                        Me.Opacity = clsSettings.OpacitySelected
                    Else
                        ' Not
                        Me.Opacity = clsSettings.OpacityUnselected
                    End If
                Else
                    'the application has focus, select active translucency
                    Me.Opacity = clsSettings.OpacitySelected
                End If
            Else
                ' Fully visible
                Me.Opacity = 1
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Turning translucency on also keeps the window above others, and turning it off restores full
    ''' opacity and normal stacking. m_AllowTransparent is set before SetTransparency runs because
    ''' SetTransparency reads it.
    ''' </summary>
    Private Sub SwapTransparency()
        Try
            If Not mnuTranslucent.IsChecked Then
                Me.Opacity = 1
                Me.Topmost = False
                m_AllowTransparent = False
            Else
                m_AllowTransparent = True
                SetTransparency()
                Me.Topmost = True
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also caps the window height at 90% of the space below its top edge: a top of 100 on a
    ''' 1080-high screen gives (1080 - 100) * 0.9 = 882.
    ''' </summary>
    Private Sub tcMain_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles tcMain.SelectionChanged
        Try
            'The function of the timer is just to filter out superfluous events
            m_dTimer.Interval = New TimeSpan(0, 0, 0, 0, 100)
            m_dTimer.Start()
            Me.MaxHeight = (SystemParameters.PrimaryScreenHeight - Me.Top) * 0.9
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The Tag set by LoadInfo holds an IMDb address, which is handed to Process.Start to open; an
    ''' empty Tag does nothing.
    ''' </summary>
    Private Sub txtInfoTitle_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles txtInfoTitle.MouseLeftButtonDown
        Try
            If Not txtInfoTitle.Tag Is Nothing AndAlso txtInfoTitle.Tag <> String.Empty Then
                Process.Start(txtInfoTitle.Tag)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enter searches only when the previous search stayed within the page limit. Any other key
    ''' clears that flag, so after a search that was too broad, editing the text or pressing any key
    ''' makes Enter work again.
    ''' </summary>
    Private Sub txtTitleSearch_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles txtTitleSearch.KeyUp

        Try
            If e.Key = Input.Key.Return Or e.Key = Input.Key.Enter Then ' Enter
                If Not m_TotalExceeded Then SearchTitles(txtTitleSearch.Text)
            Else
                m_TotalExceeded = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' DragMove needs the left button to be down, which holds here because this handler runs on
    ''' MouseLeftButtonDown.
    ''' </summary>
    Private Sub txtTitle_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles txtTitle.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
