Namespace Cylaza.Sysatro.CAS.Core
    Public Class GenFunction
        ' True when sValue is a date in exactly the format sFormat.
        Public Function ConvertToDate(ByVal sValue As String, ByRef dtResult As Date, ByVal sFormat As String) As Boolean
            ' TryParseExact with the invariant culture needs each part to match the format's digit
            ' count, so "1/2/2030" fails against "dd/MM/yyyy". On failure dtResult is set to
            ' Date.MinValue.
            Return Date.TryParseExact(sValue, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dtResult)
        End Function

        Public Function ConvertToTime(ByVal sValue As String, ByRef dtResult As Date, ByVal sFormat As String) As Boolean
            Return ConvertToDate(sValue, dtResult, sFormat)
        End Function

        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sDetail1 As String, ByVal sDetail2 As String)
            ' Appends one entry per call to App_Data/Error.log under the site root: the local
            ' time, message and two details on one line, then the exception's full text.
            File.AppendAllText(HostingEnvironment.MapPath("~/App_Data/Error.log"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss ") & sMessage & " " & sDetail1 & " " & sDetail2 & vbCrLf & ex.ToString() & vbCrLf)
        End Sub
    End Class
End Namespace
