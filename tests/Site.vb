' Drives the running site over HTTP as a browser does, and sets up and reads the database it uses.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Site

    Public Const Url As String = "http://127.0.0.1:8080/"
    Private ReadOnly ConnectionString As String =
        XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.config")).<configuration>.<connectionStrings>.<add>.@connectionString

    ''' <summary>Opens the Forecast page (which creates its tables), then puts in the rows of seed.sql.</summary>
    Public Function Seed() As String
        Open("Forecast.aspx")
        Query(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.sql")))
        Return Open("Forecast.aspx")
    End Function

    Public Function Open(ByVal page As String) As String
        Using client As New WebClient With {.Encoding = Encoding.UTF8}
            Return client.DownloadString(Url & page)
        End Using
    End Function

    ''' <summary>
    ''' Posts the form in html back: its hidden and text fields, ticked boxes and selected options,
    ''' with the given name/value pairs put over them (Nothing leaves a field out). A button is
    ''' posted as one of the pairs.
    ''' </summary>
    Public Function PostBack(ByVal page As String, ByVal html As String, ByVal ParamArray fields() As String) As String
        Dim form As New NameValueCollection
        For Each tag As Match In Regex.Matches(html, "<input[^>]*>")
            Dim type As String = If(Attr(tag.Value, "type"), "text")
            If type = "hidden" OrElse type = "text" OrElse (type = "checkbox" AndAlso tag.Value.Contains("checked")) Then
                form(Attr(tag.Value, "name")) = If(Attr(tag.Value, "value"), "on")
            End If
        Next
        For Each list As Match In Regex.Matches(html, "<select[^>]*>.*?</select>", RegexOptions.Singleline)
            Dim chosen As Match = Regex.Match(list.Value, "<option[^>]*selected[^>]*>")
            If Not chosen.Success Then chosen = Regex.Match(list.Value, "<option[^>]*>")
            form(Attr(list.Value, "name")) = Attr(chosen.Value, "value")
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            If fields(i + 1) Is Nothing Then form.Remove(fields(i)) Else form(fields(i)) = fields(i + 1)
        Next
        Using client As New WebClient With {.Encoding = Encoding.UTF8}
            Return Encoding.UTF8.GetString(client.UploadValues(Url & page, form))
        End Using
    End Function

    Public Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>Runs SQL on the site's database; @p0, @p1 and on take the values.</summary>
    Public Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Using cnn As New MySqlConnection(ConnectionString)
            cnn.Open()
            Using cmd As New MySqlCommand(sql, cnn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Dim dt As New DataTable
                Using adapter As New MySqlDataAdapter(cmd)
                    adapter.Fill(dt)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>The first column of each row that sql returns, as text.</summary>
    Public Function Rows(ByVal sql As String) As IEnumerable(Of String)
        Return Query(sql).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToList
    End Function

    Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim dt As DataTable = Query(sql, values)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
    End Function

End Module
