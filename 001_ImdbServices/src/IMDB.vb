' Downloads IMDb pages over HTTP and scrapes them with regular expressions into Movie and
' MoviesResultset objects. Both public entry points queue work on one shared BackgroundWorker, and
' a call made while it is busy is dropped. BW_DoWork uses the SearchType in Arguments to pick
' aSearchMovie or aGetMovieInfo and wraps the outcome in a Results tagged with the same type.
' BW_RunWorkerCompleted then raises SearchResultsDownloaded or MovieInfoDownloaded. The regex
' constants for tables, rows, links and title codes are shared by both scrapers.
Option Strict On
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Web

Public Class IMDB

#Region " Movie Info "


    ''' <summary>
    ''' One worker serves both lookups, so only one request can run at a time, and its completion
    ''' handler decides which event to raise from the returned Results.
    ''' </summary>
    Private WithEvents BWorker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Raised with the scraped Movie, or with Nothing whenever the worker threw, whichever lookup
    ''' was running.
    ''' </summary>
    Public Event MovieInfoDownloaded(ByVal M As Movie)
    ''' <summary>
    ''' The code travels as text in Arguments.Parameter and is converted back to Long in BW_DoWork;
    ''' nothing is queued while the worker is busy.
    ''' </summary>
    Public Sub GetMovieInfoAsync(ByVal Code As Long)
        If Not BWorker.IsBusy Then
            BWorker.RunWorkerAsync(New Arguments With {.Search = SearchType.Details, .Parameter = CStr(Code)})
        End If
    End Sub


    ''' <summary>
    ''' Fills a Movie section by section, each section found by a heading string and then cut with
    ''' regexes. Only the description step has a catch, so a failed download or parse elsewhere
    ''' throws to BW_DoWork.
    ''' </summary>
    Private Function aGetMovieInfo(ByVal Code As Long) As Movie

        ' The code is appended without padding, so Code 123 gives .../title/tt123.
        Dim url As String = "http://www.imdb.com/title/tt" & Code
        Dim index As Integer
        Dim html As String

        Dim indexB As Integer
        ' Interacting with IMDB

        Dim wc As New WebClient
        Dim WebContent As MemoryStream
        ' Asking for gzip lets the server compress the body; the matching decode is chosen from
        ' the response header after the download.
        wc.Headers.Add(System.Net.HttpRequestHeader.AcceptEncoding, "gzip")
        wc.Headers.Add(System.Net.HttpRequestHeader.UserAgent, "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 3.5;)")
        wc.Proxy = WindowsLive.Writer.Api.PluginHttpRequest.GetWriterProxy()

        WebContent = New MemoryStream(wc.DownloadData(url))

        ' Only gzip is asked for and decompressed. Any other response is read as plain text.
        If wc.ResponseHeaders(HttpResponseHeader.ContentEncoding) = "gzip" Then
            html = New StreamReader(New GZipStream(WebContent, CompressionMode.Decompress)).ReadToEnd()
        Else
            html = New StreamReader(WebContent).ReadToEnd()
        End If

        Dim Info As New Movie ' the movie to be returned.
        Info.ImdbID = Code
        Dim sTitle As String
        ' The backreference \1 makes the lookahead require the closing tag with the same name,
        ' title.
        sTitle = Regex.Match(html, "(?<=<(title)>).*(?=<\/\1>)").ToString ' Select everything between <title> and </title>
        ' For title text like Name (1999) this yields Name; without a space and a parenthesised
        ' year the title is empty.
        Info.Title = Regex.Match(sTitle, ".*(?=\s\(\d\d\d\d\))").ToString ' Select everything before the year
        ' The year is the four-digit number after "(". If sTitle has none, CInt("") throws and the
        ' exception leaves this function.
        Info.Year = CInt(Regex.Match(sTitle, "(?<=\()\d\d\d\d\b").ToString)


        ' Takes the text after name="poster", then the part after src=, and strips quotes and /></
        ' to leave the image address. [</a>] is a character class, so it matches any one of <, /,
        ' a or >.
        Info.ImageURL = Regex.Match(Regex.Match(html, "(?<=\b(name=""poster"")).*\b[</a>]\b").ToString, "(?<=\b(src=)).*\b(?=[</a>])").ToString.Replace("""", "").Replace("/></", "")

        Dim sRating As String
        ' Matches a rating shaped like 7.5/10: a digit, one non-word character, a digit, a slash
        ' and two digits.
        sRating = Regex.Match(html, "\b\d\W\d/\d\d").ToString
        If sRating = "" Then
            Info.Rating = 0
        Else
            ' Only the part before the slash is parsed, using invariant culture so the decimal
            ' point reads the same on any locale; 7.5/10 gives 7.5.
            Info.Rating = Double.Parse(sRating.Split("/".ToCharArray)(0), System.Globalization.CultureInfo.InvariantCulture)
        End If

        IIf(IsNumeric(sRating), sRating, 0)

        Dim TableStr As String
        ' Only the first table on the page is taken as the cast table.
        TableStr = Regex.Match(html, table_pattern).ToString

        ' Rows are matched separately by their alternating odd and even classes. Each row gives a
        ' Person from its name link, its character cell and the id in the link.
        Dim matchesO As MatchCollection = Regex.Matches(TableStr, "<tr\sclass=""odd"">(.*?)</tr>")
        Dim matchesE As MatchCollection = Regex.Matches(TableStr, "<tr\sclass=""even"">(.*?)</tr>")

        ' The id is the url text after nm with slashes removed, so /name/nm0000123/ gives 123. A
        ' link with no digits there makes the Long conversion throw.
        Dim listO = From Mtr As Match In matchesO.Cast(Of Match)()
                    Let M As Match = Regex.Match(Regex.Match(Mtr.ToString, "<td\sclass=""nm"">(.*?)</td>").ToString, a_pattern)
                    Let chr As String = Regex.Match(Mtr.ToString, "(?<=<td\sclass=""char"">)(.*?)(?=</td>)").ToString
                    Select New Person(HttpUtility.HtmlDecode(M.Groups("name").ToString), HttpUtility.HtmlDecode(chr), CType(Regex.Match(M.Groups("url").ToString, "(?<=nm).*").ToString.Replace("/", ""), Long))

        Dim listE = From Mtr As Match In matchesE.Cast(Of Match)()
                    Let M As Match = Regex.Match(Regex.Match(Mtr.ToString, "<td\sclass=""nm"">(.*?)</td>").ToString, a_pattern)
                    Let chr As String = Regex.Match(Mtr.ToString, "(?<=<td\sclass=""char"">)(.*?)(?=</td>)").ToString
                    Select New Person(HttpUtility.HtmlDecode(M.Groups("name").ToString), HttpUtility.HtmlDecode(chr), CType(Regex.Match(M.Groups("url").ToString, "(?<=nm).*").ToString.Replace("/", ""), Long))


        ' Union keeps odd rows first, then even rows, and drops entries that compare equal under
        ' Person's equality.
        Dim List = listO.Union(listE).ToList
        Dim m3 As Match
        ' A character cell can hold a link itself; when it does, only the link text is kept as the
        ' character name.
        For Each p As Person In List
            m3 = Regex.Match(p.Character, a_pattern)
            If m3.Success Then
                p.Character = m3.Groups("name").ToString
            End If
        Next
        Info.Actors = List

        ' The tagline lies between its heading and the next more-link and is taken from the second
        ' piece after splitting on CR and LF characters.
        index = html.IndexOf("<h5>Tagline:</h5>")
        If index > 0 Then indexB = html.IndexOf("<a class=""tn15more inline""", index)
        Info.Tagline = If(index > 0, html.Substring(index, indexB - index).Replace("<h5>Tagline:</h5>", "").Split(vbCrLf.ToCharArray)(1), "")
        ' start from 1 because 0 is just n empty string and there is no chance of using \r\n to separate the tagline

        'Directors
        index = If(html.IndexOf("<h5>Director:</h5>") > 0, html.IndexOf("<h5>Director:</h5>"), html.IndexOf("<h5>Directors:</h5>"))
        Dim iW As Integer = If(html.IndexOf("<h5>Writer") > 0, html.IndexOf("<h5>Writer"), html.IndexOf("<h5>Writers")) ' Position of "Writer" on the html, if there are any writers
        ' The director block starts at the singular or plural heading and ends at the writer
        ' heading, or at Plot Summary when there is no writer heading.
        indexB = If(iW > 0, iW, html.IndexOf("<h5>Plot Summary:</h5>"))

        ' Directors stays unset when either boundary is missing. Links whose text contains "more"
        ' are dropped.
        If index > 0 And indexB > 0 Then
            Dim D As MatchCollection = Regex.Matches(html.Substring(index, indexB - index), a_pattern)
            Dim list2 = (From M As Match In D.Cast(Of Match)()
                         Where Not M.Groups("name").ToString.Contains("more")
                         Select New Person(HttpUtility.HtmlDecode(M.Groups("name").ToString), CType(Regex.Match(M.Groups("url").ToString, "(?<=nm).*").ToString.Replace("/", ""), Long))).ToList

            Info.Directors = list2
        End If
        ' The indexes are reset before each section so that values from the previous section
        ' cannot bound the next search.
        index = 0 : indexB = 0

        index = html.IndexOf("<h5>Genre:</h5>")

        ' The genre block runs from its heading to the next closing div; each link's text becomes
        ' a genre, except links containing "more".
        If index > 0 Then
            indexB = html.IndexOf("</div>", index)
            Dim matches As MatchCollection = Regex.Matches(html.Substring(index, indexB - index), a_pattern)
            Dim GenreList = (From M As Match In matches.Cast(Of Match)()
                             Let Name As String = M.Groups("name").ToString
                             Where Not Name.Contains("more")
                             Select Name).ToList

            Info.Genres = GenreList

        End If

        index = 0 : indexB = 0

        ' Any failure while locating or cutting the description, such as a missing heading that
        ' gives a negative length, leaves Description empty and the rest of the Movie intact.
        Try
            ' Titles marked (VG) use the plot summary or tagline section, ending at the next
            ' closing div. Other titles prefer outline, then summary, then synopsis, ending at the
            ' next link with a class attribute or else at a closing div.
            If Info.Title.Contains("(VG)") Then
                index = If(html.IndexOf("<h5>Plot Summary:</h5>") > 0, html.IndexOf("<h5>Plot Summary:</h5>"), html.IndexOf("<h5>Tagline:</h5>"))
                If index > 0 Then indexB = html.IndexOf("</div>", index)
            Else
                index = If(html.IndexOf("<h5>Plot Outline:</h5>") > 0, html.IndexOf("<h5>Plot Outline:</h5>"), html.IndexOf("<h5>Plot Summary:</h5>"))
                If index <= 0 Then index = html.IndexOf("<h5>Plot Synopsis:</h5>")
                indexB = html.IndexOf("<a class=", index)
                If indexB <= 0 Then indexB = html.IndexOf("</div>", index)
            End If
            ' Strips a prefix as long as the outline heading plus one space, then keeps the second
            ' piece after splitting on CR and LF characters.
            Dim str As String = html.Substring(index, indexB - index).Remove(0, "<h5>Plot Outline:</h5> ".Length)

            str = str.Split(vbCrLf.ToCharArray)(1)
            str = HttpUtility.HtmlDecode(str)
            ' Placeholder texts containing "is empty" or "View full synopsis" count as no
            ' description.
            Info.Description = If(str.Contains("is empty") Or str.Contains("View full synopsis"), "", str)
        Catch ex As Exception
            Info.Description = ""
        End Try

        ' The first three-digit minute figure anywhere on the page wins. A two-digit one such as
        ' 95 min is used only when no three-digit figure is present.
        Dim sRuntime As String = Regex.Match(html, "\d\d\d\smin").ToString
        If sRuntime = "" Then sRuntime = Regex.Match(html, "\d\d\smin").ToString
        Info.Runtime = sRuntime

        index = 0 : indexB = 0
        ' Languages holds the link texts between the heading and the next closing div, or Nothing
        ' when the page has no language heading.
        index = html.IndexOf("<h5>Language:</h5>")
        If index > 0 Then
            indexB = html.IndexOf("</div>", index)
            Dim matches3 As MatchCollection = Regex.Matches(html.Substring(index, indexB - index), a_pattern)
            Dim Langs = From M1 As Match In matches3.Cast(Of Match)()
                        Select Lang = M1.Groups("name").ToString
            Info.Languages = Langs.ToArray
        Else : Info.Languages = Nothing
        End If


        Return Info

    End Function

#End Region

#Region " Find Movie "
    ''' <summary>
    ''' Lazy groups end each table or row at its first closing tag. Without RegexOptions.Singleline
    ''' the dot does not cross line breaks, so markup split over lines does not match.
    ''' </summary>
    Private Const table_pattern As String = "<table.*?>(.*?)</table>"
    Private Const tr_pattern As String = "<tr>(.*?)</tr>"
    ''' <summary>
    ''' The named groups url and name hold a link's href and its inner text, and every scraper in
    ''' this class reads them by these names.
    ''' </summary>
    Private Const a_pattern As String = "<a.*?href=[""'](?<url>.*?)[""'].*?>(?<name>.*?)</a>"
    ''' <summary>
    ''' Seven digits after two word characters, as in tt0123456, give the title code.
    ''' </summary>
    Private Const Code_regex As String = "(?<=\w\w)\d\d\d\d\d\d\d"

    ''' <summary>
    ''' Raised with the result set, or with Nothing when aSearchMovie caught an exception.
    ''' </summary>
    Public Event SearchResultsDownloaded(ByVal M As MoviesResultset)


    ''' <summary>
    ''' The two match flags travel in Arguments so the worker can pass them on to aSearchMovie.
    ''' </summary>
    Public Sub SearchMovieAsync(ByVal sMovie As String, Optional ByVal bIncludePartialMatches As Boolean = False, Optional ByVal bIncludeExactMatches As Boolean = False)


        ' If a lookup is already running, the search is dropped and no SearchResultsDownloaded
        ' event follows it.
        If Not BWorker.IsBusy Then
            BWorker.RunWorkerAsync(New Arguments With {.Search = SearchType.Movies, .Parameter = sMovie, .IncludeExactMatches = bIncludeExactMatches, .IncludePartialMatches = bIncludePartialMatches})
        End If

    End Sub

    ''' <summary>
    ''' Scans the find page in a fixed order: popular, partial, approximate, exact. GoTo skips the
    ''' steps that are not requested, and any exception makes it return Nothing.
    ''' </summary>
    Private Function aSearchMovie(ByVal sMovie As String, Optional ByVal bIncludePartialMatches As Boolean = False, Optional ByVal bIncludeExactMatches As Boolean = False) As MoviesResultset
        Dim PartialMovies As IEnumerable(Of Movie) = Nothing
        Try
            Dim StartIndex, EndIndex As Integer
            Dim Imdb_Find_Prefix As String = "http://www.imdb.com/find?s=all&q="
            Dim html As String
            Dim ResultSet As New MoviesResultset
            ' Each space-separated word is URL-encoded and followed by +, so "big fish" gives
            ' q=big+fish+.
            For Each mv As String In sMovie.Split(" ".ToCharArray)

                Imdb_Find_Prefix &= HttpUtility.UrlEncode(mv) & "+"
            Next

            Dim Find_R As WebRequest = WebRequest.Create(Imdb_Find_Prefix)
            Find_R.Headers.Add(System.Net.HttpRequestHeader.AcceptEncoding, "gzip")
            Dim Find_W As WebResponse = Find_R.GetResponse

            If Find_W.Headers(HttpResponseHeader.ContentEncoding) = "gzip" Then
                html = New StreamReader(New GZipStream(Find_W.GetResponseStream, CompressionMode.Decompress)).ReadToEnd()
            Else : html = New StreamReader(Find_W.GetResponseStream).ReadToEnd
            End If
            Find_W.Close()


            ' When the server redirects straight to a title page, the final URL holds a code. That
            ' single title is returned as an exact match, named by CapitalizeAll applied to the
            ' query, and no lists are parsed.
            If System.Text.RegularExpressions.Regex.Match(Find_W.ResponseUri.ToString, Code_regex).Success Then
                Dim movieR As New Movie(CType(Regex.Match(Find_W.ResponseUri.ToString, Code_regex).ToString, Long), CapitalizeAll(sMovie))
                ResultSet.ExactMatches.Add(movieR)
                Return ResultSet
            End If

            ' Popular titles are collected whatever the flags are; the rows come from the table
            ' between the heading and the next </p>, and image links are skipped.
            StartIndex = html.IndexOf("<b>Popular Titles</b>")
            If StartIndex > 0 Then
                EndIndex = html.IndexOf("</p>", StartIndex) ' anything beetween StartIndex &  EndIndex would be a Popular Title
                Dim pa As String = Regex.Match(html.Substring(StartIndex, EndIndex - StartIndex), table_pattern).ToString
                Dim matches1 As MatchCollection = Regex.Matches(pa, tr_pattern)

                For Each m As Match In matches1
                    ' find each Title in this set
                    For Each m1 As Match In Regex.Matches(m.ToString, a_pattern)
                        If Not m1.Groups("name").ToString.Contains("<img") Then
                            ResultSet.PopularTitles.Add(New Movie(CType(Regex.Match(m1.Groups("url").ToString, Code_regex).ToString, Long), HttpUtility.HtmlDecode(m1.Groups("name").ToString)))
                        End If
                    Next
                Next

            End If

            ' Partial Matches
            If Not bIncludePartialMatches Then
                GoTo ApproxMatches
            End If
            StartIndex = html.IndexOf("Titles (Partial Matches)")
            ' Find Matches
            If StartIndex > 0 Then
                EndIndex = html.IndexOf("</p>", StartIndex)

                Dim pa As String = Regex.Match(html.Substring(StartIndex, EndIndex - StartIndex), table_pattern).ToString
                Dim rows As MatchCollection = Regex.Matches(pa, tr_pattern)

                ' Each row yields one Movie from its first link. The query is deferred and runs
                ' only when it is stored in the result set below.
                PartialMovies = From Mtr As Match In rows.Cast(Of Match)()
                                Let M As Match = Regex.Match(Mtr.ToString, a_pattern)
                                Where Not M.Groups("name").ToString.Contains("<img")
                                Select New Movie(CType(Regex.Match(M.Groups("url").ToString, Code_regex).ToString, Long), HttpUtility.HtmlDecode(M.Groups("name").ToString))

            End If

            ' Title Matches
ApproxMatches:
            ' With no approximate section, any partial matches are stored on their own and control
            ' goes to the exact-match step.
            StartIndex = html.IndexOf("Titles (Approx Matches)")
            ' Find Matches
            If StartIndex <= 0 Then
                'Partial Match
                If Not PartialMovies Is Nothing Then ResultSet.PartialMatches = PartialMovies.ToList
                GoTo ExactMatch

            End If

            ' The end marker here is </p without the closing bracket, looser than in the other
            ' sections.
            EndIndex = html.IndexOf("</p", StartIndex)

            Dim pa2 As String = Regex.Match(html.Substring(StartIndex, EndIndex - StartIndex), table_pattern).ToString
            Dim rows2 As MatchCollection = Regex.Matches(pa2, tr_pattern)


            Dim TitleMovies = From Mtr As Match In rows2.Cast(Of Match)()
                                Let M As Match = Regex.Match(Mtr.ToString, a_pattern)
                                Where Not M.Groups("name").ToString.Contains("<img")
                                Select New Movie(CType(Regex.Match(M.Groups("url").ToString, Code_regex).ToString, Long), HttpUtility.HtmlDecode(M.Groups("name").ToString))


            ' Partial and approximate matches are merged into PartialMatches, and Union drops
            ' movies that compare equal under Movie's equality.
            If Not PartialMovies Is Nothing Then
                ResultSet.PartialMatches = PartialMovies.Union(TitleMovies).ToList

            Else : ResultSet.PartialMatches = TitleMovies.ToList
            End If

ExactMatch:
            ' Exact Matches
            If Not bIncludeExactMatches Then Return ResultSet
            ' Exact matches are read only when requested and when their section exists; otherwise
            ' the set built so far is returned.
            StartIndex = html.IndexOf("Titles (Exact Matches)")
            ' Find Matches
            If StartIndex <= 0 Then Return ResultSet

            EndIndex = html.IndexOf("</p>", StartIndex)

            Dim ExactMoviesStr As String = String.Empty

            ExactMoviesStr = Regex.Match(html.Substring(StartIndex, EndIndex - StartIndex), table_pattern).ToString
            Dim ExactMatches As MatchCollection = Regex.Matches(ExactMoviesStr, tr_pattern)

            ' MatchCollection is not generic, so Mtr is an Object here and the query relies on
            ' each match's ToString.
            Dim ExactMovies = From Mtr In ExactMatches
                                Let M As Match = Regex.Match(Mtr.ToString, a_pattern)
                                Where Not M.Groups("name").ToString.Contains("<img")
                                Select New Movie(CType(Regex.Match(M.Groups("url").ToString, Code_regex).ToString, Long), HttpUtility.HtmlDecode(M.Groups("name").ToString))
            ResultSet.ExactMatches = ExactMovies.ToList

            Return ResultSet

        Catch ex As Exception

            ' Callers get Nothing instead of an exception, and BW_RunWorkerCompleted passes it on
            ' through SearchResultsDownloaded.
            Return Nothing
        End Try

    End Function
#End Region


#Region " Background worker and common resources "


    ''' <summary>
    ''' Runs on a worker thread. aGetMovieInfo has no catch, so its exceptions reach
    ''' RunWorkerCompleted through e.Error, which then raises MovieInfoDownloaded with Nothing.
    ''' </summary>
    Private Sub BW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWorker.DoWork
        Dim args As Arguments = CType(e.Argument, Arguments)

        ' Each case tags its Results with the same SearchType, so the completion handler can cast
        ' Result back to the right type.
        Select Case args.Search
            Case SearchType.Movies
                Dim res As MoviesResultset = aSearchMovie(args.Parameter, args.IncludePartialMatches, args.IncludeExactMatches)
                e.Result = New Results With {.ResultType = SearchType.Movies, .Result = res}
            Case SearchType.Details
                ' Parameter holds the code as text set by GetMovieInfoAsync, and CType parses it
                ' back to Long.
                Dim res As Movie = aGetMovieInfo(CType(args.Parameter, Long))
                e.Result = New Results With {.ResultType = SearchType.Details, .Result = res}
        End Select
    End Sub

    ''' <summary>
    ''' On a worker error SearchResultsDownloaded is never raised, even for a search, and e.Result
    ''' is not read.
    ''' </summary>
    Private Sub BW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BWorker.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            RaiseEvent MovieInfoDownloaded(Nothing)
            Return
        End If
        Dim R As Results = CType(e.Result, Results)
        Select Case R.ResultType
            Case SearchType.Movies
                RaiseEvent SearchResultsDownloaded(CType(R.Result, MoviesResultset))
            Case SearchType.Details
                RaiseEvent MovieInfoDownloaded(CType(R.Result, Movie))
        End Select
    End Sub

    Private Structure FindCastStruct
        Dim Html As String
        Dim P As Movie
    End Structure

    ''' <summary>
    ''' Carries one request into the worker; the match flags matter only for Movies searches.
    ''' </summary>
    Private Structure Arguments
        Dim Search As SearchType
        Dim Parameter As String
        Dim IncludeExactMatches As Boolean
        Dim IncludePartialMatches As Boolean
    End Structure

    ''' <summary>
    ''' Tags both the request and its result so DoWork and RunWorkerCompleted agree on which path
    ''' ran.
    ''' </summary>
    Private Enum SearchType
        Movies = 0
        Details = 1
    End Enum

    ''' <summary>
    ''' Result is typed Object because it holds either a MoviesResultset or a Movie, chosen by
    ''' ResultType.
    ''' </summary>
    Private Structure Results
        Dim ResultType As SearchType
        Dim Result As Object
    End Structure

#End Region
End Class
