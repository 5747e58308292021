Imports System.IO
Imports System.Net
Imports Xunit

''' <summary>The page as a whole: its head script, its static markup and the two exports.</summary>
Public Class PageTests
    ''' <summary>
    ''' RptType=L asks for the list alone, without the graph.
    ''' </summary>
    Private Const DeptReport As String = "Page=DeptPsiReportView&FromDate=01/03/2025&Todate=31/03/2025&TYPE=I&Group=..All..&Form=..All..&RptType=L"

    <Fact>
    Public Sub FeedbackEntryPointsTheParentFrameAtTheEntryPage()
        Dim html As String = GetPage("Page=FB_ENTRY&PT_NO=P1&IP_NO=I%271&FB_SLNO=1&fbDate=10/03/2025&PFB_SLNO=1&TYPE=SaveAndPrint")
        Dim resource As String = File.ReadAllText(Path.Combine(SiteFolder, "..", "src", "ASP", "PrintPreview.aspx.resource.txt"))
        Dim head As String = html.Substring(0, html.IndexOf("</head>"))
        ' The resource's two head pieces stand around the script text that the page writes.
        Dim script As String = head.Substring(head.IndexOf(resource.Substring(0, 962)) + 962)
        ' The Page value is written straight into the script's quoted comparisons.
        Assert.StartsWith("FB_ENTRY' == ""FBFORM"") {", script)
        Assert.EndsWith("else if ('FB_ENTRY" & resource.Substring(962, 1433), script)
        Assert.Contains("""PatientFeedBackEntry.aspx?pt_no="" + 'P1' + ""&ipNo="" + 'I\u00271' + ""&formSlNo="" + '1' + ""&fbDate="" + '10/03/2025' + ""&fbSlNo="" + '1' + ""&TYPE="" + 'SaveAndPrint');", script)
        ' The title, both buttons and the print area, with the resource's body pieces between them.
        Assert.Contains("Patient Feedback Form</span>" & resource.Substring(2395, 419) & "<input type=""image"" name=""btnXls""", html)
        Assert.Contains(resource.Substring(2814, 440) & "<input type=""image"" name=""btnWord""", html)
        Assert.Contains("<div id=""PrintAreaDiv""", html)
    End Sub

    <Fact>
    Public Sub ExportButtonsArePostBackControls()
        ' The third array of _updateControls lists full postback controls, so clicking either
        ' button reloads the whole page rather than only the update panel.
        Assert.Matches("_updateControls\(\[[^\]]*\], \[[^\]]*\], \['btnXls','btnWord'\]", GetPage(DeptReport))
    End Sub

    <Fact>
    Public Sub ExcelAndWordExportsSendThePrintArea()
        Dim headers As WebHeaderCollection = Nothing
        ' PostBack sends the view state and btnXls.x/.y, as an image button click does.
        Dim body As String = PostBack(DeptReport, "btnXls", headers)
        ' The Excel header has a space after "attachment;" and the Word header does not.
        Assert.Equal("attachment; filename=PSI Report.xls", headers("content-disposition"))
        Assert.StartsWith("application/excel", headers("Content-Type"))
        ' The response body is the print area itself, not the whole page.
        Assert.StartsWith("<div id=""PrintAreaDiv""", body)
        ' 90 is the average of the March answers 100 and 80.
        Assert.Equal({"1", "Nurses Were Courteous", "90"}, RowText(body, "Nurses Were Courteous"))

        body = PostBack(DeptReport, "btnWord", headers)
        Assert.Equal("attachment;filename=PSI Report.doc", headers("content-disposition"))
        Assert.StartsWith("application/vnd.ms-word", headers("Content-Type"))
        Assert.Equal({"1", "Nurses Were Courteous", "90"}, RowText(body, "Nurses Were Courteous"))
    End Sub
End Class
