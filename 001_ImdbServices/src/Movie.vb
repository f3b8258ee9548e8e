''' <summary>
''' Holds one film's details in plain properties with no validation or parsing of their own. People
''' linked to the film are kept as three separate lists of Person objects, and genres as a list of
''' strings. Every constructor calls Clean first and only then assigns the values it was given. As a
''' result, each new instance starts with empty lists, zero numbers and empty strings. Title,
''' Tagline and Image are the exceptions, because Clean leaves them untouched.
''' </summary>
Public Class Movie
    Private _ImdbID As Int64
    Private _Year As Integer
    Private _Rating As Double
    Private _Votes As Integer
    Private _Rated As String
    Private _Genres As List(Of String)

    Private _Directors As List(Of Person)
    Private _Writers As List(Of Person)
    Private _Actors As List(Of Person)

    Private _ImageURL As String
    ''' <summary>
    ''' Image and ImageURL are independent: assigning one never fills or clears the other, so a
    ''' picture must be set explicitly.
    ''' </summary>
    Private _Image As Image = Nothing

    Private _Title As String
    Private _Description As String
    Private _Runtime As String
    ''' <summary>
    ''' Unlike the other collections this is an array, and Clean sets it to Nothing rather than an
    ''' empty array, so readers must check for Nothing before looping.
    ''' </summary>
    Private _Languages() As String
    Private _Tagline As String

    ''' <summary>
    ''' Clean must run before the assignments; the reverse order would overwrite the given code,
    ''' title and description with Clean's defaults.
    ''' </summary>
    Public Sub New(ByVal iCode As Int64, ByVal sTitle As String, ByVal sDescription As String)
        Clean()
        Me.ImdbID = iCode
        Me.Title = sTitle
        Me.Description = sDescription
    End Sub
    Public Sub New(ByVal iCode As Int64, ByVal sTitle As String)
        Clean()
        Me.ImdbID = iCode
        Me.Title = sTitle
    End Sub
    ''' <summary>
    ''' Title and Tagline stay Nothing here, because Clean only sets them if a constructor does so
    ''' afterwards.
    ''' </summary>
    Public Sub New()
        Clean()
    End Sub

    ''' <summary>
    ''' Each list is replaced by a new instance rather than emptied, so a list a caller obtained
    ''' earlier keeps its old entries and is detached from this Movie. Title, Tagline and Image
    ''' survive the reset, so calling Clean on a filled Movie keeps its name and picture.
    ''' </summary>
    Public Sub Clean()
        Me.ImdbID = 0
        Me.Year = 0
        Me.Rating = 0
        Me.Votes = 0
        Me.Rated = ""
        Me.Description = ""
        Me.Runtime = ""
        Me.Genres = New List(Of String)
        Me.Directors = New List(Of Person)
        Me.Writers = New List(Of Person)
        Me.Actors = New List(Of Person)
        Me.ImageURL = ""
        Me.Languages = Nothing
    End Sub

    Property ImdbID() As Int64
        Get
            Return _ImdbID
        End Get
        Set(ByVal value As Int64)
            _ImdbID = value
        End Set
    End Property

    Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property


    Property Year() As Integer
        Get
            Return _Year
        End Get
        Set(ByVal value As Integer)
            _Year = value
        End Set
    End Property


    ''' <summary>
    ''' The getter hands out the stored list itself, so adding or removing entries through it
    ''' changes this Movie directly; the setter also accepts Nothing.
    ''' </summary>
    Public Property Actors() As List(Of Person)
        Get
            Return _Actors
        End Get
        Set(ByVal value As List(Of Person))
            _Actors = value
        End Set
    End Property

    Public Property Directors() As List(Of Person)
        Get
            Return _Directors
        End Get
        Set(ByVal value As List(Of Person))
            _Directors = value
        End Set
    End Property

    Public Property Writers() As List(Of Person)
        Get
            Return _Writers
        End Get
        Set(ByVal value As List(Of Person))
            _Writers = value
        End Set
    End Property


    ''' <summary>
    ''' After Clean both Rating and Votes read 0, so a film with no data and one rated 0 with 0
    ''' votes look the same.
    ''' </summary>
    Public Property Rating() As Double
        Get
            Return _Rating
        End Get
        Set(ByVal value As Double)
            _Rating = value
        End Set
    End Property

    Public Property Votes() As Integer
        Get
            Return _Votes
        End Get
        Set(ByVal value As Integer)
            _Votes = value
        End Set
    End Property

    Public Property Languages() As String()
        Get
            Return _Languages
        End Get
        Set(ByVal value As String())
            _Languages = value
        End Set
    End Property

    Public Property Genres() As List(Of String)
        Get
            Return _Genres
        End Get
        Set(ByVal value As List(Of String))
            _Genres = value
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal value As Image)
            _Image = value
        End Set
    End Property

    Public Property ImageURL() As String
        Get
            Return _ImageURL
        End Get
        Set(ByVal value As String)
            _ImageURL = value
        End Set
    End Property


    Public Property Rated() As String
        Get
            Return _Rated
        End Get
        Set(ByVal value As String)
            _Rated = value
        End Set
    End Property

    Public Property Runtime() As String
        Get
            Return _Runtime
        End Get
        Set(ByVal value As String)
            _Runtime = value
        End Set
    End Property

    Public Property Tagline() As String
        Get
            Return _Tagline
        End Get
        Set(ByVal value As String)
            _Tagline = value
        End Set
    End Property
End Class
