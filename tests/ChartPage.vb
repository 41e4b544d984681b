Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' The chart page in the running site (SITE_URL, else http://127.0.0.1:8080), driven as a browser drives it:
''' it posts the form back with every field that a browser posts (disabled ones left out) and the clicked button.
''' </summary>
Public Class ChartPage

    Public Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Private ReadOnly _sUrl As String
    Public Html As String
    Public Fields As Dictionary(Of String, String)

    Public Sub New(ByVal sUser As String, ByVal sIpNo As String)
        _sUrl = Site & "/NS/IntakeOutputEntryNew.aspx?IpNo=" & sIpNo & "&Pt_No=PT-TEST"
        Load(_client.GetAsync(Site & "/SignIn.axd?UserCode=" & sUser & "&ReturnUrl=" & Uri.EscapeDataString(_sUrl)).Result)
    End Sub

    Private Sub Load(ByVal response As HttpResponseMessage)
        response.EnsureSuccessStatusCode()
        Html = response.Content.ReadAsStringAsync().Result
        Fields = New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input ([^>]*)>|<textarea ([^>]*)>([^<]*)</textarea>")
            Dim sAttrs = m.Groups(1).Value & m.Groups(2).Value
            Dim sType = Attr(sAttrs, "type")
            If sAttrs.Contains("disabled=") OrElse sType = "button" OrElse sType = "image" OrElse Attr(sAttrs, "name") = "" Then Continue For
            Fields(Attr(sAttrs, "name")) = If(m.Groups(2).Success, WebUtility.HtmlDecode(m.Groups(3).Value), Attr(sAttrs, "value"))
        Next
    End Sub

    Private Shared Function Attr(ByVal sAttrs As String, ByVal sName As String) As String
        Dim m = Regex.Match(sAttrs, "\b" & sName & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), "")
    End Function

    ''' <summary>The full name of the first control with this id: the footer's, the header's or the page's.</summary>
    Public Function Name(ByVal sId As String) As String
        Return Regex.Matches(Html, "name=""((?:[^""]*\$)?" & Regex.Escape(sId) & ")""").Cast(Of Match).Last().Groups(1).Value
    End Function

    Public Sub SetFooter(ByVal ParamArray values() As String)
        For i = 0 To values.Length - 1 Step 2
            Fields(Name(values(i))) = values(i + 1)
        Next
    End Sub

    ''' <summary>Clicks an image button (posts NAME.x and NAME.y) or a button that posts back through __doPostBack.</summary>
    Public Sub Click(ByVal sName As String)
        Dim form = New Dictionary(Of String, String)(Fields)
        If Html.Contains("type=""image"" name=""" & sName & """") Then
            form(sName & ".x") = "4"
            form(sName & ".y") = "4"
        Else
            form("__EVENTTARGET") = sName
        End If
        Load(_client.PostAsync(_sUrl, New FormUrlEncodedContent(form)).Result)
    End Sub

    ''' <summary>The buttons of the grid's visible rows with this id, in row order.</summary>
    Public Function RowButtons(ByVal sId As String) As List(Of String)
        Return Regex.Matches(Html, "name=""(rptr_InOutEntry\$ctl\d+\$" & sId & ")""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    Public Function Header(ByVal sId As String) As String
        Return Fields(Name(sId))
    End Function

    Public Function Shows(ByVal sScript As String) As Boolean
        Return Html.Contains(sScript)
    End Function

End Class
