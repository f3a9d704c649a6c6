Namespace Cylaza.Mediware.Core
    ''' <summary>
    ''' Shared helpers of the page: the error log, and the date parsing and formatting the handlers use.
    ''' </summary>
    Public Class GenFunction

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception)
            AddToLogFile(message, ex, "", "")
        End Sub

        ''' <summary>Appends the message and the exception to a dated log file in the folder web.config names (LogPath).</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal source As String)
            Dim folder As String = System.Configuration.ConfigurationManager.AppSettings("LogPath")
            If String.IsNullOrEmpty(folder) Then folder = System.IO.Path.GetTempPath()
            If System.Web.HttpContext.Current IsNot Nothing AndAlso Not System.IO.Path.IsPathRooted(folder) Then
                folder = System.Web.HttpContext.Current.Server.MapPath(folder)
            End If
            System.IO.Directory.CreateDirectory(folder)
            Dim text As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & userCode & " " & source & " " & message & Environment.NewLine
            If ex IsNot Nothing Then text &= ex.ToString() & Environment.NewLine
            SyncLock GetType(GenFunction)
                System.IO.File.AppendAllText(System.IO.Path.Combine(folder, "Log_" & DateTime.Today.ToString("yyyyMMdd") & ".txt"), text)
            End SyncLock
        End Sub

        ''' <summary>Parses text in exactly the given format; False when it does not parse.</summary>
        Public Function ConvertToDate(ByVal text As String, ByRef result As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(Convert.ToString(text).Trim(), format, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, result)
        End Function

        ''' <summary>Formats a date value; an empty or null value gives an empty string.</summary>
        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            If value Is Nothing OrElse IsDBNull(value) OrElse Convert.ToString(value) = "" Then Return ""
            Return Convert.ToDateTime(value).ToString(format, System.Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Formats the time of a date value.</summary>
        Public Function GetLocalTime(ByVal value As Object, ByVal format As String) As String
            Return GetDateString(value, format)
        End Function
    End Class
End Namespace
