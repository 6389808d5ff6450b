Public Class PageTests
    Implements IClassFixture(Of PageFixture)

    Private Const PagePath As String = "/LabResult/OtherLabPrints.aspx"
    Private ReadOnly Fixture As PageFixture

    Public Sub New(ByVal fixture As PageFixture)
        Me.Fixture = fixture
    End Sub

    Private Shared Function Body(ByVal response As HttpResponseMessage) As String
        ' Fails on any status other than 200 before reading the body, so a redirect to sign-in is
        ' never taken for the page.
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub WithoutSessionSendsToSignInAndServesAfterIt()
        Using client As HttpClient = PageFixture.NewClient()
            Dim first As HttpResponseMessage = client.GetAsync(PagePath & "?Page=x").Result
            Assert.Equal(HttpStatusCode.Found, first.StatusCode)
            ' The Location is the bare sign-in path, with no ReturnUrl added.
            Assert.Equal("/Login.aspx", first.Headers.Location.OriginalString)
            ' Reuses the client that was just redirected, showing that signing in lets the same
            ' browser through.
            Assert.Equal(HttpStatusCode.OK, PageFixture.SignedInGet(PagePath & "?Page=x", client).StatusCode)
        End Using
    End Sub

    ''' <summary>
    ''' A quoted station list and an empty NS give the same output, because only NS1 and NS2 hold
    ''' pending TH1 rows.
    ''' </summary>
    <Theory>
    <InlineData("'NS1','NS2'")>
    <InlineData("")>
    Public Sub PendingRequisitionsPrintsTheHospitalsPendingSamplesByStation(ByVal ns As String)
        Dim html As String = Body(PageFixture.SignedInGet(PagePath & "?Page=pendingrequesitions&NS=" & ns))
        Assert.Contains("Test Hospital One", html)
        Assert.Contains("1 Test Street", html)
        Assert.Contains(DateTime.Now.ToString("dd/MM/yyyy"), html)
        Assert.Contains("Test User One", html)
        Dim lines As New List(Of String)
        ' Collects, in page order, each station heading and, for each sample row, its serial
        ' number, the code before the hyphen in the next cell, and the text of the cell after
        ' that.
        For Each found As Match In Regex.Matches(html, "Nursing Station &nbsp; : &nbsp;([^<]*) </b>|>(\d+)</td>\s*<td[^>]*>(\w+)-[^<]*</td>\s*<td[^>]*>([^<]*)</td>")
            lines.Add(If(found.Groups(1).Success, found.Groups(1).Value, found.Groups(2).Value & " " & found.Groups(3).Value & " " & found.Groups(4).Value))
        Next
        ' Rows follow NS_CODE, then USD_PICKUPDATE. TP3's NULL date sorts first in MySQL ascending
        ' order and prints empty. TP4 and TP6 (Collected) and TP7 (TH2) are absent, and numbering
        ' restarts at 1 under Ward Two.
        Assert.Equal({"Ward One", "1 TP3 ", "2 TP2 02/01/2026 08:00 AM", "3 TP1 02/01/2026 10:00 AM", "Ward Two", "1 TP5 02/01/2026 09:00 AM"}, lines)
    End Sub

    <Fact>
    Public Sub PendingRequisitionsWithoutPendingRowsShowsNoData()
        ' NS3's only row is Collected, so no station heading is printed.
        Dim html As String = Body(PageFixture.SignedInGet(PagePath & "?Page=PendingRequesitions&NS='NS3'"))
        Assert.Contains("<div>---No Data Found--</div>", html)
        Assert.DoesNotContain("Nursing Station", html)
    End Sub

    <Fact>
    Public Sub FailureIsLoggedAndShownThroughShowError()
        Dim logFile As String = Path.Combine(Fixture.Root, "src", "App_Data", "ErrorLog.txt")
        ' Keeps the log's earlier text so that only this request's new entry is checked.
        Dim before As String = If(File.Exists(logFile), File.ReadAllText(logFile), "")
        ' Leaving out NS is the case this test uses to make the print fail.
        Dim html As String = Body(PageFixture.SignedInGet(PagePath & "?Page=PendingRequesitions"))
        ' Matches RunScript's ready wrapper exactly, including its three spaces.
        Assert.Contains("$(document).ready(function() {   ShowError('Error','Something wrong happens ')});", html)
        ' Substring(before.Length) reads only the text appended during this request.
        Assert.Contains("Method : LoadPendingRequestionPrint", File.ReadAllText(logFile).Substring(before.Length))
    End Sub

    <Fact>
    Public Sub OtherPageShowsTheEmptyPrintPreview()
        Assert.Equal(2354, New FileInfo(Path.Combine(Fixture.Root, "src", "ASP", "labresult_otherlabprints_aspx.txt")).Length)
        Dim html As String = Body(PageFixture.SignedInGet(PagePath & "?Page=Other"))
        Assert.Contains("<span id=""spTitle"">Print Preview</span>", html)
        Assert.Contains("value=""Print""", html)
        Assert.Contains("function ShowError(title, message)", html)
        ' An unrecognised Page value leaves the print area holding nothing but whitespace.
        Assert.Matches("<div id=""PrintAreaDiv"">\s*</div>", html)
        Assert.EndsWith("</html>", html.TrimEnd())
        ' Ignoring the DTD lets the doctype pass, while the reader still needs the whole page to
        ' be well-formed XML with html as its root.
        Dim settings As New Xml.XmlReaderSettings With {.DtdProcessing = Xml.DtdProcessing.Ignore}
        Using reader As Xml.XmlReader = Xml.XmlReader.Create(New StringReader(html.Trim()), settings)
            Assert.Equal("html", XDocument.Load(reader).Root.Name.LocalName)
        End Using
        Using client As HttpClient = PageFixture.NewClient()
            ' A fresh client that never signed in gets the script, matched by its header text.
            Assert.Contains("jQuery JavaScript Library v1.9.1", client.GetStringAsync("/jqueryui/js/jquery-1.9.0.js").Result)
        End Using
    End Sub
End Class
