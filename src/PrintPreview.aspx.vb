Imports System.Web.UI
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.IO
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oFun As New GenFunction
        ' Registering the two export buttons as postback controls makes them cause a full postback
        ' even inside an UpdatePanel. A partial (asynchronous) postback cannot deliver the file
        ' download that ExportToExcel and ExportToWord write straight into Response.
        ScriptManager.GetCurrent(Me).RegisterPostBackControl(btnXls)
        ScriptManager.GetCurrent(Me).RegisterPostBackControl(btnWord)
        ' The report is built only on the first request. On the postback from an export button,
        ' the click handler renders whatever PrintAreaDiv holds at that point and ends the
        ' response.
        If Page.IsPostBack <> True Then

            ' The Page query value is upper-cased, so the keys match in any letter case. A value
            ' that matches no Case renders nothing into PrintAreaDiv.
            Dim StrPrintType As String = Request.Item("Page").ToUpper
            Select Case StrPrintType
                ' FBFORM, FB_ENTRY and FB_ACTION all go to the same loader. LoadFeedBackForm tells
                ' the blank, saved and with-action variants apart by the separate TYPE query
                ' value, not by this key.
                Case "FBFORM"
                    LoadFeedBackForm()
                Case "FB_ENTRY"
                    LoadFeedBackForm()
                Case "FB_ACTION"
                    LoadFeedBackForm()
                Case "DEPTPSIREPORTVIEW"
                    loadReport()
                Case "YEARLYDEPTPSIREPORTVIEW"
                    loadYearlyReport()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds the date-range department PSI report. It loads the DeptWisePSIReport.htm template and
    ''' fills its bracketed placeholders. It then fetches the rows for the requested group, form and
    ''' IP/OP type, writes a per-subgroup list, a chart or both depending on RptType, and places the
    ''' result in PrintAreaDiv. Any exception is logged and leaves the div unfilled.
    ''' </summary>
    Private Sub loadReport()
        Dim dt As New DataTable
        Dim sData As String = ""
        Dim oCriteria As Criteria
        Dim oFeedBackFormDetl As List(Of FeedBackFormDetlDto)
        Dim oPatientFeedBackBLL As PatientFeedBackBLL
        Dim oFeedBackFormDto As FeedBackFormDto
        Dim sdtlData As New System.Text.StringBuilder
        Dim nIndex As Integer
        Dim oFun As New GenFunction
        oPatientFeedBackBLL = New PatientFeedBackBLL
        oFeedBackFormDto = New FeedBackFormDto
        oCriteria = New Criteria
        oFeedBackFormDetl = New List(Of FeedBackFormDetlDto)
        sdtlData.Append("")

        Try
            ' FromDate and Todate are parsed as dd/MM/yyyy. A missing or unparsable FromDate
            ' becomes today. A missing or unparsable Todate falls back to the resolved FromDate,
            ' so supplying only FromDate gives a one-day range.
            Dim _FromDate, _ToDate As Date
            If Request("FromDate") = "" Then
                _FromDate = DateTime.Today
            Else
                If oFun.ConvertToDate(Request("FromDate"), _FromDate, "dd/MM/yyyy") = False Then
                    _FromDate = DateTime.Today
                End If
            End If
            If Request("Todate") = "" Then
                _ToDate = _FromDate
            Else
                If oFun.ConvertToDate(Request("Todate"), _ToDate, "dd/MM/yyyy") = False Then
                    _ToDate = _FromDate
                End If
            End If

            ' The template lives in an html folder under the site root. It is HTML-decoded after
            ' reading so entity-encoded markup in the file becomes real tags before the
            ' placeholders are replaced.
            Dim strProcDocs As String = Server.MapPath("~") & "\html\"
            Dim ProcDoc As New IO.FileInfo(strProcDocs & "DeptWisePSIReport.htm")
            Dim ProcDocReader As IO.StreamReader = ProcDoc.OpenText

            sData = Server.HtmlDecode(ProcDocReader.ReadToEnd())
            ProcDocReader.Close()
            oFun.HospitalInformation(sData, "")

            Dim sGroupCondition As String = ""

            ' The value "..All.." is the sentinel for no group filter: the group query becomes
            ' empty and the condition "All". Otherwise the code is quote-escaped and its
            ' description is looked up for the [Group] header. Rows(0) presumes the code exists;
            ' an unknown code throws, and the catch block below logs it.
            Dim sGroupQuery As String = SqlValue(Request.Item("Group"))
            If Request("Group") = "..All.." Then
                sGroupCondition = "All"
                sGroupQuery = ""
                sData = sData.Replace("[Group]", "All")
            Else
                dt = oPatientFeedBackBLL.GetGroup("AND GR_CODE='" & SqlValue(Request.Item("Group")) & "'")
                sData = sData.Replace("[Group]", dt.Rows(0).Item("GRC_DESC").ToString())
            End If

            Dim sReportType As String = ""
            ' RptType is trimmed and compared exactly: "L" gives the list, "G" the graph, and "B"
            ' both. Any other value produces neither section and leaves both the [PSIReport] and
            ' [PSIGraph] placeholders in the output.
            If Not IsNothing(Request("RptType")) AndAlso Request("RptType").Trim.Length > 0 Then
                sReportType = Request("RptType").Trim()
            End If

            Dim sFormCondition As String = ""
            Dim sFormQuery As String = ""
            ' The form filter uses the same "..All.." sentinel as the group filter. Here the raw
            ' Form value is passed on without quote escaping.
            If Request.Item("Form") = "..All.." Then
                sFormCondition = "All"
                sFormQuery = ""
            Else
                sFormQuery = Request("Form")
            End If
            ' This first query returns every option row for the filters. Its rows drive the
            ' subgroup loop below, and SG_CODE and SGC_DESC are read from it.
            dt = oPatientFeedBackBLL.GetDeptWisePSIReport(_FromDate, _ToDate, Request("TYPE"), sGroupQuery, sGroupCondition, sFormQuery, sFormCondition)

            ' The rest of the page is filled only when the query returned rows. An empty result
            ' leaves PrintAreaDiv as it was in the markup.
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                Dim i, j As Integer
                i = 0
                j = 0
                ' The header dates echo the raw request strings (HTML-encoded), not the parsed
                ' dates. When a date was defaulted, the header shows the original text rather than
                ' the date actually used.
                sData = sData.Replace("[StartDate]", Server.HtmlEncode(Request("FromDate")))
                sData = sData.Replace("[EndDate]", Server.HtmlEncode(Request("Todate")))
                sData = sData.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
                sData = sData.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                ' TYPE "I" labels the report for IP and "O" for OP. Any other TYPE leaves
                ' [FormName] unreplaced and the title unchanged.
                If Request("TYPE") = "I" Then
                    sData = sData.Replace("[FormName]", "Department wise PSI Report for IP")
                    spTitle.InnerText = "PSI Statitics"
                ElseIf Request("TYPE") = "O" Then
                    sData = sData.Replace("[FormName]", "Department wise PSI Report for OP")
                    spTitle.InnerText = "PSI Statitics"
                End If

                ' The list section starts with a one-row header table. Each subgroup then gets its
                ' own table, so column widths are set per table rather than shared.
                If sReportType = "L" Or sReportType = "B" Then
                    sdtlData.AppendLine("<table class='TableData' cellspacing='0' cellpadding='4' style='width:100%;'>")
                    sdtlData.AppendLine("<tr>")
                    sdtlData.AppendLine("<td height='25'  style='width:91%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                    sdtlData.AppendLine("<strong style='float:left'>")
                    sdtlData.AppendLine("Sub Group/Options </strong></td>")
                    sdtlData.AppendLine("<td style='width:9%;text-align:left;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                    sdtlData.AppendLine("PSI %</strong></td>")
                    sdtlData.AppendLine("</tr>")
                    sdtlData.AppendLine("</table>")
                    Dim j1 As Integer
                    ' The rows are expected to arrive grouped by subgroup. A row whose SGC_DESC
                    ' equals the previous row's is skipped, so each consecutive run is handled
                    ' once. A subgroup split into two separate runs would be rendered twice.
                    For i = 0 To dt.Rows.Count - 1
                        Dim oSubGroupMaster As DataTable
                        If (i = 0) Then
                        ElseIf dt.Rows(i).Item("SGC_DESC").ToString() = dt.Rows(i - 1).Item("SGC_DESC").ToString() Then
                            Continue For
                        End If
                        oSubGroupMaster = New DataTable
                        Dim deptQuery As String = ""
                        Dim sum As Double = 0.0
                        Dim psi As Double = 0.0
                        ' With "All", the filter passed in the group position is a WHERE clause on
                        ' SG_CODE alone. Otherwise it is the escaped group code followed by an
                        ' SG_CODE clause with no opening or closing quote. That form only becomes
                        ' valid text if GetDeptWisePSIReport wraps its group argument in quotes.
                        If Request("Group") = "..All.." Then
                            deptQuery = " WHERE SG_CODE='" & dt.Rows(i).Item("SG_CODE").ToString() & "'"
                        Else
                            deptQuery = SqlValue(Request("Group")) & "' AND SG_CODE='" & dt.Rows(i).Item("SG_CODE").ToString() & ""
                        End If

                        ' A second query per subgroup fetches just that subgroup's option rows.
                        ' Those rows feed both the average in its heading and the numbered rows
                        ' under it.
                        oSubGroupMaster = oPatientFeedBackBLL.GetDeptWisePSIReport(_FromDate, _ToDate, Request("TYPE"), deptQuery, sGroupCondition, sFormQuery, sFormCondition)
                        ' The subgroup average counts only rows with a non-empty PSI, so blanks
                        ' are skipped rather than treated as zero. For example, PSI values 80,
                        ' blank and 90 give sum 170 and psij 2, so psi is 85.
                        Dim psij As Integer = 0
                        For j = 0 To oSubGroupMaster.Rows.Count - 1
                            If Not oSubGroupMaster.Rows(j).Item("PSI").ToString() = "" Then
                                sum += Double.Parse(oSubGroupMaster.Rows(j).Item("PSI").ToString())
                                psij = psij + 1
                            End If
                        Next

                        ' When no option has a PSI, psi stays 0 and the heading row below shows an
                        ' empty cell instead of 0.
                        If Not psij = 0 Then
                            psi = sum / psij
                        End If

                        ' The heading row shows the proper-cased subgroup name and the rounded
                        ' average. Math.Round defaults to round-half-to-even, so 84.5 shows as 84
                        ' and 85.5 as 86. StrConv on the number only turns it into text.
                        sdtlData.AppendLine("<table class='TableData' style='width:100%;'>")
                        If Not psij = 0 Then
                            sdtlData.AppendLine("<tr><div ></div></tr><tr>")
                            sdtlData.AppendLine("<td class='TableData' style='text-decoration:none;width:3%;text-align:left;font-size: 1.2em !important;font-weight: bold;background: white;color: #0063C6 !important;text-transform: uppercase;font-family: Arial, sans-serif;'></td>")
                            sdtlData.AppendLine("<td style='width:70%;text-align:left;font-size: 1.2em !important;font-weight: bold;background: white;color: #0063C6 !important;text-transform: uppercase;font-family: Arial, sans-serif;' class='TableData'>" & StrConv(dt.Rows(i).Item("SGC_DESC").ToString(), VbStrConv.ProperCase) & "</td><td style='width:3%;text-align:left;font-size: 1.2em !important;font-weight: bold;background: white;color: #0063C6 !important;text-transform: uppercase;font-family: Arial, sans-serif;' class='TableData'>" & StrConv(Math.Round(psi, 0), VbStrConv.ProperCase) & "</td></tr>")
                        Else
                            sdtlData.AppendLine("<tr><div ></div></tr><tr>")
                            sdtlData.AppendLine("<td class='TableData' style='width:3%;text-align:left'></td><td style='width:70%;text-align:left;font-size: 1.2em !important;font-weight: bold;background: white;color: #0063C6 !important;text-transform: uppercase;font-family: Arial, sans-serif;' class='TableData'>" & StrConv(dt.Rows(i).Item("SGC_DESC").ToString(), VbStrConv.ProperCase) & "</td><td></td></tr>")
                        End If
                        sdtlData.AppendLine("<tr style='height:15px'></tr>")

                        If Not IsNothing(oSubGroupMaster) Then
                            nIndex = 1
                            ' Options are numbered from 1 within each subgroup because nIndex is
                            ' reset here. Each PSI is rounded the same way as the heading average,
                            ' and a blank PSI gives an empty cell.
                            For j = 0 To oSubGroupMaster.Rows.Count - 1
                                sdtlData.AppendLine("<tr>")
                                sdtlData.AppendLine("<td class='TableData' style='width:3%;text-align:left'>" & nIndex & "</td>")
                                sdtlData.AppendLine("<td class='TableData'style='white-space:normal;' ><Article>" & StrConv(oSubGroupMaster.Rows(j).Item("PFC_OPTION").ToString(), VbStrConv.ProperCase) & "</Article></td>")

                                If Not oSubGroupMaster.Rows(j).Item("PSI").ToString() = "" Then

                                    sdtlData.AppendLine("<td class='TableData'style='white-space:normal;width:7%;text-align:left'' >" & Math.Round(Double.Parse(oSubGroupMaster.Rows(j).Item("PSI").ToString()), 0) & "</td>")
                                Else
                                    sdtlData.AppendLine("<td class='TableData'style='white-space:normal;width:7%;text-align:left'' ></td>")
                                End If
                                sdtlData.AppendLine("</tr>")

                                nIndex += 1
                            Next
                            sdtlData.AppendLine("</table>")
                        End If
                    Next
                    ' The finished list replaces [PSIReport]. For a list-only report the graph
                    ' placeholder is blanked so its bracket text does not show.
                    sData = sData.Replace("[PSIReport]", sdtlData.ToString())
                    If sReportType = "L" Then
                        sData = sData.Replace("[PSIGraph]", "")
                    End If
                End If
                ' The builder is cleared so the graph branch, and any later reuse, starts empty.
                sdtlData.Clear()

                ' For a graph, the full-filter query is run again and handed to Load_Graph.
                ' Load_Graph averages PSI per distinct group and subgroup pair. A graph-only
                ' report blanks [PSIReport].
                If sReportType = "G" Or sReportType = "B" Then
                    dt = oPatientFeedBackBLL.GetDeptWisePSIReport(_FromDate, _ToDate, Request("TYPE"), sGroupQuery, sGroupCondition, sFormQuery, sFormCondition)
                    Dim gHtml As String = Load_Graph(dt)
                    sData = sData.Replace("[PSIGraph]", gHtml)
                    If sReportType = "G" Then
                        sData = sData.Replace("[PSIReport]", "")
                    End If
                End If

                sdtlData.Clear()
                ' PrintAreaDiv is both what the user sees and what the export buttons render into
                ' the downloaded file.
                PrintAreaDiv.InnerHtml = sData

            End If
        Catch ex As Exception
            ' Failures are logged with the method name, message and request URL and are not
            ' rethrown, so the page still renders with an empty print area.
            oFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the yearly chart: one category per distinct group and subgroup pair, and twelve month
    ''' series whose values are that pair's average for each month. The chart XML is wrapped in a
    ''' script from GetChart inside a div. On an exception the failure is logged and the function
    ''' returns Nothing; String.Replace then removes [PSIGraph] entirely.
    ''' </summary>
    Private Function LoadYearlyGraph(ByVal _dt As DataTable) As String
        Dim oClsDB As New ClassDbFunctions
        Dim oEMRItemBLL As New EMRItemBLL
        Dim str As New System.Text.StringBuilder
        Dim strOp As New System.Text.StringBuilder
        Dim oOpConsultDto As New OpConsultDto
        Dim oOpConsultBLL As New OpConsultBLL
        Dim oHospitalSettingsDto As New HospitalSettingsDto
        Dim oSettingsBLL As New SettingsBLL
        Try
            Dim oVitalsBLL As New VitalsBLL
            ' With no rows, only the two closing div tags are returned, since the opening div is
            ' written inside this branch.
            If _dt.Rows.Count > 0 Then
                ' The id divChart is the element GetChart tells the chart library to render into.
                ' The script is appended after this opening tag, so the element already exists
                ' when the script runs.
                str.AppendLine("<div class='DashContent' ID='divChart' style='width:auto;height:400px !important'>")
                Dim MainCaption As String = ""
                Dim Seccaption1 As String = ""
                Dim Seccaption2 As String = ""
                Dim Seccaption3 As String = ""
                Dim Seccaption4 As String = ""
                Dim Seccaption5 As String = ""
                Dim Seccaption6 As String = ""
                Dim Seccaption7 As String = ""
                Dim Seccaption8 As String = ""
                Dim Seccaption9 As String = ""
                Dim Seccaption10 As String = ""
                Dim Seccaption11 As String = ""
                Dim Seccaption12 As String = ""
                Dim graphdesign As String
                ' These appearance attributes are appended to the root graph element of the chart
                ' XML.
                graphdesign = "useRoundEdges='1' " & _
                " bgColor='FFFFFF,FFFFFF' showBorder='0' "
                If _dt.Rows.Count = 0 Then

                Else
                    ' FgrData is a scratch table of untyped columns that holds one row per
                    ' subgroup with its twelve monthly averages, ready to be turned into chart
                    ' XML.
                    Dim FgrData As New DataTable
                    If FgrData.Columns.Count = 0 Then
                        FgrData.Columns.Add("GRC_DESC")
                        FgrData.Columns.Add("SGC_DESC")
                        FgrData.Columns.Add("JAN")
                        FgrData.Columns.Add("FEB")
                        FgrData.Columns.Add("MAR")
                        FgrData.Columns.Add("APR")
                        FgrData.Columns.Add("MAY")
                        FgrData.Columns.Add("JUN")
                        FgrData.Columns.Add("JUL")
                        FgrData.Columns.Add("AUG")
                        FgrData.Columns.Add("SEP")
                        FgrData.Columns.Add("OCT")
                        FgrData.Columns.Add("NOV")
                        FgrData.Columns.Add("DEC")
                    End If
                    Dim sgrDt As New DataTable
                    ' ToTable with distinct set to True gives each group and subgroup pair once,
                    ' in the order the rows appear in the default view.
                    sgrDt = _dt.DefaultView.ToTable(True, "GRC_DESC", "SGC_DESC")
                    Dim i As Integer

                    For i = 0 To sgrDt.Rows.Count - 1
                        ' Each month value is the Compute average over the rows matching both
                        ' descriptions. SqlValue doubles single quotes, which is also how
                        ' DataTable filter expressions escape them, so names containing
                        ' apostrophes still match. For example, JAN values 70 and 90 for one
                        ' subgroup store 80.
                        FgrData.Rows.Add(sgrDt.Rows(i)(0).ToString(), sgrDt.Rows(i)(1).ToString(), _dt.Compute("Avg(JAN)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"),
                                          _dt.Compute("Avg(FEB)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"), _dt.Compute("Avg(MAR)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"), _dt.Compute("Avg(APR)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"),
                                          _dt.Compute("Avg(MAY)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"), _dt.Compute("Avg(JUN)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"),
                                          _dt.Compute("Avg(JUL)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"), _dt.Compute("Avg(AUG)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"),
                                          _dt.Compute("Avg(SEP)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"), _dt.Compute("Avg(OCT)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"),
                                          _dt.Compute("Avg(NOV)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"), _dt.Compute("Avg(DEC)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"))
                    Next
                    ' This is the root element of the chart XML. Attributes use single quotes
                    ' because the whole XML is later placed inside a double-quoted JavaScript
                    ' string.
                    MainCaption = "<graph caption='PSI Charts' subcaption=''  xAxisName='Sub Groups' yAxisName='PSI' showNames='1' showValues='0' decimalPrecision='0' formatNumberScale='0'  " & graphdesign & " >"

                    ' Each month becomes its own series. Values are appended in the loop below, in
                    ' the same row order as the categories, so the nth value of every series
                    ' belongs to the nth subgroup.
                    Seccaption1 = "<dataset seriesName='January'>"
                    Seccaption2 = "<dataset seriesName='February'>"
                    Seccaption3 = "<dataset seriesName='March'>"
                    Seccaption4 = "<dataset seriesName='April'>"
                    Seccaption5 = "<dataset seriesName='May'>"
                    Seccaption6 = "<dataset seriesName='June'>"
                    Seccaption7 = "<dataset seriesName='July'>"
                    Seccaption8 = "<dataset seriesName='Auguest'>"
                    Seccaption9 = "<dataset seriesName='September'>"
                    Seccaption10 = "<dataset seriesName='October'>"
                    Seccaption11 = "<dataset seriesName='November'>"
                    Seccaption12 = "<dataset seriesName='December'>"


                    MainCaption += "<categories >"
                    ' Category labels are upper-cased and HTML-encoded. Each month value is
                    ' written as it comes from the Compute result; a month with no data gives an
                    ' empty value attribute.
                    For Each r As DataRow In FgrData.Rows
                        MainCaption += "<category Label='" & Server.HtmlEncode(StrConv(r("SGC_DESC"), VbStrConv.UpperCase)) & "'/>"
                        Seccaption1 += "<set value='" & r("JAN") & "' /> "
                        Seccaption2 += "<set value='" & r("FEB") & "' /> "
                        Seccaption3 += "<set value='" & r("MAR") & "' /> "
                        Seccaption4 += "<set value='" & r("APR") & "' /> "
                        Seccaption5 += "<set value='" & r("MAY") & "' /> "
                        Seccaption6 += "<set value='" & r("JUN") & "' /> "
                        Seccaption7 += "<set value='" & r("JUL") & "' /> "
                        Seccaption8 += "<set value='" & r("AUG") & "' /> "
                        Seccaption9 += "<set value='" & r("SEP") & "' /> "
                        Seccaption10 += "<set value='" & r("OCT") & "' /> "
                        Seccaption11 += "<set value='" & r("NOV") & "' /> "
                        Seccaption12 += "<set value='" & r("DEC") & "' /> "
                    Next

                    MainCaption = MainCaption & "</categories>"
                    Seccaption1 = Seccaption1 & "</dataset>"
                    Seccaption2 = Seccaption2 & "</dataset>"
                    Seccaption3 = Seccaption3 & "</dataset>"
                    Seccaption4 = Seccaption4 & "</dataset>"
                    Seccaption5 = Seccaption5 & "</dataset>"
                    Seccaption6 = Seccaption6 & "</dataset>"
                    Seccaption7 = Seccaption7 & "</dataset>"
                    Seccaption8 = Seccaption8 & "</dataset>"
                    Seccaption9 = Seccaption9 & "</dataset>"
                    Seccaption10 = Seccaption10 & "</dataset>"
                    Seccaption11 = Seccaption11 & "</dataset>"
                    Seccaption12 = Seccaption12 & "</dataset>"
                    ' The XML must nest as graph, then categories, then each dataset in turn. The
                    ' months are concatenated in calendar order, which sets the order of the
                    ' series in the chart.
                    MainCaption = MainCaption & Seccaption1 & Seccaption2 & Seccaption3 & Seccaption4 & Seccaption5 & Seccaption6 & Seccaption7 & Seccaption8 & Seccaption9 & Seccaption10 & Seccaption11 & Seccaption12 & "</graph>"

                    ' A multi-series 2D column chart is requested at full width and 250px high.
                    ' Its target id matches the div opened above.
                    str.AppendLine(GetChart("MSColumn2D", "100%", "250px", "divChart", MainCaption))
                End If
            End If
            str.AppendLine("</div>")

            str.AppendLine("</div>")
            Return str.ToString
        Catch ex As Exception
            Dim Ofu As New GenFunction
            Ofu.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Function
    ''' <summary>
    ''' Builds the single-series PSI chart used by the date-range report. It produces one column per
    ''' distinct group and subgroup pair, whose value is the average PSI over that pair's rows. The
    ''' output is shaped exactly like the yearly chart's, including the Nothing return on a logged
    ''' exception and only the closing tags for an empty table.
    ''' </summary>
    Private Function Load_Graph(ByVal _dt As DataTable) As String
        Dim oClsDB As New ClassDbFunctions
        Dim oEMRItemBLL As New EMRItemBLL
        Dim str As New System.Text.StringBuilder
        Dim strOp As New System.Text.StringBuilder
        Dim oOpConsultDto As New OpConsultDto
        Dim oOpConsultBLL As New OpConsultBLL
        Dim oHospitalSettingsDto As New HospitalSettingsDto
        Dim oSettingsBLL As New SettingsBLL
        Try
            Dim oVitalsBLL As New VitalsBLL
            If _dt.Rows.Count > 0 Then
                str.AppendLine("<div class='DashContent' ID='divChart' style='width:auto;'>")
                Dim MainCaption As String = ""
                Dim Seccaption1 As String = ""
                Dim graphdesign As String
                graphdesign = "useRoundEdges='1' " & _
                " bgColor='FFFFFF,FFFFFF' showBorder='0' "
                If _dt.Rows.Count = 0 Then

                Else
                    Dim FgrData As New DataTable
                    If FgrData.Columns.Count = 0 Then
                        FgrData.Columns.Add("GRC_DESC")
                        FgrData.Columns.Add("SGC_DESC")
                        FgrData.Columns.Add("PSI")
                    End If
                    Dim sgrDt As New DataTable
                    sgrDt = _dt.DefaultView.ToTable(True, "GRC_DESC", "SGC_DESC")
                    Dim i As Integer

                    For i = 0 To sgrDt.Rows.Count - 1
                        ' Each pair's PSI is the Compute average of its rows. For example, three
                        ' option rows with PSI 60, 70 and 80 give a column of 70.
                        FgrData.Rows.Add(sgrDt.Rows(i)(0).ToString(), sgrDt.Rows(i)(1).ToString(), _dt.Compute("Avg(PSI)", "GRC_DESC='" & SqlValue(sgrDt.Rows(i)(0).ToString()) & "' AND SGC_DESC='" & SqlValue(sgrDt.Rows(i)(1).ToString()) & "'"))
                    Next
                    MainCaption = "<graph caption='PSI Charts' subcaption=''  xAxisName='Sub Groups' yAxisName='PSI' showNames='1' showValues='0' decimalPrecision='0' formatNumberScale='0'  " & graphdesign & " >"

                    Seccaption1 = "<dataset seriesName='Patient Satisfaction Index'>"


                    MainCaption += "<categories >"
                    For Each r As DataRow In FgrData.Rows
                        MainCaption += "<category Label='" & Server.HtmlEncode(StrConv(r("SGC_DESC"), VbStrConv.UpperCase)) & "'/>"
                        Seccaption1 += "<set value='" & r("PSI") & "' /> "
                    Next

                    MainCaption = MainCaption & "</categories>"
                    Seccaption1 = Seccaption1 & "</dataset>"
                    MainCaption = MainCaption & Seccaption1 & "</graph>"
                    ' The chart uses the same divChart id as the yearly graph, so the two cannot
                    ' share one page without clashing.
                    str.AppendLine(GetChart("MSColumn2D", "100%", "250px", "divChart", MainCaption))
                End If
            End If
            str.AppendLine("</div>")

            str.AppendLine("</div>")
            Return str.ToString
        Catch ex As Exception
            Dim Ofu As New GenFunction
            Ofu.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Function
    ''' <summary>
    ''' Returns an inline script that switches the chart library to its JavaScript renderer, creates
    ''' a chart of the given type and size, loads the XML and renders it into the element with id
    ''' sDivId. The XML is inserted inside a double-quoted JavaScript string, so it may contain only
    ''' single quotes. The chart id is fixed, so every chart built here gets the same id.
    ''' </summary>
    Private Function GetChart(ByVal sChartType As String, ByVal sWidth As String, _
                                              ByVal sHeight As String, ByVal sDivId As String, ByVal sXml As String) As String
        Dim stbTemp As String = ""
        Dim stbChartJs As String = ""
        stbChartJs = "<script type='text/javascript'>  "
        stbChartJs += "FusionCharts.setCurrentRenderer('javascript');"
        stbChartJs += "var chart = new FusionCharts('" & sChartType & "', 'ChartId_flash', '" & sWidth & "', '" & sHeight & "', '0', '1');"
        stbChartJs += "chart.setXMLData( """ & sXml & """ );"
        stbChartJs += "chart.render('" & sDivId & "');"
        stbChartJs += "</script>"
        Return stbChartJs
    End Function
    ''' <summary>
    ''' Builds the yearly department PSI report from DeptWiseYearlyPSIReport.htm. The flow mirrors
    ''' loadReport, but it is keyed by the year query value and shows twelve month columns instead
    ''' of one PSI column. Every month cell is read by column position, which ties this code to the
    ''' column order returned by GetYearlyDeptWisePSIReport.
    ''' </summary>
    Private Sub loadYearlyReport()
        Dim dt As New DataTable
        Dim sData As String = ""
        Dim oCriteria As Criteria
        Dim oFeedBackFormDetl As List(Of FeedBackFormDetlDto)
        Dim oPatientFeedBackBLL As PatientFeedBackBLL
        Dim oFeedBackFormDto As FeedBackFormDto
        Dim sdtlData As New System.Text.StringBuilder
        Dim nIndex As Integer
        Dim oFun As New GenFunction
        oPatientFeedBackBLL = New PatientFeedBackBLL
        oFeedBackFormDto = New FeedBackFormDto
        oCriteria = New Criteria
        oFeedBackFormDetl = New List(Of FeedBackFormDetlDto)
        sdtlData.Append("")
        Try
            spTitle.InnerText = "Patient Feedback Form"

            Dim strProcDocs As String = Server.MapPath("~") & "\html\"
            Dim ProcDoc As New IO.FileInfo(strProcDocs & "DeptWiseYearlyPSIReport.htm")
            Dim ProcDocReader As IO.StreamReader = ProcDoc.OpenText

            sData = Server.HtmlDecode(ProcDocReader.ReadToEnd())
            ProcDocReader.Close()
            oFun.HospitalInformation(sData, "")

            Dim sGroupCondition As String = ""
            ' The group filter follows the same "..All.." rules as loadReport, including the
            ' Rows(0) lookup that throws for an unknown code and is caught below.
            Dim sGroupQuery As String = SqlValue(Request.Item("Group"))
            If Request("Group") = "..All.." Then
                sGroupCondition = "All"
                sGroupQuery = ""
                sData = sData.Replace("[Group]", "All")
            Else
                dt = oPatientFeedBackBLL.GetGroup(" AND GR_CODE='" & SqlValue(Request.Item("Group")) & "'")
                sData = sData.Replace("[Group]", dt.Rows(0).Item("GRC_DESC").ToString())
            End If

            ' The year value is required; without it ToString throws and the whole report falls
            ' into the catch block.
            sData = sData.Replace("[Year]", Server.HtmlEncode(Request("year").ToString()))

            sData = sData.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
            If Request("TYPE") = "I" Then
                sData = sData.Replace("[FormName]", "Department wise Yearly PSI Report for IP")
            ElseIf Request("TYPE") = "O" Then
                sData = sData.Replace("[FormName]", "Department wise Yearly PSI Report for OP")
            End If
            sData = sData.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
            Dim sReportType As String = ""
            If Not IsNothing(Request("RptType")) AndAlso Request("RptType").Trim.Length > 0 Then
                sReportType = Request("RptType").Trim()
            End If

            Dim sFormCondition As String = ""
            Dim sFormQuery As String = ""
            If Request.Item("Form") = "..All.." Then
                sFormCondition = "All"
                sFormQuery = ""
            Else
                sFormQuery = Request("Form")
            End If

            dt = oPatientFeedBackBLL.GetYearlyDeptWisePSIReport(Request("year"), Request("TYPE"), sGroupQuery, sGroupCondition, sFormQuery, sFormCondition)

            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                Dim i, j As Integer
                i = 0
                j = 0

                ' The list starts with a header table naming the twelve months. Each subgroup's
                ' table below repeats that column layout but is a separate table.
                If sReportType = "L" Or sReportType = "B" Then
                    sdtlData.AppendLine("    <table style='width:100%;' border='0' cellspacing='0' cellpadding='4' class='TableData' id='tblOpWaiting' >")
                    sdtlData.AppendLine("<tr style='height:28px'>")
                    sdtlData.AppendLine("        <th   style='text-align: left;color: #000;background-color: #DDD;'  align='center'>Sub Group/Options</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>JAN</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>FEB</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>MAR</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>APR</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>MAY</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>JUN</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>JUL</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>AUG</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>SEP</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>OCT</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>NOV</th>")
                    sdtlData.AppendLine("        <th style='width:5%;text-align: center;color: #000;background-color: #DDD;'  align='center' align='center'>DEC</th>")
                    sdtlData.AppendLine("</tr>")
                    sdtlData.AppendLine("</table>")
                    Dim j1 As Integer
                    ' Subgroups are deduplicated only against the previous row, as in loadReport,
                    ' so rows must arrive grouped by SGC_DESC.
                    For i = 0 To dt.Rows.Count - 1
                        Dim oSubGroupMaster As DataTable
                        If (i = 0) Then
                        ElseIf dt.Rows(i).Item("SGC_DESC").ToString() = dt.Rows(i - 1).Item("SGC_DESC").ToString() Then
                            Continue For
                        End If
                        oSubGroupMaster = New DataTable
                        Dim deptQuery As String = ""
                        ' The per-subgroup filter has the same two shapes as in loadReport and is
                        ' passed in the group-filter position of the yearly query.
                        If Request("Group") = "..All.." Then
                            deptQuery = " WHERE SG_CODE='" & dt.Rows(i).Item("SG_CODE").ToString() & "'"
                        Else
                            deptQuery = SqlValue(Request("Group")) & "' AND SG_CODE='" & dt.Rows(i).Item("SG_CODE").ToString() & ""
                        End If

                        oSubGroupMaster = oPatientFeedBackBLL.GetYearlyDeptWisePSIReport(Request("year"), Request("TYPE"), deptQuery, sGroupCondition, sFormQuery, sFormCondition)
                        ' For each month column 0 to 11, multipleRowSum totals the non-empty
                        ' values, singleRowSum counts them, and singleRowAvg is their mean. The
                        ' arrays hold 13 slots, of which only 0 to 11 are used. For example,
                        ' January values 70, blank and 80 give total 150, count 2 and mean 75.
                        Dim singleRowSum(12), singleRowAvg(12), multipleRowSum(12) As Double
                        Dim jforMultiple, jforSumAvg As Integer

                        jforMultiple = 0
                        jforSumAvg = 0
                        ' Do with Loop While runs the body before testing, so all twelve columns
                        ' from index 0 to 11 are visited. The first twelve columns of the subgroup
                        ' result must therefore be the month values from January to December.
                        Do
                            For j = 0 To oSubGroupMaster.Rows.Count - 1
                                If Not oSubGroupMaster.Rows(j).Item(jforSumAvg).ToString() = "" Then
                                    multipleRowSum(jforSumAvg) = multipleRowSum(jforSumAvg) + Double.Parse(oSubGroupMaster.Rows(j).Item(jforSumAvg).ToString())
                                    singleRowSum(jforSumAvg) = singleRowSum(jforSumAvg) + 1

                                End If
                            Next
                            If Not singleRowSum(jforSumAvg) = 0 Then
                                singleRowAvg(jforSumAvg) = multipleRowSum(jforSumAvg) / singleRowSum(jforSumAvg)
                            End If
                            jforSumAvg = jforSumAvg + 1
                        Loop While jforSumAvg <= 11

                        ' The subgroup heading row shows a "#" marker cell, the proper-cased name,
                        ' and one rounded monthly average per month. A month with no values gets
                        ' an empty cell rather than 0.
                        sdtlData.AppendLine("<table  cellspacing='0' cellpadding='4' class='TableData' style='width:100%;'>")
                        Dim j1sum As Integer
                        j1sum = 0
                        sdtlData.AppendLine("<tr><div style='width:100%' ></div></tr>")
                        sdtlData.AppendLine("<tr>")
                        sdtlData.AppendLine("<td class='TableData'  style='text-align:left;font-size: 1.2em !important;font-weight: bold;background: white;color: #0063C6 !important;text-transform: uppercase;font-family: Arial, sans-serif;font-size:15px'>#</td>")
                        sdtlData.AppendLine("<td style='text-align:left;font-size: 1.2em !important;font-weight: bold;background: white;color: #0063C6 !important;text-transform: uppercase;font-family: Arial, sans-serif;' class='TableData'>" & StrConv(dt.Rows(i).Item("SGC_DESC").ToString(), VbStrConv.ProperCase) & "</td>")
                        j1sum = 0
                        Do
                            If Not singleRowSum(j1sum) = 0 Then
                                sdtlData.AppendLine("<td style='width:5%;text-align:center;font-size: 12px !important;font-weight: bold;background: white;color: #0063C6 !important;text-transform: uppercase;font-family: Arial, sans-serif;' >" & StrConv(Math.Round(singleRowAvg(j1sum), 0), VbStrConv.ProperCase) & "</td>")
                            Else
                                sdtlData.AppendLine("<td style='width:5%;text-align:center;font-size: 12px !important;font-weight: bold;background: white;color: #0063C6 !important;text-transform: uppercase;font-family: Arial, sans-serif;' ></td>")
                            End If

                            j1sum = j1sum + 1
                        Loop While j1sum <= 11
                        sdtlData.AppendLine("</tr>")
                        sdtlData.AppendLine("<tr style='height:15px'></tr>")
                        If Not IsNothing(oSubGroupMaster) Then
                            nIndex = 1
                            ' Each option row carries its running number, the option text and
                            ' twelve month cells read by column position. A month with no value
                            ' shows an underscore, unlike the empty cell used in the heading row.
                            For j = 0 To oSubGroupMaster.Rows.Count - 1
                                sdtlData.AppendLine("<tr>")
                                sdtlData.AppendLine("<td class='TableData' style='width:3%;text-align:left'>" & nIndex & "</td>")
                                sdtlData.AppendLine("<td class='TableData'style='white-space:normal;text-align:left;' ><Article>" & StrConv(oSubGroupMaster.Rows(j).Item("PFC_OPTION").ToString(), VbStrConv.ProperCase) & "</Article></td>")
                                Dim i1 As Integer
                                i1 = 0

                                Do
                                    If Not oSubGroupMaster.Rows(j).Item(i1).ToString() = "" Then

                                        sdtlData.AppendLine("<td class='TableData'style='white-space:normal;width:5%;text-align:center;' >" & Math.Round(Double.Parse(oSubGroupMaster.Rows(j).Item(i1).ToString()), 0) & "</td>")
                                    Else
                                        sdtlData.AppendLine("<td class='TableData'style='white-space:normal;width:5%;text-align:center;' >_</td>")

                                    End If
                                    i1 = i1 + 1
                                Loop While i1 <= 11
                                sdtlData.AppendLine("</tr>")

                                nIndex += 1
                            Next
                            sdtlData.AppendLine("</table>")
                        End If
                    Next
                    ' The list fills [PSIReport], and a list-only report blanks [PSIGraph], as in
                    ' the date-range report.
                    sData = sData.Replace("[PSIReport]", sdtlData.ToString())
                    If sReportType = "L" Then
                        sData = sData.Replace("[PSIGraph]", "")
                    End If
                End If
                sdtlData.Clear()

                If sReportType = "G" Or sReportType = "B" Then
                    ' The graph re-queries the yearly data with the full filters. LoadYearlyGraph
                    ' then averages each month per group and subgroup pair.
                    dt = oPatientFeedBackBLL.GetYearlyDeptWisePSIReport(Request("year"), Request("TYPE"), sGroupQuery, sGroupCondition, sFormQuery, sFormCondition)
                    Dim gHtml As String = LoadYearlyGraph(dt)
                    sData = sData.Replace("[PSIGraph]", gHtml)
                    If sReportType = "G" Then
                        sData = sData.Replace("[PSIReport]", "")
                    End If
                End If

                sdtlData.Clear()
                ' The filled template goes into PrintAreaDiv only when the yearly query returned
                ' rows.
                PrintAreaDiv.InnerHtml = sData

            End If
        Catch ex As Exception
            ' Errors are logged with the method name and URL and are not rethrown, so the page
            ' shows an empty print area.
            oFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Renders one patient feedback form from PatientFeedBackForm.htm. It fills hospital, patient
    ''' and rank-legend placeholders, then builds a table per subgroup with one disabled checkbox
    ''' column per defined rank. TYPE "PrintOnly" gives a blank form from the form master.
    ''' "SaveAndPrint" and "WithAction" show a saved response with its answers, remarks, total PSI
    ''' and comments; "WithAction" also shows actions. Signature images are listed over FTP when
    ''' PFB_SLNO is given.
    ''' </summary>
    Private Sub LoadFeedBackForm()
        Dim dt As New DataTable
        Dim dtHospitalMaster As DataTable
        Dim sData As String = ""
        Dim objHospitalSettings As HospitalSettingsDto
        Dim oCriteria As Criteria
        Dim oFeedBackFormDetl As List(Of FeedBackFormDetlDto)
        Dim oPatientFeedBackBLL As PatientFeedBackBLL
        Dim oFeedBackFormDto As FeedBackFormDto
        Dim sdtlData As New System.Text.StringBuilder
        Dim objSettingsBLL As SettingsBLL
        Dim nIndex As Integer
        Dim oFun As New GenFunction
        oPatientFeedBackBLL = New PatientFeedBackBLL
        oFeedBackFormDto = New FeedBackFormDto
        oCriteria = New Criteria
        oFeedBackFormDetl = New List(Of FeedBackFormDetlDto)
        sdtlData.Append("")
        Dim FtpImagePath, FtpUserName, FtpPassword, webImagePath As String
        Dim physicalPath As String = ""
        FtpPassword = ""
        FtpUserName = ""
        FtpPassword = ""
        Dim sPath As String = ""

        objSettingsBLL = New SettingsBLL
        objHospitalSettings = New HospitalSettingsDto
        dtHospitalMaster = New DataTable

        Try
            spTitle.InnerText = "Patient Feedback Form"
            sData = sData.Replace("[FormName]", "Patient Feedback Form")

            Dim strProcDocs As String = Server.MapPath("~") & "\html\"
            Dim ProcDoc As New IO.FileInfo(strProcDocs & "PatientFeedBackForm.htm")
            Dim ProcDocReader As IO.StreamReader = ProcDoc.OpenText

            sData = Server.HtmlDecode(ProcDocReader.ReadToEnd())
            ProcDocReader.Close()
            oFun.HospitalInformation(sData, "")
            ' PatientDetails and LoadRanks each replace their own placeholders in the template
            ' text passed by reference. PatientDetails also sets [PrintDate] and [FormName].
            PatientDetails(sData)
            LoadRanks(sData)

            ' The TYPE value chooses the source. "PrintOnly" reads the active questions of form
            ' FB_SLNO, while "SaveAndPrint" and "WithAction" read the saved response PFB_SLNO. Any
            ' other TYPE leaves dt empty, so nothing is rendered.
            If Request.Item("TYPE") = "PrintOnly" Then
                dt = oPatientFeedBackBLL.GetFeedBackFormMaster("A.FB_SLNO= '" & SqlValue(Request.Item("FB_SLNO")) & "' AND B.FBC_STATUS='Y'", "", "", "")
            ElseIf Request.Item("TYPE") = "SaveAndPrint" Or Request.Item("TYPE") = "WithAction" Then
                dt = oPatientFeedBackBLL.GetFeedBack("AND B.PFB_SLNO='" & SqlValue(Request.Item("PFB_SLNO")) & "'", "", "")
            End If
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                Dim oRankData As DataTable
                Dim i, j As Integer
                i = 0
                j = 0
                oRankData = New DataTable
                ' The rank table is scanned only to flag which values from 0 to 5 exist. The sort
                ' order of the Select does not matter, because columns are always emitted from 5
                ' down to 0 for the ranks that are present.
                oRankData = oPatientFeedBackBLL.GetRanks("")
                Dim row As DataRow
                Dim ZeroRank As Boolean = False
                Dim OneRank As Boolean = False
                Dim TwoRank As Boolean = False
                Dim ThreeRank As Boolean = False
                Dim FourRank As Boolean = False
                Dim FiveRank As Boolean = False
                For Each row In oRankData.[Select]("", "PFN_VALUE")
                    If row("PFN_VALUE").ToString = "0" Then
                        ZeroRank = True
                    End If
                    If row("PFN_VALUE").ToString = "1" Then
                        OneRank = True
                    End If
                    If row("PFN_VALUE").ToString = "2" Then
                        TwoRank = True
                    End If
                    If row("PFN_VALUE").ToString = "3" Then
                        ThreeRank = True
                    End If
                    If row("PFN_VALUE").ToString = "4" Then
                        FourRank = True
                    End If
                    If row("PFN_VALUE").ToString = "5" Then
                        FiveRank = True
                    End If
                Next
                ' Each consecutive run of rows with the same subgroup description produces one
                ' heading and one table.
                For i = 0 To dt.Rows.Count - 1

                    If (i = 0) Then

                    ElseIf dt.Rows(i).Item("SGC_DESC").ToString() = dt.Rows(i - 1).Item("SGC_DESC").ToString() Then
                        Continue For
                    End If

                    sdtlData.AppendLine("<h4 style='color: darkmagenta;' >" & StrConv(dt.Rows(i).Item("SGC_DESC").ToString(), VbStrConv.ProperCase) & "</h4>")

                    sdtlData.AppendLine("<table class='TableData' cellspacing='0'  style='width:100%;margin-top: -10px;'>")

                    sdtlData.AppendLine("<th class='TableHead' align='left' style='width:5px;'>Sl#</th>")

                    sdtlData.AppendLine("<th class='TableHead' align='left' style='width:20%;'>Option /Question</th>")

                    ' Only ranks present in the rank table get a header column. The cell loop
                    ' below uses the same flags, so header and body columns stay aligned.
                    If FiveRank Then
                        sdtlData.AppendLine("<th class='TableHead' align='left' style='width:3px;'>5</th>")
                    End If
                    If FourRank Then
                        sdtlData.AppendLine("<th class='TableHead' align='left' style='width:3px;'>4</th>")
                    End If
                    If ThreeRank Then
                        sdtlData.AppendLine("<th class='TableHead' align='left' style='width:3px;'>3</th>")
                    End If
                    If TwoRank Then
                        sdtlData.AppendLine("<th class='TableHead' align='left' style='width:3px;'>2</th>")
                    End If
                    If OneRank Then
                        sdtlData.AppendLine("<th class='TableHead' align='left' style='width:3px;'>1</th>")
                    End If
                    If ZeroRank Then
                        sdtlData.AppendLine("<th class='TableHead' align='left' style='width:3px;'>0</th>")
                    End If

                    sdtlData.AppendLine("<th class='TableHead' align='left'  style='width:12%;' >Remarks</th>")
                    ' The Action header, like the Action cells below, appears only for
                    ' "WithAction", so the two stay in step.
                    If Request.Item("TYPE") = "WithAction" Then
                        sdtlData.AppendLine("<th class='TableHead' align='left'  style='width:120%;'>Action</th>")
                    End If

                    sdtlData.AppendLine("</tr>")

                    Dim oDHCCodeMaster As DataTable
                    oDHCCodeMaster = New DataTable
                    ' For a blank form, the question rows come from the form master. An empty
                    ' PFB_ANSVALUE column is added so the checkbox code can read that column in
                    ' every mode.
                    If Request.Item("TYPE") = "PrintOnly" Then
                        oDHCCodeMaster = oPatientFeedBackBLL.GetFeedBackFormMaster("A.FB_SLNO= '" & SqlValue(Request.Item("FB_SLNO")) & "' AND B.FBC_STATUS='Y' AND B.GR_CODE='" & dt.Rows(i).Item("GR_CODE").ToString() & "' AND B.SG_CODE='" & dt.Rows(i).Item("SG_CODE").ToString() & "'", "", "", "")
                        oDHCCodeMaster.Columns.Add("PFB_ANSVALUE")

                    ElseIf Request.Item("TYPE") = "SaveAndPrint" Or Request.Item("TYPE") = "WithAction" Then
                        ' For a saved response, the rows are filtered by response number, form
                        ' number, group and subgroup. Each row carries the stored answer, remarks
                        ' and actions.
                        oDHCCodeMaster = oPatientFeedBackBLL.GetFeedBack("AND B.PFB_SLNO='" & SqlValue(Request.Item("PFB_SLNO")) & "' AND A.FB_SLNO= '" & SqlValue(Request.Item("FB_SLNO")) & "' AND B.GR_CODE='" & dt.Rows(i).Item("GR_CODE").ToString() & "' AND B.SG_CODE='" & dt.Rows(i).Item("SG_CODE").ToString() & "'", "", "")
                    End If
                    If Not IsNothing(oDHCCodeMaster) Then
                        nIndex = 1
                        For j = 0 To oDHCCodeMaster.Rows.Count - 1
                            sdtlData.AppendLine("<tr>")
                            sdtlData.AppendLine("<td class='TableData'>" & nIndex & "</td>")
                            sdtlData.AppendLine("<td class='TableData'style='white-space:normal;width:20%;' ><Article>" & StrConv(oDHCCodeMaster.Rows(j).Item("PFC_OPTION").ToString(), VbStrConv.ProperCase) & "</Article></td>")

                            ' Each rank cell is a disabled checkbox. It is checked only when the
                            ' stored answer equals that rank and the form is not "PrintOnly", so a
                            ' blank form prints every box empty.
                            If FiveRank = True Then
                                If oDHCCodeMaster.Rows(j).Item("PFB_ANSVALUE").ToString = "5" And Not Request.Item("TYPE") = "PrintOnly" Then
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' style='border-style: solid;border-width: 1px;border-color: grey;' checked='checked' /></td>")
                                Else
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' /></td>")
                                End If
                            End If
                            If FourRank = True Then
                                If oDHCCodeMaster.Rows(j).Item("PFB_ANSVALUE").ToString = "4" And Not Request.Item("TYPE") = "PrintOnly" Then
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' checked='checked' /></td>")
                                Else
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' /></td>")
                                End If
                            End If
                            If ThreeRank = True Then
                                If oDHCCodeMaster.Rows(j).Item("PFB_ANSVALUE").ToString = "3" And Not Request.Item("TYPE") = "PrintOnly" Then
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' checked='checked' /></td>")
                                Else
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' /></td>")
                                End If
                            End If
                            If TwoRank = True Then
                                If oDHCCodeMaster.Rows(j).Item("PFB_ANSVALUE").ToString = "2" And Not Request.Item("TYPE") = "PrintOnly" Then
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox'  disabled style='border-style: solid;border-width: 1px;border-color: grey;' checked='checked' /></td>")
                                Else
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' /></td>")
                                End If
                            End If
                            If OneRank = True Then
                                If oDHCCodeMaster.Rows(j).Item("PFB_ANSVALUE").ToString = "1" And Not Request.Item("TYPE") = "PrintOnly" Then
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' checked='checked' /></td>")
                                Else
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' /></td>")
                                End If
                            End If
                            If ZeroRank = True Then

                                If oDHCCodeMaster.Rows(j).Item("PFB_ANSVALUE").ToString = "0" And Not Request.Item("TYPE") = "PrintOnly" Then
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' checked='checked' /></td>")
                                Else
                                    sdtlData.AppendLine("<td class='TableData' style='width:3px;'><input  type='checkbox' disabled style='border-style: solid;border-width: 1px;border-color: grey;' /></td>")
                                End If
                            End If
                            ' Remarks are proper-cased and HTML-encoded, both as the cell text and
                            ' as its tooltip title. A blank form gets an empty remarks cell so the
                            ' column still lines up.
                            If Not Request.Item("TYPE") = "PrintOnly" Then
                                sdtlData.AppendLine("<td class='TableData 'style='white-space:normal;width:20%;' title='" & Server.HtmlEncode(StrConv(oDHCCodeMaster.Rows(j).Item("PFB_REMARKS").ToString(), VbStrConv.ProperCase)) & "' ><article class='textellipse' style='width: 187px;white-space: normal; word-break: break-word;'>" & Server.HtmlEncode(StrConv(oDHCCodeMaster.Rows(j).Item("PFB_REMARKS").ToString(), VbStrConv.ProperCase)) & "</article></td>")
                            Else
                                sdtlData.AppendLine("<td class='TableData'></td>")
                            End If
                            If Request.Item("TYPE") = "WithAction" Then
                                sdtlData.AppendLine("<td class='TableData'style='white-space:normal;width:13%;' ><article>" & Server.HtmlEncode(StrConv(oDHCCodeMaster.Rows(j).Item("PFB_ACTIONS").ToString(), VbStrConv.ProperCase)) & "</article></td>")

                            End If

                            sdtlData.AppendLine("</tr>")

                            nIndex += 1
                        Next
                        sdtlData.AppendLine("</table>")
                    End If
                Next
                ' Saved responses end with a footer showing the total PSI and the free-text
                ' comment, both taken from the first row of the response. The comment is
                ' HTML-encoded and uses pre-line white space so its line breaks show.
                If Request.Item("TYPE") = "SaveAndPrint" Or Request.Item("TYPE") = "WithAction" Then
                    sdtlData.AppendLine("<div style='width:10%;float left'>Comments :</div><div style='width:40%;float:right;padding-top: 40px;'><label style='font-weight: bold;font-size: 22px;color: deepskyblue;float:right'>Total PSI : " & dt.Rows(0).Item("PSI").ToString() & " %</label></div>")
                    sdtlData.AppendLine("<div style='width:50%;float right;white-space: pre-line;'><Article>" & Server.HtmlEncode(dt.Rows(0).Item("FBC_COMMENT").ToString()) & "</Article></div>")
                    sdtlData.AppendLine("<br/><label style='font-weight: bold;font-size: 10px;float:right'> PSI : Patient Satisfaction Index</label>")
                End If

                ' The subgroup tables and footer are built entirely before this single replacement
                ' of [FeedBackDetails].
                sData = sData.Replace("[FeedBackDetails]", sdtlData.ToString())

                ' Signatures are looked up only when PFB_SLNO is supplied; otherwise [Signature]
                ' stays in the output unreplaced. The FTP location, credentials and public web
                ' path all come from the hospital settings.
                If Not Request("PFB_SLNO") = "" Then
                    objHospitalSettings = objSettingsBLL.GetHospitalSettings()
                    If physicalPath = "" Then
                        FtpImagePath = objHospitalSettings.FtpImagePath
                        FtpUserName = objHospitalSettings.FtpUserName
                        FtpPassword = objHospitalSettings.FtpPassword
                        webImagePath = objHospitalSettings.WebImagePath
                    End If
                    sPath = "PF/"

                    ' Images are expected in the PF/<PFB_SLNO>/ folder. Both the FTP listing and
                    ' the web URLs use this same relative path.
                    Dim virPath As String = sPath & Request("PFB_SLNO") & "/"
                    ' Trailing slashes are trimmed so that joining with "/" gives exactly one
                    ' separator. For example, a web path ending in "img/" plus "PF/12/" becomes
                    ' "img/PF/12/".
                    FtpImagePath = FtpImagePath.TrimEnd("/")
                    webImagePath = webImagePath.TrimEnd("/")
                    Dim ImagePath = webImagePath & "/" & virPath
                    Try
                        ' The folder is listed with ListDirectoryDetails over passive, binary,
                        ' non-SSL FTP, using the stored user name and password.
                        Dim request1 As System.Net.FtpWebRequest = DirectCast(System.Net.WebRequest.Create(objHospitalSettings.FtpImagePath & "/" & virPath), System.Net.FtpWebRequest)

                        request1.Method = System.Net.WebRequestMethods.Ftp.ListDirectoryDetails
                        request1.Credentials = New System.Net.NetworkCredential(objHospitalSettings.FtpUserName, objHospitalSettings.FtpPassword)
                        request1.UsePassive = True
                        request1.UseBinary = True
                        request1.EnableSsl = False
                        Dim response1 As System.Net.FtpWebResponse = DirectCast(request1.GetResponse(), System.Net.FtpWebResponse)
                        Dim names As New List(Of String)()

                        Using reader As New StreamReader(response1.GetResponseStream())
                            ' The listing is split on the server's newline sequence, and empty
                            ' entries are dropped so a trailing newline adds no image row.
                            names = reader.ReadToEnd().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).ToList()
                        End Using
                        response1.Close()
                        If Not names Is Nothing Then
                            If names.Count > 0 Then
                                Dim strFile As New Text.StringBuilder
                                strFile.AppendLine("<table style='width:100%;' >")
                                For Each name As String In names
                                    ' Each listing line is split on spaces, and the fourth field
                                    ' is taken as the file name, matching a DOS-style detail
                                    ' listing of date, time, size and name. A file name containing
                                    ' spaces keeps only its first word.
                                    Dim parts As String() = name.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                                    strFile.AppendLine("<tr>")
                                    strFile.AppendLine("<td >")
                                    ' Each file is shown as an image input whose src is the public
                                    ' web path plus the file name, HTML-encoded for the attribute.
                                    strFile.AppendLine(" <input  style='margin-left:10px;max-width:595px;max-height:542px;border:0px;' class='imgupload' type='image' src='" & Server.HtmlEncode(ImagePath & parts(3).ToString()) & "' id='' />")
                                    strFile.AppendLine("</td>")
                                    strFile.AppendLine("</tr>")
                                Next
                                strFile.AppendLine("</table>")
                                sData = sData.Replace("[Signature]", strFile.ToString)
                            Else
                                sData = sData.Replace("[Signature]", String.Empty)
                            End If
                        End If
                    Catch ex As Exception
                        ' Any FTP or parsing failure, such as a missing folder or a line with
                        ' fewer than four fields, blanks the signature area instead of aborting
                        ' the form.
                        sData = sData.Replace("[Signature]", "")
                    End Try
                End If
                sdtlData.Clear()
                PrintAreaDiv.InnerHtml = sData
            End If
        Catch ex As Exception
            ' Errors outside the FTP block are logged and not rethrown, leaving the print area
            ' empty.
            oFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#Region "All Functions"
    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL or DataTable filter
    ''' literal; for example, "O'Neil" becomes "O''Neil". Nothing is returned unchanged.
    ''' </summary>
    Private Function SqlValue(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Registers a client script. RegisterClientScriptBlock is called with its add-script-tags flag
    ''' set to True, so addScriptTag here controls only whether the script is wrapped in a jQuery
    ''' document-ready callback. The key combines the time to the second with a random number so two
    ''' scripts registered within the same second do not collide and get dropped.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub
    ''' <summary>
    ''' Fills the patient placeholders for the patient given by PT_NO and always returns True. When
    ''' the lookup finds no row, the fields are blanked and [Sex] becomes two unchecked boxes for
    ''' hand completion. When the lookup returns Nothing, the patient placeholders are left as they
    ''' are. [PrintDate] and [FormName] are replaced in every case.
    ''' </summary>
    Private Function PatientDetails(ByRef _FileData As String) As Boolean
        Dim oPatientBLL As New PatientBLL
        Dim dt As New DataTable
        Dim oCriteria As New Criteria
        Dim dateOfBirth As String
        dt = oPatientBLL.GetPatientById(Request("PT_NO"), "", "", "", "")
        If Not IsNothing(dt) Then
            If dt.Rows.Count > 0 Then

                _FileData = _FileData.Replace("[CurDate]", Date.Today.Date.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))

                _FileData = _FileData.Replace("[PatientID]", dt.Rows(0).Item("PT_NO"))
                _FileData = _FileData.Replace("[PatientName]", StrConv(dt.Rows(0).Item("PTC_PTNAME"), VbStrConv.ProperCase))
                ' The two address parts are joined with a comma only when both are non-null.
                ' Otherwise they are concatenated, and the null part contributes nothing. For
                ' example, "12 Main St" with a null second line gives "12 Main St" with no
                ' trailing comma.
                If Not IsDBNull(dt.Rows(0).Item("PTC_LOADD1")) And Not IsDBNull(dt.Rows(0).Item("PTC_LOADD2")) Then
                    _FileData = _FileData.Replace("[Address1]", dt.Rows(0).Item("PTC_LOADD1").ToString() & "," & dt.Rows(0).Item("PTC_LOADD2").ToString())
                Else
                    _FileData = _FileData.Replace("[Address1]", dt.Rows(0).Item("PTC_LOADD1").ToString() & dt.Rows(0).Item("PTC_LOADD2").ToString())
                End If

                If Not IsDBNull(dt.Rows(0).Item("PTC_LOADD3")) And Not IsDBNull(dt.Rows(0).Item("PTC_LOADD4")) Then
                    _FileData = _FileData.Replace("[Address2]", dt.Rows(0).Item("PTC_LOADD3").ToString() & "," & dt.Rows(0).Item("PTC_LOADD4").ToString())
                Else
                    _FileData = _FileData.Replace("[Address2]", dt.Rows(0).Item("PTC_LOADD3").ToString() & dt.Rows(0).Item("PTC_LOADD4").ToString())
                End If

                ' The one-letter sex code is turned into a word by GetGender.
                _FileData = _FileData.Replace("[Sex]", GetGender(dt.Rows(0).Item("PTC_SEX")))
                _FileData = _FileData.Replace("[Age]", dt.Rows(0).Item("PtAge").ToString())
                If IsDBNull(dt.Rows(0).Item("PTD_DOB")) Then
                    dateOfBirth = ""
                Else
                    ' A non-null date of birth is shown as dd/MM/yyyy in the invariant culture,
                    ' independent of the server's regional settings; a null one leaves [DOB]
                    ' empty.
                    dateOfBirth = CDate(dt.Rows(0).Item("PTD_DOB")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
                _FileData = _FileData.Replace("[DOB]", dateOfBirth)
                _FileData = _FileData.Replace("[Email]", dt.Rows(0).Item("PTC_EMAIL").ToString())
                _FileData = _FileData.Replace("[Mobile]", dt.Rows(0).Item("PTC_MOBILE").ToString())

            Else

                _FileData = _FileData.Replace("[PatientID]", "")
                _FileData = _FileData.Replace("[PatientName]", "")
                _FileData = _FileData.Replace("[Address1]", "")
                _FileData = _FileData.Replace("[Address2]", "")
                _FileData = _FileData.Replace("[Sex]", "Male <input  disabled style='border-style: solid;border-width: 1px;border-color: grey;' type='checkbox' />  Female <input  type='checkbox'  disabled style='border-style: solid;border-width: 1px;border-color: grey;' />   ")
                _FileData = _FileData.Replace("[Age]", "")
                _FileData = _FileData.Replace("[DOB]", "")
                _FileData = _FileData.Replace("[Email]", "")
                _FileData = _FileData.Replace("[Mobile]", "")

            End If
        End If

        _FileData = _FileData.Replace("[PrintDate]", System.DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))

        _FileData = _FileData.Replace("[FormName]", "Patient Feedback Form")
        Return True
    End Function
    ''' <summary>
    ''' Builds the rank legend shown above the form, listing each rank's name (column 1) and value
    ''' (column 3) in the order returned by GetRanks. It always returns True; when there are no
    ''' ranks, [Ranks] is left unreplaced.
    ''' </summary>
    Private Function LoadRanks(ByRef _FileData As String) As Boolean
        Dim oRankData As DataTable
        Dim oPatientFeedBackBLL As New PatientFeedBackBLL
        oRankData = New DataTable
        Dim sData As String = "<div style='border-style: double;'><span style='font-weight:bold' class='RankCss'>Ranks  </span>"

        oRankData = oPatientFeedBackBLL.GetRanks("")

        If oRankData.Rows.Count > 0 Then

            For m As Integer = 0 To oRankData.Rows.Count - 1
                ' The code detects the first entry by comparing the text with its starting value,
                ' so only later entries get a leading space.
                If sData = "<div style='border-style: double;'><span style='font-weight:bold' class='RankCss'>Ranks  </span>" Then
                    sData = sData + StrConv(oRankData.Rows(m)(1).ToString(), VbStrConv.ProperCase) + "  :  " + oRankData.Rows(m)(3).ToString() + "&nbsp;&nbsp;&nbsp;"
                Else
                    sData = sData + " " + StrConv(oRankData.Rows(m)(1).ToString(), VbStrConv.ProperCase) + "  :  " + oRankData.Rows(m)(3).ToString() + "&nbsp;&nbsp;&nbsp;"
                End If
            Next
            sData = sData + "</div><div style='height:12px'></div>"
            _FileData = _FileData.Replace("[Ranks]", sData)
        End If
        LoadRanks = True
    End Function
    ''' <summary>
    ''' An empty override skips the page check that server controls render inside a form. This lets
    ''' the export methods call RenderControl on PrintAreaDiv on its own.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
    End Sub
    ''' <summary>
    ''' Builds a GridView BoundField with its data field, header text, format string, alignment for
    ''' header and items, and visibility set from the arguments.
    ''' </summary>
    Private Function CreateBoundField(ByVal strData As String, _
                            ByVal strHeader As String, _
                            ByVal strFormat As String, _
                            ByVal Align As HorizontalAlign, _
                            ByVal boolVisible As Boolean) As BoundField
        Dim bf As New BoundField
        bf.DataField = strData
        bf.HeaderText = strHeader
        bf.DataFormatString = strFormat
        bf.ItemStyle.HorizontalAlign = Align
        bf.HeaderStyle.HorizontalAlign = Align
        bf.Visible = boolVisible
        Return bf
    End Function
    ''' <summary>
    ''' Sends the rendered HTML of PrintAreaDiv as a download named "PSI Report.xls"; spreadsheet
    ''' programs open HTML tables saved under that extension. Response.End stops the page so the
    ''' rest of the page markup is not appended to the file.
    ''' </summary>
    Sub ExportToExcel()

        Dim sw As New StringWriter()
        Dim hw As New System.Web.UI.HtmlTextWriter(sw)
        ' Clearing first discards any page output already buffered, so the file contains only the
        ' print area.
        Response.Clear()
        Response.Charset = ""

        Response.AddHeader("content-disposition", "attachment; filename=PSI Report.xls")

        Response.ContentType = "application/excel"
        PrintAreaDiv.RenderControl(hw)
        Response.Write(sw.ToString())

        Response.End()
    End Sub
    ''' <summary>
    ''' This runs on the full postback enabled in Page_Load. It exports whatever PrintAreaDiv
    ''' contains on that postback.
    ''' </summary>
    Protected Sub btnXls_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnXls.Click
        ExportToExcel()
    End Sub
    ''' <summary>
    ''' Sends the same print-area HTML as a Word download named "PSI Report.doc". Buffering is on,
    ''' and Flush then End send the content and stop further page output.
    ''' </summary>
    Sub ExportToWord()

        Response.Clear()
        Response.Buffer = True
        Response.AddHeader("content-disposition", "attachment;filename=PSI Report.doc")
        Response.Charset = ""
        Response.ContentType = "application/vnd.ms-word "

        Dim stringWrite As New StringWriter()
        Dim htmlWrite As New HtmlTextWriter(stringWrite)
        PrintAreaDiv.RenderControl(htmlWrite)
        Response.Output.Write(stringWrite.ToString())

        Response.Flush()
        Response.End()
    End Sub
    ''' <summary>
    ''' Like the Excel button, this exports the print area as it stands on the postback.
    ''' </summary>
    Protected Sub btnWord_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnWord.Click
        ExportToWord()
    End Sub
    ''' <summary>
    ''' Maps the codes M, F and T to words. O and any unknown code, including an empty string, give
    ''' "Other".
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function

#End Region
End Class
