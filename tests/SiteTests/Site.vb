'--- Drives the running site (./site start) over HTTP as a browser would: GETs, and form posts made
'--- from the fields that the page rendered.
Module Site

    ReadOnly Client As New HttpClient With {
        .BaseAddress = New Uri("http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/")}

    Function GetPage(ByVal path As String) As String
        Return Read(Client.GetAsync(path).Result)
    End Function

    '--- Posts the page's text and hidden fields back, with the given name and value pairs in place of
    '--- the fields of those names.
    Function PostBack(ByVal path As String, ByVal page As String, ByVal ParamArray extra As String()) As String
        Dim fields As New List(Of KeyValuePair(Of String, String))
        For Each input As Match In Regex.Matches(page, "<input type=""(?:hidden|text)"" name=""([^""]*)""[^>]*?value=""([^""]*)""")
            fields.Add(New KeyValuePair(Of String, String)(input.Groups(1).Value, WebUtility.HtmlDecode(input.Groups(2).Value)))
        Next
        For i As Integer = 0 To extra.Length - 1 Step 2
            Dim name As String = extra(i)
            fields.RemoveAll(Function(f) f.Key = name)
            fields.Add(New KeyValuePair(Of String, String)(name, extra(i + 1)))
        Next
        Return Read(Client.PostAsync(path, New FormUrlEncodedContent(fields)).Result)
    End Function

    Private Function Read(ByVal response As HttpResponseMessage) As String
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    '--- The grid's rows in page order, child grids' included, each as its cells' texts joined by "|";
    '--- a text field counts by its value, and a row that holds only a child grid is left out.
    Function GridRows(ByVal page As String) As List(Of String)
        Dim grid As String = page.Substring(page.IndexOf("<table id=""oGrid"""))
        Dim rows As New List(Of String)
        For Each row As String In Regex.Split(grid.Substring(0, grid.LastIndexOf("</table>")), "<tr")
            Dim cells = Regex.Matches(row, "<t[dh][^>]*>(?:([^<]*)|<input type=""text"" [^>]*value=""([^""]*)"" />)</t[dh]>")
            If cells.Count > 0 Then rows.Add(String.Join("|", cells.Select(Function(c) WebUtility.HtmlDecode(c.Groups(1).Value & c.Groups(2).Value))))
        Next
        Return rows
    End Function

    Function DataFile(ByVal folder As String) As DataSet
        Dim data As New DataSet
        data.ReadXml(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "src", folder, "dataset.xml"))
        Return data
    End Function

End Module
