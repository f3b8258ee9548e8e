Imports System.Threading
Imports ImdbServices

''' <summary>
''' Searches the title given, prints the three groups of matches, then the first match's details and
''' the size of its first actor's portrait.
''' </summary>
Module Example
    ''' <summary>
    ''' WithEvents is what lets the two Handles clauses at the end of the module receive this
    ''' instance's events; Main, both handlers and the fields below share this single object.
    ''' </summary>
    Private WithEvents Site As New IMDB
    ''' <summary>
    ''' An AutoResetEvent clears itself each time it releases a WaitOne, so the same event can gate
    ''' the search and then the details lookup in turn; a manual-reset event would let the second
    ''' wait pass at once.
    ''' </summary>
    Private ReadOnly Done As New AutoResetEvent(False)
    ''' <summary>
    ''' Written by the event handlers and read by Main only after Done is signalled; it stays
    ''' Nothing when the event carried Nothing.
    ''' </summary>
    Private Found As MoviesResultset
    Private Details As Movie

    Sub Main(ByVal args() As String)
        ' All arguments are joined with single spaces into one search text, e.g. args {"the",
        ' "matrix"} gives "the matrix"; with no arguments that same text is used.
        Dim sTitle As String = If(args.Length > 0, String.Join(" ", args), "the matrix")
        Site.SearchMovieAsync(sTitle, True, True)
        ' The wait has no timeout, so Main goes on only once a handler below has called Done.Set.
        Done.WaitOne()
        If Found Is Nothing Then
            Console.WriteLine("The search failed.")
            Return
        End If
        Print("Popular titles", Found.PopularTitles)
        Print("Exact matches", Found.ExactMatches)
        Print("Partial and approximate matches", Found.PartialMatches)
        ' The first match is taken from the popular titles if there are any, otherwise from the
        ' exact matches, and only then from the partial ones.
        Dim First As Movie = Found.PopularTitles.Concat(Found.ExactMatches).Concat(Found.PartialMatches).FirstOrDefault
        If First Is Nothing Then Return

        Site.GetMovieInfoAsync(First.ImdbID)
        Done.WaitOne()
        If Details Is Nothing Then
            Console.WriteLine("The film's details could not be downloaded.")
            Return
        End If
        Console.WriteLine()
        Console.WriteLine("{0} ({1}), rated {2}/10, {3}", Details.Title, Details.Year, Details.Rating, Details.Runtime)
        Console.WriteLine("Tagline: " & Details.Tagline)
        Console.WriteLine("Plot: " & Details.Description)
        Console.WriteLine("Poster: " & Details.ImageURL)
        Console.WriteLine("Directed by " & String.Join(", ", Details.Directors.Select(Function(P) P.Name)))
        Console.WriteLine("Genres: " & String.Join(", ", Details.Genres))
        ' Languages can be Nothing, unlike the other lists printed here, so it is checked before
        ' String.Join.
        Console.WriteLine("Languages: " & If(Details.Languages Is Nothing, "(none listed)", String.Join(", ", Details.Languages)))
        For Each P As Person In Details.Actors
            Console.WriteLine("  {0} as {1}", P.Name, P.Character)
        Next

        ' AndAlso stops at the first False: the download is tried only when there is an actor, and
        ' the size is read only when the download returned True and Portrait is set.
        If Details.Actors.Count > 0 AndAlso Details.Actors(0).DownloadPortrair() AndAlso Details.Actors(0).Portrait IsNot Nothing Then
            Console.WriteLine("Portrait of {0}: {1} x {2}", Details.Actors(0).Name, Details.Actors(0).Portrait.Width, Details.Actors(0).Portrait.Height)
        End If
    End Sub

    Private Sub Print(ByVal sHeading As String, ByVal Movies As List(Of Movie))
        Console.WriteLine(sHeading & ":")
        For Each M As Movie In Movies
            ' The code is padded to seven digits, so 133093 prints as tt0133093.
            Console.WriteLine("  tt{0:0000000}  {1}", M.ImdbID, M.Title)
        Next
    End Sub

    Private Sub Site_SearchResultsDownloaded(ByVal M As MoviesResultset) Handles Site.SearchResultsDownloaded
        ' The result is stored before Set, so Main finds it in place as soon as its wait returns.
        Found = M
        Done.Set()
    End Sub

    Private Sub Site_MovieInfoDownloaded(ByVal M As Movie) Handles Site.MovieInfoDownloaded
        Details = M
        Done.Set()
    End Sub
End Module
