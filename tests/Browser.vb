Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' Uses the search page as a browser does: one session, and the form posted back with its hidden fields and chosen values.
Public Class Browser
    ''' <summary>
    ''' Open and Follow both build their request address from this page, and Follow resolves a
    ''' relative Location header against it.
    ''' </summary>
    Public Const Site As String = "http://127.0.0.1:8080/SearchTranferOrRequestDocument.aspx"
    ''' <summary>
    ''' Redirects are not followed, so a test can read Location after Back. The cookie container
    ''' keeps one session across every request of a Browser instance, and the filter-memory test
    ''' depends on that.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer})
    ''' <summary>
    ''' This holds the last address that answered with a page rather than a redirect. PostBack posts
    ''' here, as a form posts back to its own address.
    ''' </summary>
    Private url As String
    Public Html As String
    Public Location As String

    Public Function Open(ByVal query As String) As Browser
        Return Send(Site & "?" & query, Nothing)
    End Function

    Public Function Follow() As Browser
        Return Send(New Uri(New Uri(Site), Location).ToString(), Nothing)
    End Function

    ' target: the control whose event runs ("" for a plain submit); fields: "name=value", in place of the form's own values of those names.
    Public Function PostBack(ByVal target As String, ByVal ParamArray fields() As String) As Browser
        ' These are the names the caller supplies, plus __EVENTTARGET. The add lambda skips them,
        ' so each such name is posted once, carrying the caller's value or the target.
        Dim given = fields.Select(Function(field) field.Split("="c)(0)).Append("__EVENTTARGET").ToList()
        Dim form As New List(Of KeyValuePair(Of String, String))
        Dim add = Sub(name As String, value As String)
                      If Not given.Contains(name) Then form.Add(New KeyValuePair(Of String, String)(name, value))
                  End Sub
        ' Hidden fields are matched only in the attribute order type, name, id, value. Their
        ' values are HTML-decoded because FormUrlEncodedContent encodes them again.
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            add(m.Groups(1).Value, WebUtility.HtmlDecode(m.Groups(2).Value))
        Next
        ' Each list posts what Selected returns: its marked option, or else its first option. A
        ' list with no options is left out.
        For Each m As Match In Regex.Matches(Html, "<select name=""(\w+)""")
            If Selected(m.Groups(1).Value) IsNot Nothing Then add(m.Groups(1).Value, Selected(m.Groups(1).Value))
        Next
        ' Only checked boxes are posted, each with "on", so an unchecked box is absent from the
        ' form, as in a browser.
        For Each m As Match In Regex.Matches(Html, "<input id=""\w+"" type=""checkbox"" name=""(\w+)"" checked=""checked""")
            add(m.Groups(1).Value, "on")
        Next
        ' The name ends at the first "=", and the value is everything after it. For example,
        ' "a=b=c" posts a with "b=c".
        For Each field In fields
            form.Add(New KeyValuePair(Of String, String)(field.Split("="c)(0), field.Substring(field.IndexOf("="c) + 1)))
        Next
        form.Add(New KeyValuePair(Of String, String)("__EVENTTARGET", target))
        Return Send(url, New FormUrlEncodedContent(form))
    End Function

    Private Function Send(ByVal address As String, ByVal content As HttpContent) As Browser
        ' Content Nothing means a GET; otherwise the content is posted. The call blocks on Result.
        Dim response = If(content Is Nothing, client.GetAsync(address), client.PostAsync(address, content)).Result
        Html = response.Content.ReadAsStringAsync().Result
        ' Location is Nothing unless the response carries the header.
        Location = response.Headers.Location?.ToString()
        ' A non-OK response that has no Location throws with the status code and the body, so a
        ' server error fails the test with its page text.
        If response.StatusCode <> HttpStatusCode.OK AndAlso Location Is Nothing Then Throw New Exception(CInt(response.StatusCode) & " " & Html)
        ' After a redirect, url keeps the earlier page, so a later PostBack still goes to a form
        ' page.
        If Location Is Nothing Then url = address
        Return Me
    End Function

    ' "value:text" of each option of a list.
    Public Function Options(ByVal list As String) As List(Of String)
        ' The selected attribute may come before or after value. Each item comes out as
        ' value:text, for example "12:December".
        Return (From m As Match In Regex.Matches(ListHtml(list), "<option (?:selected=""selected"" )?value=""([^""]*)""(?: selected=""selected"")?>([^<]*)<")
                Select m.Groups(1).Value & ":" & WebUtility.HtmlDecode(m.Groups(2).Value)).ToList()
    End Function

    Public Function Selected(ByVal list As String) As String
        ' Each alternative fills only one of groups 1 and 2. Joining them on return therefore
        ' yields whichever one matched.
        Dim m = Regex.Match(ListHtml(list), "<option (?:selected=""selected"" value=""([^""]*)""|value=""([^""]*)"" selected=""selected"")")
        ' With no option marked, the first option is the one a browser would submit.
        If Not m.Success Then m = Regex.Match(ListHtml(list), "<option value=""([^""]*)""")
        Return If(m.Success, m.Groups(1).Value & m.Groups(2).Value, Nothing)
    End Function

    Private Function ListHtml(ByVal list As String) As String
        ' The lazy, single-line match stops at the first closing tag, so only this list's options
        ' are read. An unknown list gives "", so Options returns an empty list and Selected
        ' returns Nothing.
        Return Regex.Match(Html, "<select name=""" & list & """.*?</select>", RegexOptions.Singleline).Value
    End Function

    ' The text of a label, button or check box.
    Public Function Text(ByVal id As String) As String
        ' "for" covers a check box's label. The text must be at least one character, so an empty
        ' label gives "", as does an unknown id.
        Return WebUtility.HtmlDecode(Regex.Match(Html, "(?:id|for)=""" & id & """[^>]*>([^<]+)<").Groups(1).Value)
    End Function

    Public Function Headings() As List(Of String)
        Return (From m As Match In Regex.Matches(Html, "<th [^>]*>([^<]*)</th>") Select m.Groups(1).Value).ToList()
    End Function

    ' The document and batch numbers of the results table, in order.
    Public Function Numbers() As List(Of String)
        ' Only the first table body is searched, so headings and pager text add no numbers.
        Dim body = Regex.Match(Html, "<tbody>(.*?)</tbody>", RegexOptions.Singleline).Groups(1).Value
        ' A match is capitals and hyphens ending in -digits, such as T-001, HQ-R-001 or RO-001.
        ' Matches keep their order in the table, including numbers in other columns.
        Return (From m As Match In Regex.Matches(body, "\b[A-Z][A-Z-]*-\d+\b") Select m.Value).ToList()
    End Function

    Public Function Results() As String
        Return Regex.Match(Html, "<div id=""responseText"">(.*?)</table>", RegexOptions.Singleline).Groups(1).Value.Replace("\u0026", "&").Replace("&amp;", "&")
    End Function

    ' Runs a statement in the page's database, as the site's user.
    Public Shared Sub Sql(ByVal statement As String)
        ' Passing the arguments as an array keeps the statement one argument, spaces included.
        Using mysql = Process.Start("mysql", {"-h127.0.0.1", "-uinventory", "-pinventory", "inventory", "-e", statement})
            mysql.WaitForExit()
            ' A non-zero exit fails the calling test at once.
            Assert.Equal(0, mysql.ExitCode)
        End Using
    End Sub
End Class
