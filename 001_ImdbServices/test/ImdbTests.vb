Imports System.Net
Imports System.Threading
Imports Xunit

''' <summary>Starts the film site stand-in on a free loopback port and sends the library's requests to it.</summary>
Public Class SiteFixture
    Implements IDisposable
    ''' <summary>
    ''' Created and started once by the constructor, and stopped in Dispose.
    ''' </summary>
    Public ReadOnly Site As ImdbSite.Site

    Public Sub New()
        ' Binding to port 0 lets the system choose a free loopback port; the listener is stopped
        ' straight away so the site can bind that same port.
        Dim Listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Site = New ImdbSite.Site(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalog.txt"))
        Site.Start(Port)
        ' DefaultWebProxy is process-wide, so every WebRequest made afterwards without its own
        ' proxy is sent to the local site on that port.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Site.Stop()
    End Sub
End Class

''' <summary>
''' Through IClassFixture, a single SiteFixture is created before this class's tests and disposed
''' after all of them, so they all share the site and the proxy setting.
''' </summary>
Public Class ImdbTests
    Implements IClassFixture(Of SiteFixture)

    ''' <summary>
    ''' Each call uses a fresh IMDB and blocks for up to 30 seconds on the event; it returns
    ''' whatever the event carried, including Nothing when the search failed.
    ''' </summary>
    Private Function Search(ByVal sText As String) As MoviesResultset
        Dim Lookup As New IMDB
        Dim Result As MoviesResultset = Nothing
        Dim Done As New ManualResetEvent(False)
        ' Result is assigned before Done is set, so the value is already in place when WaitOne
        ' returns on the test thread.
        AddHandler Lookup.SearchResultsDownloaded, Sub(M As MoviesResultset)
                                                       Result = M
                                                       Done.Set()
                                                   End Sub
        Lookup.SearchMovieAsync(sText, True, True)
        Assert.True(Done.WaitOne(30000), "no SearchResultsDownloaded event")
        Return Result
    End Function

    Private Function Details(ByVal Code As Long) As Movie
        Dim Lookup As New IMDB
        Dim Result As Movie = Nothing
        Dim Done As New ManualResetEvent(False)
        AddHandler Lookup.MovieInfoDownloaded, Sub(M As Movie)
                                                   Result = M
                                                   Done.Set()
                                               End Sub
        Lookup.GetMovieInfoAsync(Code)
        Assert.True(Done.WaitOne(30000), "no MovieInfoDownloaded event")
        Return Result
    End Function

    ''' <summary>
    ''' The codes are sorted, so the assertions do not depend on the order in which the matches were
    ''' listed.
    ''' </summary>
    Private Shared Function Codes(ByVal Movies As List(Of Movie)) As Long()
        Return Movies.Select(Function(M) M.ImdbID).OrderBy(Function(C) C).ToArray
    End Function

    <Fact>
    Public Sub SearchGivesPopularExactAndPartialMatches()
        Dim R As MoviesResultset = Search("the matrix")
        Assert.Equal({133093L, 234215L, 242653L}, Codes(R.PopularTitles))
        Assert.Equal("The Matrix", R.ExactMatches.Single.Title)
        Assert.Equal(133093L, R.ExactMatches.Single.ImdbID)
        ' Partial matches hold every word, approximate ones some: both land in PartialMatches.
        Assert.Equal({191397L, 234215L, 242653L, 277828L, 410297L}, Codes(R.PartialMatches))
        ' A title is kept with its suffix, here " (VG)".
        Assert.Contains(R.PartialMatches, Function(M) M.Title = "Enter the Matrix (VG)")
    End Sub

    <Fact>
    Public Sub SearchRedirectedToOneTitleGivesTheTypedTextCapitalized()
        ' When the search comes back as a single title, that title is the only exact match, and
        ' the other two lists are empty rather than Nothing.
        Dim R As MoviesResultset = Search("heat")
        Assert.Equal(113277L, R.ExactMatches.Single.ImdbID)
        Assert.Equal("Heat", R.ExactMatches.Single.Title)
        Assert.Empty(R.PopularTitles)
        Assert.Empty(R.PartialMatches)
    End Sub

    <Fact>
    Public Sub SearchWithTheSiteDownGivesNothing()
        Dim Saved As IWebProxy = WebRequest.DefaultWebProxy
        ' A free port is reserved and then released, so nothing listens there and the proxied
        ' request fails to connect; the event must still fire, carrying Nothing.
        Dim Listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & CType(Listener.LocalEndpoint, IPEndPoint).Port)
        Listener.Stop()
        Try
            Assert.Null(Search("the matrix"))
        Finally
            ' The global proxy is restored even when the assertion fails, because the other tests
            ' depend on it.
            WebRequest.DefaultWebProxy = Saved
        End Try
    End Sub

    <Fact>
    Public Sub ManySearchesInARowAllAnswer()
        ' Each search must give its connection back, or the third request waits for ever.
        For i As Integer = 1 To 3
            Assert.NotNull(Search("matrix"))
        Next
        ' After the repeated searches, a details lookup is checked as well.
        Assert.Equal(133093L, Details(133093).ImdbID)
    End Sub

    <Fact>
    Public Sub ASearchStartedWhileALookupRunsIsDropped()
        ' A single IMDB is used for both searches, and the second is started before the first has
        ' answered.
        Dim Lookup As New IMDB
        Dim Answers As Integer = 0
        Dim Done As New ManualResetEvent(False)
        AddHandler Lookup.SearchResultsDownloaded, Sub(M As MoviesResultset)
                                                       ' Interlocked is used because the handler may run on
                                                       ' a thread other than the test's.
                                                       Interlocked.Increment(Answers)
                                                       Done.Set()
                                                   End Sub
        Lookup.SearchMovieAsync("matrix")
        Lookup.SearchMovieAsync("heat")
        Assert.True(Done.WaitOne(30000), "no SearchResultsDownloaded event")
        ' The pause leaves time for a late second event to arrive before the answers are counted.
        Thread.Sleep(1000)
        Assert.Equal(1, Answers)
    End Sub

    <Fact>
    Public Sub DetailsOfAFilmTheSiteLacksGiveNothing()
        ' A code the site does not have yields a Nothing event rather than an exception.
        Assert.Null(Details(9999999))
    End Sub

    <Fact>
    Public Sub FilmDetailsAreParsedFromItsPage()
        Dim M As Movie = Details(133093)
        Assert.Equal("The Matrix", M.Title)
        Assert.Equal(1999, M.Year)
        Assert.Equal(8.7, M.Rating)
        Assert.Equal("http://www.imdb.com/images/tt0133093.png", M.ImageURL)
        ' Odd rows come before even ones; a linked character keeps only its text.
        Assert.Equal({"Keanu Reeves", "Carrie-Anne Moss", "Laurence Fishburne", "Hugo Weaving"}, M.Actors.Select(Function(P) P.Name).ToArray)
        Assert.Equal({"Neo", "Trinity", "Morpheus", "Agent Smith"}, M.Actors.Select(Function(P) P.Character).ToArray)
        ' The codes follow the same order as the names, so each actor keeps the code of its own
        ' row.
        Assert.Equal({1001L, 1003L, 1002L, 1004L}, M.Actors.Select(Function(P) P.Code).ToArray)
        Assert.Equal({"Lana Wachowski", "Lilly Wachowski"}, M.Directors.Select(Function(P) P.Name).ToArray)
        Assert.Equal(2001L, M.Directors(0).Code)
        Assert.Equal({"Action", "Sci-Fi"}, M.Genres.ToArray)
        Assert.Equal("Free your mind", M.Tagline)
        Assert.Equal("A hacker finds out that the world he knows is a simulation, and joins the rebels who fight the machines behind it.", M.Description)
        Assert.Equal("136 min", M.Runtime)
        Assert.Equal({"English"}, M.Languages)
    End Sub

    <Fact>
    Public Sub VideoGameTakesItsPlotFromThePlotSummary()
        Dim M As Movie = Details(277828)
        Assert.Equal("Enter the Matrix (VG)", M.Title)
        Assert.Equal("Niobe and Ghost carry a message that the rebels can't do without.", M.Description)
        ' A page with no runtime gives an empty string, not Nothing.
        Assert.Equal("", M.Runtime)
    End Sub

    <Fact>
    Public Sub FilmWithoutLanguagesOrTaglineAndAShortRuntime()
        Dim M As Movie = Details(410297)
        ' Missing languages give Nothing, while a missing tagline gives an empty string.
        Assert.Null(M.Languages)
        Assert.Equal("", M.Tagline)
        Assert.Equal("99 min", M.Runtime)
        Assert.Equal({"Sandra Bullock", "Keanu Reeves"}, M.Actors.Select(Function(P) P.Name).ToArray)
    End Sub

    <Fact>
    Public Sub PortraitIsDownloadedOnlyForAPositiveCode()
        Dim Actor As New Person("Keanu Reeves", 1001)
        Assert.True(Actor.DownloadPortrair())
        Assert.Equal(New Drawing.Size(100, 140), Actor.Portrait.Size)
        ' A code of 0 is not positive, so no download is tried: DownloadPortrair returns False and
        ' Portrait stays Nothing.
        Dim Nobody As New Person("Nobody", 0)
        Assert.False(Nobody.DownloadPortrair())
        Assert.Null(Nobody.Portrait)
    End Sub
End Class
