Imports System.Globalization
Imports System.IO
Imports System.Web

Namespace Cylaza.Sysatro.CAS.Domain
    Public Class GenFunction

        ' Reads strDate in exactly strFormat; text that is empty or no such date leaves dtDate at Date.MinValue.
        Public Sub ConvertToDate(ByVal strDate As String, ByRef dtDate As Date, ByVal strFormat As String)
            Date.TryParseExact(strDate, strFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dtDate)
        End Sub

        ' Appends an entry to ~/App_Data/ErrorLog.txt.
        Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strUserCode As String, ByVal strHoCode As String)
            Dim strFolder As String = HttpContext.Current.Server.MapPath("~/App_Data")
            Directory.CreateDirectory(strFolder)
            File.AppendAllText(Path.Combine(strFolder, "ErrorLog.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + strMessage + vbCrLf + ex.StackTrace + vbCrLf + vbCrLf)
        End Sub

    End Class
End Namespace
