Namespace Cylaza.Mediware.CAS.Core
    Public Class GenFunction
        Public Function ConvertToDate(ByVal strDate As String, ByRef dtDate As DateTime, ByVal strFormat As String) As Boolean
            ' The result is True only when the whole string matches strFormat under the invariant
            ' culture; otherwise it is False and dtDate is set to DateTime.MinValue.
            Return DateTime.TryParseExact(strDate, strFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtDate)
        End Function

        ' Fills the hospital's name and address from the hospital settings; the page passes strUnit empty.
        Public Sub HospitalInformation(ByRef strHtml As String, ByVal strUnit As String)
            ' The settings are read from the database afresh on every call; strUnit plays no part
            ' in the result.
            Dim hostSettingsDto As Domain.HospitalSettingsDto = New SettingsBLL().GetHospitalSettings()
            ' The values are HTML-encoded before substitution, so markup characters in the
            ' settings display as text.
            strHtml = strHtml.Replace("[HospitalName]", Web.HttpUtility.HtmlEncode(hostSettingsDto.HospitalName)) _
                             .Replace("[HospitalAddress]", Web.HttpUtility.HtmlEncode(hostSettingsDto.HospitalAddress))
        End Sub

        ' Appends the message and the exception to Log/ErrorLog.txt under the site.
        Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strArg3 As String, ByVal strArg4 As String)
            ' MapPath("~") is the site root; CreateDirectory does nothing when the Log folder
            ' already exists.
            Dim strFolder As String = IO.Path.Combine(Web.Hosting.HostingEnvironment.MapPath("~"), "Log")
            IO.Directory.CreateDirectory(strFolder)
            ' strArg3 and strArg4 are not used. ex.ToString adds the exception's type, message and
            ' stack trace, so ex must not be Nothing.
            IO.File.AppendAllText(IO.Path.Combine(strFolder, "ErrorLog.txt"), Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " " & strMessage & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub
    End Class
End Namespace
