''' <summary>
''' Groups the results of a movie search into three lists: popular titles, exact matches and partial
''' matches. The constructor gives each list an empty instance so callers can Add at once. The
''' setters may swap in other lists, including Nothing.
''' </summary>
Public Class MoviesResultset
    Private _PopularTitles As List(Of Movie)
    Private _ExactMatches As List(Of Movie)
    Private _PartialMatches As List(Of Movie)

    Public Sub New()
        _PopularTitles = New List(Of Movie)
        _ExactMatches = New List(Of Movie)
        _PartialMatches = New List(Of Movie)
    End Sub


    ''' <summary>
    ''' Returns the stored list itself, so changes through it alter this result set.
    ''' </summary>
    Public Property ExactMatches() As List(Of Movie)
        Get
            Return _ExactMatches
        End Get
        Set(ByVal value As List(Of Movie))
            _ExactMatches = value
        End Set
    End Property

    Public Property PartialMatches() As List(Of Movie)
        Get
            Return _PartialMatches
        End Get
        Set(ByVal value As List(Of Movie))
            _PartialMatches = value
        End Set
    End Property

    Public Property PopularTitles() As List(Of Movie)
        Get
            Return _PopularTitles
        End Get
        Set(ByVal value As List(Of Movie))
            _PopularTitles = value
        End Set
    End Property
End Class
