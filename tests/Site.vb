''' <summary>The started site as a browser sees it, and the database that the tests put their rows into.</summary>
Public Class Site
    Public Const Url As String = "http://127.0.0.1:8080/"
    Public Const Connection As String = "Host=127.0.0.1;Database=fainterface;Username=fainterface;Password=fainterface"

    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New Net.CookieContainer()})
    Public Html As String

    Public Shared Sub Sql(ByVal text As String)
        Using con As New Npgsql.NpgsqlConnection(Connection), cmd As New Npgsql.NpgsqlCommand(text, con)
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Signs in through the stand-in, which opens the page.</summary>
    Public Shared Function SignIn(ByVal hospitalCode As String) As Site
        Dim s As New Site
        s.Send("stubs/SignIn.aspx", New Dictionary(Of String, String) From {{"UserCode", "u1"}, {"HoCode", hospitalCode}})
        Return s
    End Function

    ''' <summary>GET, or POST of the form when given; returns the path that the response came from.</summary>
    Public Function Send(ByVal path As String, Optional ByVal form As Dictionary(Of String, String) = Nothing) As String
        Dim r = If(form Is Nothing, client.GetAsync(Url & path), client.PostAsync(Url & path, New FormUrlEncodedContent(form))).Result
        Html = r.Content.ReadAsStringAsync().Result
        Return r.RequestMessage.RequestUri.AbsolutePath
    End Function

    ''' <summary>Posts the form back as a click on target would, with the page's fields and the given changes.</summary>
    Public Sub Click(ByVal target As String, Optional ByVal fields As Dictionary(Of String, String) = Nothing, Optional ByVal argument As String = "")
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input [^>]*>")
            If Regex.IsMatch(m.Value, "type=""(hidden|text)""") Then form(Attr(m.Value, "name")) = Net.WebUtility.HtmlDecode(Attr(m.Value, "value"))
        Next
        If fields IsNot Nothing Then fields.ToList().ForEach(Sub(f) form(f.Key) = f.Value)
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        Send("FA_DiscountCategoryMarking.aspx", form)
    End Sub

    ''' <summary>The page method that the account boxes call, with its JSON argument; returns the text that it answers.</summary>
    Public Function LoadAjax(ByVal json As String) As String
        Dim r = client.PostAsync(Url & "FA_DiscountCategoryMarking.aspx/LoadAjax", New StringContent(json, Text.Encoding.UTF8, "application/json")).Result
        Return Regex.Unescape(r.Content.ReadAsStringAsync().Result)
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Return Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>The value of the input with that id.</summary>
    Public Function Value(ByVal id As String) As String
        Return Attr(Regex.Match(Html, "<input [^>]*id=""" & id & """[^>]*>").Value, "value")
    End Function

    ''' <summary>The category codes of the grid's rows, in order.</summary>
    Public Function Rows() As String
        Return String.Join(",", Regex.Matches(Html, "hdnDisCatCode_\d+"" type=""hidden"" value=""(\d+)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
    End Function
End Class
