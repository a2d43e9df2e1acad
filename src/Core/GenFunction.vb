Imports System.Globalization

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Date helpers of the portal's pages. Formats are .NET custom formats ("dd/MM/yyyy",
    ''' "hh:mm tt"), read and written in the invariant culture.
    ''' </summary>
    Public Class GenFunction
        ''' <summary>
        ''' Parses Text in Format into Result. Returns False, with Result set to Nothing, when the
        ''' text does not fit the format.
        ''' </summary>
        Public Function ConvertToDate(ByVal Text As String, ByRef Result As Date, ByVal Format As String) As Boolean
            Return Date.TryParseExact(Text, Format, CultureInfo.InvariantCulture, DateTimeStyles.None, Result)
        End Function

        Public Function GetDateString(ByVal Value As Date, ByVal Format As String) As String
            Return Value.ToString(Format, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
