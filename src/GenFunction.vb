Imports Datamate.Mediware.CAS.Domain

Public Class GenFunction
    ''' <summary>Sends a browser without a signed-in user to the sign-in page.</summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        ' CStr of a missing session entry gives Nothing, which counts as not signed in, just like
        ' an empty code.
        If String.IsNullOrEmpty(CStr(context.Session("UserCode"))) Then
            ' Redirect with one argument ends the response, so the calling page stops here.
            context.Response.Redirect("~/Login.aspx")
        End If
    End Sub

    ''' <summary>Fills [HospitalName] and [HospitalAddress]; an empty HoCode means the signed-in hospital.</summary>
    Public Sub HospitalInformation(ByRef Report As String, ByVal HoCode As String)
        ' In VB a Nothing HoCode also equals "", so it also falls back to the session's hospital.
        If HoCode = "" Then HoCode = CStr(HttpContext.Current.Session("HoCode"))
        Dim hospital As DataTable = DataAccess.GetDataTable("SELECT HospitalName, HospitalAddress FROM Hospital WHERE HoCode = @HoCode",
                                                            New MySqlParameter("@HoCode", HoCode))
        ' An unknown HoCode yields no rows, so Rows(0) throws; otherwise every occurrence of each
        ' placeholder is replaced.
        Report = Report.Replace("[HospitalName]", hospital.Rows(0)("HospitalName")).Replace("[HospitalAddress]", hospital.Rows(0)("HospitalAddress"))
    End Sub

    ''' <summary>Appends a dated entry to ~/App_Data/ErrorLog.txt.</summary>
    Public Sub AddToLogFile(ByVal Message As String, ByVal ex As Exception, ByVal Detail1 As String, ByVal Detail2 As String)
        Dim folder As String = HttpContext.Current.Server.MapPath("~/App_Data")
        Directory.CreateDirectory(folder)
        Dim entry As New StringBuilder
        ' Invariant culture keeps the timestamp layout fixed whatever the server's culture.
        entry.AppendLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & Message)
        If ex IsNot Nothing Then entry.AppendLine(ex.ToString())
        If Detail1 <> "" Then entry.AppendLine(Detail1)
        If Detail2 <> "" Then entry.AppendLine(Detail2)
        File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), entry.ToString())
    End Sub

    ''' <summary>
    ''' With addScriptTag the script is wrapped in jQuery's document-ready handler; the final True
    ''' passed to RegisterClientScriptBlock is what adds the script element.
    ''' </summary>
    Public Sub RunScript(ByVal Page As Page, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ' The key joins the time to the second with a Rnd fraction, so repeated calls in one
        ' request are unlikely to share a key; a repeated key of the same type is emitted only
        ' once.
        Page.ClientScript.RegisterClientScriptBlock(Page.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") + CStr(Rnd(1500)), Script, True)
    End Sub
End Class
