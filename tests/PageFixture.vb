''' <summary>Runs start.sh, waits until the page answers, writes the tests' own rows, and ends start.sh at the end.</summary>
Public Class PageFixture
    Implements IDisposable

    Public Const BaseUrl As String = "http://127.0.0.1:8080"
    Public ReadOnly Root As String
    Private ReadOnly Server As Process

    Public Sub New()
        Root = AppContext.BaseDirectory
        ' TrimEnd drops a trailing slash so that GetDirectoryName returns the parent rather than
        ' the same folder; with no start.sh anywhere up to the root, the loop ends in an
        ' exception.
        Do Until File.Exists(Path.Combine(Root, "start.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        ' Runs from Root so that paths inside start.sh resolve there; the process is kept so
        ' Dispose can end it.
        Server = Process.Start(New ProcessStartInfo("bash", "start.sh") With {.WorkingDirectory = Root})
        Dim deadline As DateTime = DateTime.Now.AddMinutes(10)
        Using client As HttpClient = NewClient()
            ' Polls once a second for up to ten minutes, and gives up at once if start.sh exits.
            Do Until Answers(client)
                If Server.HasExited OrElse DateTime.Now > deadline Then Throw New InvalidOperationException("start.sh did not serve the page")
                Threading.Thread.Sleep(1000)
            Loop
        End Using
        Using connection As New MySqlConnection("Server=127.0.0.1;Database=lab;User ID=lab;Password=lab")
            connection.Open()
            ' Deleting first keeps reruns from duplicating rows. TP3 has no pickup date, TP4 and
            ' TP6 are Collected, and TP7 belongs to TH2, so the tests have rows to include and
            ' rows to drop.
            Dim rows As String = "
                DELETE FROM IPSampleCollection WHERE HO_CODE IN ('TH1', 'TH2');
                DELETE FROM Hospital WHERE HoCode IN ('TH1', 'TH2');
                DELETE FROM UserProfile WHERE UserCode = 'TU1';
                INSERT INTO Hospital VALUES ('TH1', 'Test Hospital One', '1 Test Street'), ('TH2', 'Test Hospital Two', '2 Test Street');
                INSERT INTO UserProfile VALUES ('TU1', 'Test User One');
                INSERT INTO IPSampleCollection (HO_CODE, NS_CODE, NSC_DESC, PT_NO, PTC_PTNAME, USD_PICKUPDATE, PDC_DESC, BDC_NO, PPC_CONTAINER, SMC_DESC, SampleStatus) VALUES
                ('TH1', 'NS1', 'Ward One', 'TP1', 'Patient One', '2026-01-02 10:00', 'CBC', 'B1', 'EDTA', 'Blood', 'Pending'),
                ('TH1', 'NS1', 'Ward One', 'TP2', 'Patient Two', '2026-01-02 08:00', 'CBC', 'B2', 'EDTA', 'Blood', 'Pending'),
                ('TH1', 'NS1', 'Ward One', 'TP3', 'Patient Three', NULL, 'Urine', 'B3', 'Cup', 'Urine', 'Pending'),
                ('TH1', 'NS1', 'Ward One', 'TP4', 'Patient Four', '2026-01-02 07:00', 'CBC', 'B4', 'EDTA', 'Blood', 'Collected'),
                ('TH1', 'NS2', 'Ward Two', 'TP5', 'Patient Five', '2026-01-02 09:00', 'Sugar', 'B5', 'Fluoride', 'Blood', 'Pending'),
                ('TH1', 'NS3', 'Ward Three', 'TP6', 'Patient Six', '2026-01-02 09:00', 'Sugar', 'B6', 'Fluoride', 'Blood', 'Collected'),
                ('TH2', 'NS1', 'Ward Other', 'TP7', 'Patient Seven', '2026-01-02 06:00', 'CBC', 'B7', 'EDTA', 'Blood', 'Pending');"
            Using command As New MySqlCommand(rows, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function Answers(ByVal client As HttpClient) As Boolean
        Try
            ' A 302 means the page ran and sent the unsigned browser to sign-in, so the site is
            ' up; any other status keeps the loop waiting.
            Return client.GetAsync("/LabResult/OtherLabPrints.aspx?Page=x").Result.StatusCode = HttpStatusCode.Found
        Catch ex As AggregateException
            ' Connection failures while the server starts surface through .Result as
            ' AggregateException and count as not ready yet.
            Return False
        End Try
    End Function

    ''' <summary>A browser of its own: cookies kept, redirects not followed.</summary>
    Public Shared Function NewClient() As HttpClient
        ' Without auto-redirect, tests see each 302 and its Location; the cookie container keeps
        ' the session cookie across this client's requests.
        Return New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(BaseUrl)}
    End Function

    ''' <summary>Signs in as TU1 of TH1 through the stand-in and returns the page at PageUrl, in a new browser or the one given.</summary>
    Public Shared Function SignedInGet(ByVal PageUrl As String, Optional ByVal client As HttpClient = Nothing) As HttpResponseMessage
        If client Is Nothing Then client = NewClient()
        ' Escaping keeps the page's own query, such as ?Page=x, inside ReturnUrl rather than
        ' turning it into extra sign-in parameters.
        Dim signIn As HttpResponseMessage = client.GetAsync("/Login.aspx?UserCode=TU1&HoCode=TH1&ReturnUrl=" & Uri.EscapeDataString(PageUrl)).Result
        Return client.GetAsync(signIn.Headers.Location).Result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill(True) ends the whole process tree that start.sh began, and WaitForExit blocks until
        ' it has gone.
        Server.Kill(True)
        Server.WaitForExit()
    End Sub
End Class
