Imports System.Globalization
Imports System.IO
Imports System.Web.Hosting

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Helpers shared by the pharmacy screens: the error log and date conversions.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Appends the message, the two notes and the exception to App_Data/ErrorLog.txt.
        ''' </summary>
        Public Sub AddToLogFile(ByVal sMessage As String, Optional ByVal ex As Exception = Nothing, Optional ByVal sNote1 As String = "", Optional ByVal sNote2 As String = "")
            Dim sLine As String = Date.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & sMessage & " " & sNote1 & " " & sNote2 & Environment.NewLine
            If Not IsNothing(ex) Then sLine &= ex.ToString() & Environment.NewLine
            File.AppendAllText(HostingEnvironment.MapPath("~/App_Data/ErrorLog.txt"), sLine)
        End Sub

        ''' <summary>
        ''' Reads sDate in the given format; False when it is not such a date.
        ''' </summary>
        Public Function ConvertToDate(ByVal sDate As String, ByRef dtResult As DateTime, ByVal sFormat As String) As Boolean
            Return DateTime.TryParseExact(sDate, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dtResult)
        End Function

        ''' <summary>
        ''' Writes a date value in the given format; "" for a missing value.
        ''' </summary>
        Public Function GetDateString(ByVal value As Object, ByVal sFormat As String) As String
            If IsNothing(value) OrElse IsDBNull(value) Then Return ""
            Return CDate(value).ToString(sFormat, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
