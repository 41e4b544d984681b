Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>The helpers that the hospital system's pages share.</summary>
    Public Class GenFunction

        ''' <summary>Sends a request without a signed-in user to the sign-in page (setting "SignInUrl"), which returns to it.</summary>
        Public Sub CheckSession()
            Dim context = HttpContext.Current
            If context.Session("UserCode") Is Nothing Then
                context.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub

        ''' <summary>
        ''' Runs the script in the browser once the page, or its partial update, has loaded.
        ''' bOnce: the same script runs only once per response, else every call runs.
        ''' </summary>
        Public Sub RunScript(ByVal objPage As Page, ByVal sScript As String, ByVal bOnce As Boolean)
            Dim sKey = If(bOnce, sScript, Guid.NewGuid().ToString())
            ' the scripts are joined on one line, and the callers' scripts need not end with a semicolon
            ScriptManager.RegisterStartupScript(objPage, objPage.GetType(), sKey, sScript & ";", True)
        End Sub

        Public Function GetDateString(ByVal value As Object, ByVal sFormat As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return CDate(value).ToString(sFormat, CultureInfo.InvariantCulture)
        End Function

        Public Function GetGender(ByVal sCode As String) As String
            Select Case sCode.Trim().ToUpperInvariant()
                Case "M" : Return "Male"
                Case "F" : Return "Female"
                Case Else : Return sCode
            End Select
        End Function

        ''' <summary>Appends the message and the exception to App_Data/IntakeOutput.log.</summary>
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sModule As String, ByVal sUser As String)
            Dim sPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "IntakeOutput.log")
            Directory.CreateDirectory(Path.GetDirectoryName(sPath))
            File.AppendAllText(sPath, Date.Now.ToString("yyyy-MM-dd HH:mm:ss ") & sModule & " " & sUser & " " & sMessage &
                               Environment.NewLine & Convert.ToString(ex) & Environment.NewLine)
        End Sub

    End Class

End Namespace
