' Title-cases text by current culture: "the big sleep" becomes "The Big Sleep".
Imports System.Globalization.CultureInfo
Module ModGlobals
    Public Function CapitalizeAll(ByVal sString As String) As String
        Return CurrentCulture.TextInfo.ToTitleCase(sString)
    End Function
End Module
