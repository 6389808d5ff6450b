Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text
Imports System.Data
Imports System.Globalization
Imports Datamate.Mediware.CAS.Domain

Partial Class LAB_OtherLabPrints
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs only on the first GET, not on postbacks. ToUpper makes the match case-insensitive. A
    ''' request without a Page value makes ToUpper fail on Nothing. Any value other than
    ''' PENDINGREQUESITIONS leaves PrintAreaDiv with its placeholder whitespace.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Dim _General As New GenFunction
            _General.CheckSession()
            Dim _PageType As String
            _PageType = Request("Page").ToUpper
            Select Case _PageType
                Case "PENDINGREQUESITIONS"
                    LoadPendingRequestionPrint()
            End Select
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' With addScriptTag True the script is wrapped in a jQuery ready handler. The key joins a
    ''' seconds timestamp with a Rnd value so that two registrations in the same second still get
    ''' different keys.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") + CStr(Rnd(1500)), Script, True)
    End Sub
    ''' <summary>
    ''' Loads the HTML template, fills [PrintDate], [UserName] and [Details], and puts the result
    ''' into PrintAreaDiv. Any exception along the way is logged and shown to the client as a
    ''' generic error.
    ''' </summary>
    Private Sub LoadPendingRequestionPrint()
        Dim _reportData As String = ""
        Dim _data As New StringBuilder
        Dim _General As New GenFunction
        _data.Append("")
        Try

            spTitle.InnerText = "Pending Requisition"

            Dim _Reader As StreamReader
            Dim _FilePath As String = Server.MapPath("~") + "\LabResult\html\"
            Dim _FileInfo As New System.IO.FileInfo(_FilePath & "PendingRequesitionPrint.htm")
            _Reader = _FileInfo.OpenText()
            ' The template is HTML-decoded before the bracketed placeholders are replaced.
            _reportData = (Server.HtmlDecode(_Reader.ReadToEnd))
            _Reader.Close()
            _General.HospitalInformation(_reportData, "")

            _reportData = _reportData.Replace("[PrintDate]", System.DateTime.Now.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
            Dim _UserProfileBLL As New Datamate.Mediware.CAS.Domain.UserProfileBLL
            Dim _UserDtset As DataTable = _UserProfileBLL.GetDatatable("")
            ' Index (0) takes the first user whose code matches the session. If none matches, it
            ' throws, and the Catch below handles it.
            Dim objUserName = _UserDtset.Select("[UserCode]='" & Session("UserCode") & "'")(0).Item("UserName")
            _reportData = _reportData.Replace("[UserName]", objUserName)

            Dim _strFilter As String = ""
            Dim NSCODE As String = ""
            ' NS is pasted into an IN list as written. For example, NS=1,2 gives "AND [NS_CODE] in
            ' (1,2) ", and Remove(0,4) then strips the leading "AND ".
            If Request("NS").Trim.Length > 0 Then
                NSCODE = Request("NS")
            End If


            Dim _DtTemp As DataTable = New Datamate.Mediware.CAS.Domain.LabResultBLL().GetIPSampleCollectionPendingList(Session("HoCode").ToString.Trim)
            If NSCODE.Trim.Length > 0 Then
                _strFilter &= "AND [NS_CODE] in (" & NSCODE & ") "
            End If
            Dim _dt As New DataTable
            ' Clone copies only the schema. If the filter matches nothing, _dt stays empty but
            ' keeps its columns, and the "No Data Found" branch runs.
            _dt = _DtTemp.Clone
            If _strFilter.Trim.Length > 0 Then
                _strFilter = _strFilter.Remove(0, 4)
                Dim _foundRows() As DataRow = _DtTemp.Select(_strFilter)
                ' CopyToDataTable throws on an empty row set, so it is called only when at least
                ' one row matched.
                If _foundRows.Count > 0 Then
                    _dt = _foundRows.CopyToDataTable
                End If
            Else
                _dt = _DtTemp
            End If

            If _dt.Rows.Count > 0 Then
                _data.AppendLine("<table  class='TableData CommonTable' style='width: %;margin-left: 2%;'>")
                _data.AppendLine("<tr styel='  font-size: 10px;'>")
                _data.AppendLine("<th  align='left' style='width:1%;'>Sl#</th>")
                _data.AppendLine("<th  align='left' style='width:5%;'>Patient</th>")
                _data.AppendLine("<th  align='left' style='width:5%;'>Pickup Date</th>")
                _data.AppendLine("<th  align='left' style='width:5%;'>Procedure</th>")
                _data.AppendLine("<th  align='left' style='width:5%;'>Bed</th>")
                _data.AppendLine("<th  align='left' style='width:5%;'>Container</th>")
                _data.AppendLine("<th  align='left' style='width:5%;'>Type</th>")
                _data.AppendLine("<th  align='left' style='width:5%;'>Status</th>")


                _data.AppendLine("</tr>")


                Dim mView As DataView = New DataView(_dt)

                ' ToTable with distinct=True gives one row per NS_CODE/NSC_DESC pair, and each
                ' pair becomes one nursing-station heading row.
                Dim dtGroup As DataTable = mView.ToTable(True, "NS_CODE", "NSC_DESC")
                For Each objTable In dtGroup.Rows
                    _data.AppendLine("<tr style='  background: rgba(255, 255, 255, 0);  font-size: 10px;'><td colspan='8'><b>Nursing Station &nbsp; : &nbsp;" & objTable("NSC_DESC") & " </b></td></tr>")

                    Dim rowcount As Integer = 0
                    Dim strSort As String = "USD_PICKUPDATE Asc"
                    ' Each station's rows are sorted by pickup date, earliest first. rowcount
                    ' resets for each station, so Sl# restarts at 1 under every heading.
                    For Each objRow As DataRow In _dt.Select("NS_CODE='" & objTable("NS_CODE") & "'", strSort).CopyToDataTable.Rows
                        rowcount += 1
                        _data.AppendLine("<tr style='  background: rgba(255, 255, 255, 0);  font-size: 10px;'>")
                        _data.AppendLine("<td  align='left' style='width:1%;'>" & rowcount & "</td>")
                        _data.AppendLine("<td  align='left' style='width:5%;'>" & objRow("PT_NO") & "-" & objRow("PTC_PTNAME") & "</td>")
                        ' A DBNull pickup date shows as blank. Otherwise the 12-hour invariant
                        ' format is used, so 14:05 shows as 02:05 PM after the day/month/year
                        ' part.
                        _data.AppendLine("<td  align='left' style='width:5%;'>" & If(IsDBNull(objRow("USD_PICKUPDATE")), "", CDate(objRow("USD_PICKUPDATE")).ToString("dd/MM/yyyy hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)) & "</td>")
                        _data.AppendLine("<td  align='left' style='width:5%;'>" & objRow("PDC_DESC") & "</td>")
                        _data.AppendLine("<td  align='left' style='width:5%;'>" & objRow("BDC_NO") & "</th>")
                        _data.AppendLine("<td  align='left' style='width:5%;'>" & objRow("PPC_CONTAINER") & "</th>")
                        _data.AppendLine("<td  align='left' style='width:5%;'>" & objRow("SMC_DESC") & "</th>")
                        _data.AppendLine("<td  align='left' style='width:5%;'>" & objRow("SampleStatus") & "</th>")

                        _data.AppendLine("</tr>")

                    Next
                Next

                _data.AppendLine("</table>")
                _reportData = _reportData.Replace("[Details]", _data.ToString)
            Else
                _reportData = _reportData.Replace("[Details]", "<div>---No Data Found--</div>")
            End If

            PrintAreaDiv.InnerHtml = _reportData
            PrintAreaDiv.Visible = True

        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw URL. The
            ' client then sees only a generic ShowError message.
            _General.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            _General.RunScript(Me, "ShowError('Error','Something wrong happens ')", True)
        End Try
    End Sub
End Class
