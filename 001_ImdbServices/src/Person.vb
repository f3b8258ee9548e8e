Imports System.Net
Imports System.Text.RegularExpressions
Imports System.IO
''' <summary>
''' The constructors that take a name first skip Clean, so Biography and Nominations stay Nothing.
''' The ones that take a code first start them as "". Clean never resets Character or Birthday, and
''' an unset Birthday is DateTime.MinValue.
''' </summary>
Public Class Person
    Private _Name As String
    Private _Biography As String
    Private _Code As Int64
    Private _Birthday As DateTime
    Private _Nominations As String
    Private _Portrait As Image
    Private _Character As String

    ''' <summary>Instantiates a Person object.</summary>
    ''' <param name="sName">Name of the person.</param>
    Public Sub New(ByVal sName As String)
        _Name = sName
    End Sub

    ''' <summary>Instantiates a Person object.</summary>
    ''' <param name="sName">Name of the person.</param>
    ''' <param name="iCode">Numerical code of the person.</param>
    Public Sub New(ByVal sName As String, ByVal iCode As Int64)
        _Name = sName
        _Code = iCode
    End Sub

    ''' <summary>Instantiates a Person object.</summary>
    ''' <param name="sName">Name of the person.</param>
    ''' <param name="sCharacter">Name of the character the person is portraying.</param>
    Public Sub New(ByVal sName As String, ByVal sCharacter As String)
        _Name = sName
        _Character = sCharacter
    End Sub

    ''' <summary>Instantiates a Person object.</summary>
    ''' <param name="sName">Name of the person.</param>
    ''' <param name="sCharacter">Name of the character the person is portraying.</param>
    ''' <param name="iCode">Numerical code of the person.</param>
    Public Sub New(ByVal sName As String, ByVal sCharacter As String, ByVal iCode As Int64)
        _Name = sName
        _Character = sCharacter
        _Code = iCode
    End Sub

    ''' <summary>Instantiates a Person object.</summary>
    ''' <param name="iCode">Numerical code of the person.</param>
    ''' <param name="sName">Name of the person.</param>
    ''' <param name="sNominations">String containing nomination information.</param>
    Public Sub New(ByVal iCode As Int64, ByVal sName As String, ByVal sNominations As String)
        ' Clean runs first so that the assignments below are not wiped.
        Clean()
        _Name = sName
        _Code = iCode
        _Nominations = sNominations
    End Sub

    ''' <summary>Instantiates a Person object.</summary>
    ''' <param name="iCode">Numerical code of the person.</param>
    ''' <param name="sName">Name of the person.</param>
    Public Sub New(ByVal iCode As Int64, ByVal sName As String)
        Clean()
        _Name = sName
        _Code = iCode
    End Sub


    Public Sub New()
        Clean()
    End Sub

    ''' <summary>Cleans all variables from the object.</summary>
    Public Sub Clean()
        _Name = ""
        _Biography = ""
        _Code = 0
        _Nominations = ""
        _Portrait = Nothing
    End Sub

    ''' <summary>
    ''' Returns False only when Code is not positive. It still returns True when the page has no
    ''' headshot, and Portrait is then left unchanged. Network and image errors surface as
    ''' exceptions.
    ''' </summary>
    Public Function DownloadPortrair() As Boolean
        If Me.Code <= 0 Then Return False
        Using cWebPage As New WebClient
            ' The code is appended right after "nm" with no padding. For example, Code 123
            ' requests .../name/nm123.
            Dim sSource As String = cWebPage.DownloadString(New Uri("http://www.imdb.com/name/nm" & Me.Code))

            ' Without Singleline the dot stops at line ends. The greedy .* therefore reaches the
            ' last "</a>" on the anchor's line.
            Const sImgPattern As String = "<a name=""headshot""\s.*</a>"
            Dim m As Match = Regex.Match(sSource, sImgPattern)
            ' Match.ToString gives an empty string when nothing matched, which is why the check
            ' below is needed.
            Dim sImage As String = m.ToString
            If sImage <> String.Empty Then
                ' This expects the src value to be followed by whitespace and an alt attribute. It
                ' takes the text between src=" and that point.
                Dim sImgSource As String = Regex.Match(sImage, "(?<=\ssrc="").*(?=""\salt)").ToString
                ' The memory stream stays open. An image built by FromStream needs its stream for
                ' as long as the image is used.
                Me.Portrait = Bitmap.FromStream(New MemoryStream(cWebPage.DownloadData(sImgSource)))
            End If

            DownloadPortrair = True
        End Using
    End Function

#Region " Properties "

    ''' <summary>The name of the person.</summary>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property


    ''' <summary>The numerical code of the person.</summary>
    Public Property Code() As Int64
        Get
            Return _Code
        End Get
        Set(ByVal Value As Int64)
            _Code = Value
        End Set
    End Property

    Public Property Portrait() As Image
        Get
            Return _Portrait
        End Get
        Set(ByVal value As Image)
            _Portrait = value
        End Set
    End Property

    Public Property Birthday() As Date
        Get
            Return _Birthday
        End Get
        Set(ByVal value As Date)
            _Birthday = value
        End Set
    End Property

    Public Property Biography() As String
        Get
            Return _Biography
        End Get
        Set(ByVal value As String)
            _Biography = value
        End Set
    End Property

    ''' <summary>String containing nomination information.</summary>
    Public Property Nominations() As String
        Get
            Return _Nominations
        End Get
        Set(ByVal Value As String)
            _Nominations = Value
        End Set
    End Property

    ''' <summary>Name of the character the person is portraying in a movie.</summary>
    Public Property Character() As String
        Get
            Return _Character
        End Get
        Set(ByVal Value As String)
            _Character = Value
        End Set
    End Property

#End Region
End Class
