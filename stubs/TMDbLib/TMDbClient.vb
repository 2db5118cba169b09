' Stand-in for the TMDbLib package (a client of The Movie Database's web API), which the package
' registry here does not serve. It holds only the members that TmdbCastCrew calls, and asks the
' TMDb API version 3 for real.

Namespace Client

    Public Class TMDbClient
        Private Const BaseUrl As String = "https://api.themoviedb.org/3/"
        Private Shared ReadOnly m_Http As New HttpClient()
        Private ReadOnly m_ApiKey As String

        Public Sub New(apiKey As String)
            m_ApiKey = apiKey
        End Sub

        ''' <summary>
        ''' This stub takes only these four arguments; TMDbLib's SearchMovieAsync also accepts
        ''' further optional ones, such as language and a cancellation token.
        ''' </summary>
        Public Function SearchMovieAsync(query As String, page As Integer, includeAdult As Boolean, year As Integer) As Task(Of SearchContainer(Of SearchMovie))
            Dim parameters As String = String.Format("&query={0}&page={1}&include_adult={2}",
                                                     Uri.EscapeDataString(query), page, includeAdult.ToString.ToLower)
            If year > 0 Then parameters &= String.Format("&year={0}", year)
            Return GetAsync(Of SearchContainer(Of SearchMovie))("search/movie", parameters)
        End Function

        Public Function GetMovieAsync(movieId As Integer, extraMethods As MovieMethods) As Task(Of Movie)
            ' Only the exact value Credits adds anything here; TMDbLib's MovieMethods is a flags
            ' enum whose client appends each requested extra.
            Dim parameters As String = If(extraMethods = MovieMethods.Credits, "&append_to_response=credits", String.Empty)
            Return GetAsync(Of Movie)(String.Format("movie/{0}", movieId), parameters)
        End Function

        ''' <summary>
        ''' GETs the path with the API key and the other parameters, and reads the JSON answer. The
        ''' window waits on .Result, so no Await may come back to its thread.
        ''' </summary>
        Private Async Function GetAsync(Of T)(path As String, parameters As String) As Task(Of T)
            Dim url As String = String.Format("{0}{1}?api_key={2}{3}", BaseUrl, path, Uri.EscapeDataString(m_ApiKey), parameters)
            Using response As HttpResponseMessage = Await m_Http.GetAsync(url).ConfigureAwait(False)
                If Not response.IsSuccessStatusCode Then
                    Throw New HttpRequestException(String.Format("TMDb answered {0} {1}", CInt(response.StatusCode), response.ReasonPhrase))
                End If
                Dim body As String = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)
                Return JsonConvert.DeserializeObject(Of T)(body)
            End Using
        End Function

    End Class

End Namespace

Namespace Objects.General

    ''' <summary>
    ''' This container keeps only the page count and results; TMDbLib's SearchContainer also carries
    ''' the current page and total result count.
    ''' </summary>
    Public Class SearchContainer(Of T)
        <JsonProperty("total_pages")> Public Property TotalPages As Integer
        Public Property Results As New List(Of T)
    End Class

    Public Class ProductionCountry
        Public Property Name As String
    End Class

    Public Class Crew
        Public Property Name As String
        Public Property Department As String
        Public Property Job As String
    End Class

End Namespace

Namespace Objects.Search

    Public Class SearchMovie
        Public Property Id As Integer
        Public Property Title As String
        <JsonProperty("release_date")> Public Property ReleaseDate As Date?
    End Class

End Namespace

Namespace Objects.Movies

    Public Enum MovieMethods
        Credits = 1
    End Enum

    Public Class Movie
        Public Property Title As String
        <JsonProperty("poster_path")> Public Property PosterPath As String
        <JsonProperty("imdb_id")> Public Property ImdbId As String
        Public Property Runtime As Integer?
        <JsonProperty("release_date")> Public Property ReleaseDate As Date?
        <JsonProperty("production_countries")> Public Property ProductionCountries As New List(Of ProductionCountry)
        Public Property Credits As Credits
    End Class

    Public Class Credits
        Public Property Cast As New List(Of Cast)
        Public Property Crew As New List(Of Crew)
    End Class

    Public Class Cast
        Public Property Name As String
        Public Property Character As String
    End Class

End Namespace
