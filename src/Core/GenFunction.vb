Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>The helpers that the pages share: session, letterhead, dates, log and script.</summary>
    Public Class GenFunction

        ''' <summary>Sends a visitor who has not signed in to the sign-in page, which brings them back.</summary>
        Public Sub CheckSession()
            Dim context = HttpContext.Current
            If context.Session("UserCode") Is Nothing Then
                context.Response.Redirect(VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("LoginUrl")) &
                                          "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub

        ''' <summary>Fills the letterhead of a template from the hospital record; the page passes hoCode as "" and has one hospital.</summary>
        Public Function HospitalInformation(ByRef strData As String, ByVal hoCode As String) As Boolean
            Dim dtHospital = New Domain.HospitalBLL().RetrieveAsDt()
            If dtHospital.Rows.Count = 0 Then Return False
            Dim row = dtHospital.Rows(0)
            Dim address = String.Join("<br/>", New String() {row("HospitalAddress1").ToString, row("HospitalAddress2").ToString,
                                                             row("HospitalAddress3").ToString, row("HospitalAddress4").ToString}.Where(Function(line) line <> ""))
            strData = strData.Replace("[HosName]", row("HospitalName").ToString).Replace("[HosAddress]", address)
            strData = strData.Replace("[HosPhone]", row("HospitalPhone").ToString).Replace("[HosEmail]", row("HospitalEmail").ToString)
            Return True
        End Function

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>True, with the date, when the text is a date in the format given; False otherwise.</summary>
        Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        ''' <summary>Appends the message and the exception to ErrorLog.txt in the data folder.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal formName As String)
            File.AppendAllText(Path.Combine(DataAccess.DataDirectory, "ErrorLog.txt"),
                               String.Join(" | ", Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), userCode, formName, message) & Environment.NewLine &
                               If(ex Is Nothing, "", ex.ToString() & Environment.NewLine))
        End Sub

        ''' <summary>Registers the script to run when the page has loaded.</summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTags As Boolean)
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script, addScriptTags)
        End Sub

    End Class

End Namespace
