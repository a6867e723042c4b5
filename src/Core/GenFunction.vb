Namespace Cylaza.Sysatro.CAS.Core
    Public Class GenFunction
        ''' <summary>Parses the text exactly in the format given; False when it doesn't fit.</summary>
        Public Function ConvertToDate(ByVal sText As String, ByRef dtValue As DateTime, ByVal sFormat As String) As Boolean
            Return DateTime.TryParseExact(sText, sFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtValue)
        End Function

        Public Function ConvertToTime(ByVal sText As String, ByRef dtValue As DateTime, ByVal sFormat As String) As Boolean
            Return ConvertToDate(sText, dtValue, sFormat)
        End Function

        ''' <summary>Appends a line to the log file that the setting LogFile names.</summary>
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sUserCode As String, ByVal sFormName As String)
            Dim sPath As String = Web.Hosting.HostingEnvironment.MapPath(Configuration.ConfigurationManager.AppSettings("LogFile"))
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
            IO.File.AppendAllText(sPath, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sMessage & " " & sUserCode & " " & sFormName & " " & ex.ToString() & Environment.NewLine)
        End Sub
    End Class
End Namespace
