''' <summary>
''' The whole stack, started as the README's "up" starts it but with catalogs of its own, and a
''' browser's view of its pages: GET Default.aspx, then POST back with the page's hidden fields.
''' </summary>
Public Class Stack
    Implements IDisposable

    ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", ".."))
    ReadOnly Run As String = Path.Combine(Path.GetTempPath(), "backend-" & Guid.NewGuid().ToString("N"))
    ' No cookies: every request stands for a user of its own, as ASP.NET runs one session's requests one at a time.
    ReadOnly Client As New HttpClient(New HttpClientHandler With {.UseCookies = False}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/"), .Timeout = TimeSpan.FromMinutes(3)}

    Public Sub New()
        Script("up")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Script("stop")
        Directory.Delete(Run, True)
    End Sub

    Private Sub Script(command As String)
        Dim info As New ProcessStartInfo("bash", {Path.Combine(Root, "backend.sh"), command})
        info.Environment("BACKEND_RUN") = Run
        Using script = Process.Start(info)
            script.WaitForExit()
            If script.ExitCode <> 0 Then Throw New InvalidOperationException("backend.sh " & command & " failed")
        End Using
    End Sub

    ''' <summary>Replaces the branches of a catalog, each given as aCve, aDes, aUrl, aPsw.</summary>
    Public Sub Branches(catalog As String, ParamArray rows As Object()())
        Sql(catalog, "DELETE FROM Suc")
        For Each row In rows
            Sql(catalog, "INSERT INTO Suc (aCve, aDes, aUrl, aPsw) VALUES ($p1, $p2, $p3, $p4)", row)
        Next
    End Sub

    ''' <summary>Replaces BDPdv's parameter row '0001' by one with this authorization.</summary>
    Public Sub Licence(authorized As String, demo As String, operation As Date)
        Sql("BDPdv", "DELETE FROM PdvPrm")
        Sql("BDPdv", "INSERT INTO PdvPrm (PdvPrm_Cve, PdvPrm_SisAut, PdvPrm_SisDem, PdvPrm_FecOpe) VALUES ('0001', $p1, $p2, $p3)",
            authorized, demo, operation.ToString("yyyy-MM-dd"))
    End Sub

    Private Sub Sql(catalog As String, text As String, ParamArray values As Object())
        Using cnn As New SqliteConnection("Data Source=" & Path.Combine(Run, "data", catalog & ".db")), cmd = cnn.CreateCommand()
            cnn.Open()
            cmd.CommandText = text
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("$p" & (i + 1), values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Open(app As String) As String
        Return Client.GetStringAsync(app & "/Default.aspx").Result
    End Function

    ''' <summary>Opens the page, then presses a button with a branch (the first one unless named) and a password.</summary>
    Public Function Press(app As String, button As String, password As String, Optional branch As String = Nothing) As HttpResponseMessage
        Return Post(app, Open(app), button, password, branch)
    End Function

    ''' <summary>Posts an opened page back with a button, a branch (the first one unless named) and a password.</summary>
    Public Function Post(app As String, page As String, button As String, password As String, Optional branch As String = Nothing) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String) From {
            {"__VIEWSTATE", Hidden(page, "__VIEWSTATE")}, {"__EVENTVALIDATION", Hidden(page, "__EVENTVALIDATION")},
            {"DropDownList1", If(branch, Options(page)(0))}, {"txtPsw", password}, {button, button}}
        Return Client.PostAsync(app & "/Default.aspx", New FormUrlEncodedContent(form)).Result
    End Function

    ''' <summary>Presses a button while other users, at the same time, keep pressing another with a wrong password and are refused.</summary>
    Public Function PressWhileOthersAreRefused(app As String, button As String, password As String, refused As String, wrongPassword As String) As HttpResponseMessage
        ' Both paths run once first, so that the others' clicks keep coming while the report is made.
        Dim page = Open(app)
        Press(app, button, password).Dispose()
        Post(app, page, refused, wrongPassword).Dispose()
        Dim answer = Task.Run(Function() Press(app, button, password))
        Parallel.For(0, 3, Sub(user)
                               Do Until answer.IsCompleted
                                   Assert.Equal("Contraseña inválida...", Message(Post(app, page, refused, wrongPassword).Content.ReadAsStringAsync().Result))
                               Loop
                           End Sub)
        Return answer.Result
    End Function

    Public Shared Function Options(page As String) As String()
        Return Regex.Matches(page, "<option[^>]*>([^<]*)</option>").Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    Public Shared Function Message(page As String) As String
        Return Regex.Match(page, "<span id=""lblMsg"">([^<]*)</span>").Groups(1).Value
    End Function

    Public Shared Function Today() As String
        Return Date.Today.ToString("dd-MMM-yyyy", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Hidden(page As String, name As String) As String
        Return Regex.Match(page, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value
    End Function
End Class

<CollectionDefinition("stack")>
Public Class StackCollection
    Implements ICollectionFixture(Of Stack)
End Class
