''' <summary>
''' A page of the site as a browser holds it: the HTML last served, whose form fields are posted
''' back with each change, as a browser submits the form.
''' </summary>
Public Class WebPage
    Shared ReadOnly Client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}
    ReadOnly path As String
    ReadOnly Html As String

    Sub New(path As String, response As HttpResponseMessage)
        Me.path = path
        Html = response.Content.ReadAsStringAsync().Result
        Assert.True(response.StatusCode = HttpStatusCode.OK, Html)
    End Sub

    Public Shared Function Open(path As String) As WebPage
        Return New WebPage(path, Client.GetAsync(path).Result)
    End Function

    ''' <summary>Posts the form back with the given name and value pairs set; Nothing leaves a field out.</summary>
    Public Function Post(ParamArray changes As String()) As WebPage
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input ([^>]*)>")
            Dim attributes As Dictionary(Of String, String) = Regex.Matches(input.Groups(1).Value, "(\w+)=""([^""]*)""").ToDictionary(Function(a) a.Groups(1).Value, Function(a) WebUtility.HtmlDecode(a.Groups(2).Value))
            Select Case attributes("type")
                Case "hidden", "text" : fields(attributes("name")) = If(attributes.GetValueOrDefault("value"), "")
                Case "checkbox" : If attributes.ContainsKey("checked") Then fields(attributes("name")) = "on"
            End Select
        Next
        For Each list As Match In Regex.Matches(Html, "<select name=""(\w+)""")
            Dim listItems As IEnumerable(Of Match) = Items(list.Groups(1).Value)
            Dim chosen As Match = If(listItems.FirstOrDefault(Function(o) o.Groups(1).Success), listItems.FirstOrDefault())
            If chosen IsNot Nothing Then fields(list.Groups(1).Value) = WebUtility.HtmlDecode(chosen.Groups(2).Value)
        Next
        For i As Integer = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Dim form As New FormUrlEncodedContent(fields.Where(Function(f) f.Value IsNot Nothing))
        Return New WebPage(path, Client.PostAsync(path, form).Result)
    End Function

    Public Function Value(name As String) As String
        Dim input As Match = Regex.Match(Html, "<input [^>]*name=""" & name & """[^>]*>")
        Return WebUtility.HtmlDecode(Regex.Match(input.Value, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The items of a drop-down list as value=text.</summary>
    Public Function Options(name As String) As String()
        Return Items(name).Select(Function(o) WebUtility.HtmlDecode(o.Groups(2).Value & "=" & o.Groups(3).Value)).ToArray()
    End Function

    Function Items(name As String) As IEnumerable(Of Match)
        Dim list As String = Regex.Match(Html, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(list, "<option (selected=""selected"" )?value=""([^""]*)"">([^<]*)</option>")
    End Function

    ''' <summary>The text of each alert the page shows, its string literals joined; each statement must end with ";".</summary>
    Public Function Alerts() As String()
        Return Regex.Matches(Html, "alert\(((?:'[^']*'|""(?:\\.|[^""\\])*""|[^'""()])*)\)(;?)").Select(
            Function(a)
                Assert.Equal(";", a.Groups(2).Value)
                Return String.Concat(Regex.Matches(a.Groups(1).Value, "'([^']*)'|""((?:\\.|[^""\\])*)""").Select(Function(s) s.Groups(1).Value & s.Groups(2).Value))
            End Function).ToArray()
    End Function

    ''' <summary>The rows of GridView1, header first, each as its cells' text.</summary>
    Public Function GridRows() As String()()
        Dim table As String = Regex.Match(Html, "<table [^>]*id=""GridView1"".*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(table, "<tr>(.*?)</tr>", RegexOptions.Singleline).Select(
            Function(r) Regex.Matches(r.Groups(1).Value, "<t[hd][^>]*>(.*?)</t[hd]>").Select(Function(c) WebUtility.HtmlDecode(c.Groups(1).Value).Trim(ChrW(160), " "c)).ToArray()).ToArray()
    End Function
End Class
