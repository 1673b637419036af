Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>General page functions: session check, client scripts, the log file and date text.</summary>
    Public Class GenFunction

        ''' <summary>Sends a user who has not signed in (no Session("UserCode")) to the sign-in page.</summary>
        Public Sub CheckSession()
            If Len(HttpContext.Current.Session("UserCode")) <= 0 Then
                HttpContext.Current.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl"))
            End If
        End Sub

        ''' <summary>
        ''' Registers the script to run in the browser after a full load and after a partial postback.
        ''' Each script gets its own key, so none replaces another, and ends with ";", because the startup
        ''' scripts of a full load are written one after the other. Both values of blnStartup register a
        ''' startup script: a script block would run before the controls that it speaks of are drawn.
        ''' </summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal blnStartup As Boolean)
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script.TrimEnd(";"c) & ";", True)
        End Sub

        ''' <summary>Appends a timestamped line, with the exception's details when given, to the day's log file.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal pageName As String)
            Dim folder As String = Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFolder"))
            Directory.CreateDirectory(folder)
            Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & userCode & " " & pageName & " " & message
            If ex IsNot Nothing Then line &= Environment.NewLine & ex.ToString()
            File.AppendAllText(Path.Combine(folder, "ErrorLog_" & Now.ToString("yyyyMMdd") & ".txt"), line & Environment.NewLine)
        End Sub

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
