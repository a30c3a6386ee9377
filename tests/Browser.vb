Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A browser-like client of the running site (./test.sh starts it): it keeps its session cookie and posts the
' served form back as a browser does.
Public Class Browser
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {
        .BaseAddress = New Uri("http://127.0.0.1:8080/")}
    Public Html As String
    Public Url As Uri
    Public Response As HttpResponseMessage

    Public Function Open(ByVal address As String) As String
        Return Receive(client.GetAsync(address).Result)
    End Function

    ' Posts the served form: its hidden and text fields, checked radios and selected options, then the given
    ' "name=value" fields (chk may come more than once), with target as __EVENTTARGET.
    Public Function Post(ByVal target As String, ByVal ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim name As String = Attribute(tag.Value, "name"), type As String = Attribute(tag.Value, "type")
            If name IsNot Nothing AndAlso (type = "hidden" OrElse type = "text" OrElse type = "radio" AndAlso tag.Value.Contains("checked")) Then
                form(name) = If(Attribute(tag.Value, "value"), "")
            End If
        Next
        For Each list As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim options As MatchCollection = Regex.Matches(list.Groups(2).Value, "<option[^>]*>")
            Dim chosen = options.FirstOrDefault(Function(o) o.Value.Contains("selected"))
            If options.Count > 0 Then form(list.Groups(1).Value) = Attribute(If(chosen, options(0)).Value, "value")
        Next
        form("__EVENTTARGET") = target
        Dim body As New List(Of KeyValuePair(Of String, String))
        For Each field As String In fields
            Dim pair() As String = field.Split("="c, 2)
            If pair(0) = "chk" Then body.Add(New KeyValuePair(Of String, String)(pair(0), pair(1))) Else form(pair(0)) = pair(1)
        Next
        body.AddRange(form)
        Return Receive(client.PostAsync(Url, New FormUrlEncodedContent(body)).Result)
    End Function

    ' The address that the page's startup script opens in a new window.
    Public Function Popup() As String
        Return Regex.Unescape(Regex.Match(Html, "window\.open\('([^']*)'").Groups(1).Value)
    End Function

    ' The first group of each match of pattern in the page, decoded.
    Public Function Cells(ByVal pattern As String, Optional ByVal within As String = Nothing) As String()
        Return Regex.Matches(If(within, Html), pattern).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    ' The codes of the material table's rows, in order.
    Public Function Codes() As String()
        Return Cells("<td style=""text-align:center;"">\d+</td><td>([^<]*)</td>")
    End Function

    ' The texts of a drop-down list's options.
    Public Function Options(ByVal id As String) As String()
        Return Cells("<option[^>]*>([^<]*)</option>", Regex.Match(Html, "<select[^>]*id=""" & id & """.*?</select>", RegexOptions.Singleline).Value)
    End Function

    Private Function Receive(ByVal answer As HttpResponseMessage) As String
        Response = answer
        Url = answer.RequestMessage.RequestUri
        Html = answer.Content.ReadAsStringAsync().Result
        Assert.True(answer.IsSuccessStatusCode, Html)
        Return Html
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim found As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    ' Runs SQL on the site's database through the mariadb client and returns what it prints.
    Public Shared Function Sql(ByVal text As String) As String
        Dim client As Process = Process.Start(New ProcessStartInfo("mariadb", "-h127.0.0.1 -P3306 -upos -ppos pos -N") With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True})
        client.StandardInput.Write(text)
        client.StandardInput.Close()
        Dim output As String = client.StandardOutput.ReadToEnd()
        client.WaitForExit()
        Return output
    End Function

    ' Puts the tests' own data back.
    Public Shared Sub LoadData()
        Sql(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "data.sql")))
    End Sub
End Class
