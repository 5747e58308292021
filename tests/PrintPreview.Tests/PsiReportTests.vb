Imports Xunit

''' <summary>The department-wise PSI report, its yearly form, and the filters they rest on.</summary>
Public Class PsiReportTests
    ''' <summary>
    ''' Each test appends the report type: L for the list, G for the graph, B for both.
    ''' </summary>
    Private Const March As String = "Page=DeptPsiReportView&FromDate=01/03/2025&Todate=31/03/2025&TYPE=I&Group=..All..&Form=..All..&RptType="
    Private Const Year As String = "Page=YearlyDeptPsiReportView&year=2025&TYPE=I&Group=..All..&Form=..All..&RptType="

    <Fact>
    Public Sub DepartmentListGivesSubGroupAndQuestionPSI()
        Dim area As String = PrintArea(March & "L")
        Assert.Contains("Department wise PSI Report for IP Group : All From : 01/03/2025 To : 31/03/2025", PlainText(area))
        ' The subgroup's 80 matches the mean of its three questions' 90, 100 and 50.
        Assert.Equal({"", "Nursing Care", "80"}, RowText(area, "Nursing Care"))
        ' 100 and 80 in March; the June and today's answers, outside the dates, are left out.
        Assert.Equal({"1", "Nurses Were Courteous", "90"}, RowText(area, "Nurses Were Courteous"))
        Assert.Equal({"2", "Discharge Was Explained", "100"}, RowText(area, "Discharge Was Explained"))
        Assert.Equal({"3", "Call Bell Answered Promptly", "50"}, RowText(area, "Call Bell Answered Promptly"))
        Assert.Equal({"", "Doctor Visit", "60"}, RowText(area, "Doctor Visit"))
        Assert.Equal({"", "Room", "60"}, RowText(area, "Room"))
        ' The list type prints no graph.
        Assert.DoesNotContain("<graph", area)
    End Sub

    <Fact>
    Public Sub DepartmentGraphGivesEachSubGroupsPSI()
        Dim graph As String = PrintArea(March & "G")
        ' Graph categories are upper case and HTML-encoded, so the apostrophe is decoded. The
        ' values are rounded because the averages may carry decimals.
        Assert.Equal({"NURSING CARE", "DOCTOR VISIT", "ROOM", "VISITOR'S LOUNGE"}, Matches(graph, "<category Label='([^']*)'").Select(AddressOf Net.WebUtility.HtmlDecode))
        Assert.Equal({80.0, 60.0, 60.0, 80.0}, Matches(graph, "<set value='([^']*)'").Select(Function(v) Math.Round(Double.Parse(v, Globalization.CultureInfo.InvariantCulture))))
        Assert.Contains("FusionCharts('MSColumn2D'", graph)
        ' G gives the graph alone, without the table; B gives both.
        Assert.DoesNotContain("Sub Group/Options", graph)

        Dim both As String = PrintArea(March & "B")
        Assert.Contains("Sub Group/Options", both)
        Assert.Contains("<graph", both)
    End Sub

    <Fact>
    Public Sub YearlyReportHasAColumnAMonth()
        Dim area As String = PrintArea(Year & "B")
        Assert.Contains("Department wise Yearly PSI Report for IP Group : All Year : 2025", PlainText(area))
        ' Cells 2 to 13 are January to December, so Doctor Visit's 60 falls in March and its 40 in
        ' June. Subgroup rows start with "#" and leave months without answers empty.
        Assert.Equal({"#", "Doctor Visit", "", "", "60", "", "", "40", "", "", "", "", "", ""}, RowText(area, "Doctor Visit"))
        ' Question rows show "_" for a month without answers, where subgroup rows leave the cell
        ' empty.
        Assert.Equal({"1", "Nurses Were Courteous", "_", "_", "90", "_", "_", "80", "_", "_", "_", "_", "_", "_"}, RowText(area, "Nurses Were Courteous"))
        ' The June series starts with NURSING CARE at 80, the same as the nurses question's June
        ' cell.
        Assert.Contains("<dataset seriesName='June'><set value='80", area)
        Assert.Contains("VISITOR'S LOUNGE", Matches(area, "<category Label='([^']*)'").Select(AddressOf Net.WebUtility.HtmlDecode))
        Assert.DoesNotContain(PrintArea(Year & "G"), "Sub Group/Options")
    End Sub

    <Fact>
    Public Sub OneGroupLeavesTheOtherGroupsOut()
        ' The daily and the yearly reports take the same Group and Form filters.
        For Each report As String In {March, Year}
            Dim area As String = PrintArea(report.Replace("Group=..All..", "Group=G1") & "L")
            Assert.Contains("Group : Nursing", PlainText(area))
            Assert.Equal("Doctor Visit", RowText(area, "Doctor Visit")(1))
            Assert.DoesNotContain("Room", area)

            ' V%271 is the group code V'1, which has a quote in it; its report must still find the
            ' group's questions.
            area = PrintArea(report.Replace("Group=..All..", "Group=V%271") & "L")
            Assert.Contains("Group : Visitors", PlainText(area))
            Assert.Equal("Lounge Was Quiet", RowText(area, "Lounge Was Quiet")(1))
        Next
    End Sub

    <Fact>
    Public Sub OneFormCountsOnlyItsQuestions()
        Dim area As String = PrintArea(March.Replace("Form=..All..", "Form=1") & "L")
        ' Without Discharge Was Explained (100), Nursing Care becomes (90 + 50) / 2 = 70.
        Assert.Equal({"", "Nursing Care", "70"}, RowText(area, "Nursing Care"))
        Assert.DoesNotContain("Discharge Was Explained", area)
    End Sub

    <Fact>
    Public Sub OutPatientReportCountsOnlyOutPatientFeedbacks()
        ' TYPE=O counts only out-patient feedbacks; the Discharge question has none, so its PSI
        ' cell stays empty.
        Dim area As String = PrintArea(March.Replace("TYPE=I", "TYPE=O") & "L")
        Assert.Contains("Department wise PSI Report for OP", area)
        Assert.Equal({"1", "Nurses Were Courteous", "20"}, RowText(area, "Nurses Were Courteous"))
        Assert.Equal({"2", "Discharge Was Explained", ""}, RowText(area, "Discharge Was Explained"))
    End Sub

    <Fact>
    Public Sub FromDateThatIsMissingOrDoesNotParseCountsTodaysFeedbacks()
        ' 1.3.2025 is not in the day/month/year form the other dates use, and Todate is blank.
        ' Both fall back to today, whose answers give Nursing Care 40 and Doctor Visit nothing.
        Dim area As String = PrintArea(March.Replace("FromDate=01/03/2025&Todate=31/03/2025", "FromDate=1.3.2025&Todate=") & "L")
        Assert.Equal({"", "Nursing Care", "40"}, RowText(area, "Nursing Care"))
        Assert.Equal({"", "Doctor Visit", ""}, RowText(area, "Doctor Visit"))
        area = PrintArea(March.Replace("FromDate=01/03/2025&Todate=31/03/2025&", "") & "L")
        Assert.Equal({"", "Nursing Care", "40"}, RowText(area, "Nursing Care"))
    End Sub

    <Fact>
    Public Sub UnknownGroupIsLoggedAndPrintsNothing()
        ' The log's length is taken first so that only entries written by this request are
        ' searched.
        Dim logged As Integer = ErrorLog().Length
        Dim area As String = PrintArea(March.Replace("Group=..All..", "Group=GX") & "L")
        ' Everything after the print area's opening tag is empty text.
        Assert.Equal("", PlainText(area.Substring(area.IndexOf(">") + 1)))
        ' GX has no group row, so reading row 0 fails and the page writes the DataRowCollection
        ' message to the log.
        Assert.Contains("Method : loadReport , Exception: There is no row at position 0.", ErrorLog().Substring(logged))
    End Sub
End Class
