' Stand-in for the hospital system's sign-in service, which is not part of this project.
' SignIn.axd?UserCode=...&ReturnUrl=... signs in a user code found in the users table, sets the session
' values that the pages read (UserCode, HoCode) from that row and returns to ReturnUrl; an unknown code is refused.
Imports System.Web
Imports System.Web.SessionState
Imports Cylaza.Sysatro.CAS.Core
Imports Npgsql

Public Class SignInHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim dtUser = GetDataTable("SELECT us_code, hocode FROM users WHERE us_code = @code", New NpgsqlParameter("code", If(context.Request("UserCode"), "")))
        If dtUser.Rows.Count = 0 Then
            context.Response.StatusCode = 403
            context.Response.Write("Unknown user")
            Return
        End If
        context.Session("UserCode") = dtUser.Rows(0)("us_code")
        context.Session("HoCode") = dtUser.Rows(0)("hocode")
        context.Response.Redirect(context.Request("ReturnUrl"))
    End Sub

End Class
