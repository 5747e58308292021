Imports System.IO
Imports Xunit

''' <summary>The patient feedback form: blank, answered, with actions, and its signature images.</summary>
Public Class FeedbackFormTests
    ''' <summary>
    ''' TYPE=PrintOnly with PFB_SLNO present but empty names no feedback, so only the form's
    ''' questions are printed.
    ''' </summary>
    Private Const Blank As String = "Page=FBFORM&TYPE=PrintOnly&FB_SLNO=1&PT_NO=P1&PFB_SLNO="
    ''' <summary>
    ''' TYPE comes last and is left empty so that each test appends the print type it needs, such as
    ''' SaveAndPrint or WithAction.
    ''' </summary>
    Private Const Answered As String = "Page=FB_ENTRY&FB_SLNO=1&PT_NO=P1&PFB_SLNO=1&TYPE="

    <Fact>
    Public Sub BlankFormListsTheFormsActiveQuestionsBySubGroup()
        ' PrintArea cuts the page from the PrintAreaDiv id up to the aspNetHidden div, so the
        ' checks below see only what the page printed there.
        Dim area As String = PrintArea(Blank)
        Dim text As String = PlainText(area)
        Assert.Contains("Patient ID : P1 Name : John Smith", text)
        Assert.Contains("Address : 12 Main Street,Old Town Springfield,State", text)
        Assert.Contains("Ranks Excellent : 5 Very Good : 4 Good : 3 Fair : 2 Poor : 1", text)
        ' The h4 headings give the subgroups in the order the form lists them.
        Assert.Equal({"Nursing Care", "Doctor Visit", "Room"}, Matches(area, "<h4[^>]*>([^<]*)</h4>"))
        ' A blank row has eight cells: the number, the question, five empty rank cells and an
        ' empty remark cell.
        Assert.Equal({"1", "Nurses Were Courteous", "", "", "", "", "", ""}, RowText(area, "Nurses Were Courteous"))
        Assert.Equal({"2", "Call Bell Answered Promptly"}, RowText(area, "Call Bell Answered Promptly").Take(2))
        ' Discharge Was Explained is left out because it belongs to another form, as
        ' OneFormCountsOnlyItsQuestions also shows.
        Assert.DoesNotContain("Retired Question", text)
        Assert.DoesNotContain("Discharge Was Explained", text)
        Assert.DoesNotContain("checked", area)
        ' Dropping PFB_SLNO from the query altogether must still print the blank form.
        Assert.Contains("Nurses Were Courteous", PrintArea(Blank.Replace("&PFB_SLNO=", "")))
    End Sub

    <Fact>
    Public Sub AnsweredFormChecksTheAnswersRank()
        Dim area As String = PrintArea(Answered & "SaveAndPrint")
        ' Ranks 5 to 1 stand in cells 2 to 6; the call bell was answered 3.
        Dim cells As String() = Row(area, "Call Bell Answered Promptly")
        Assert.Equal({False, False, True, False, False}, cells.Skip(2).Take(5).Select(Function(c) c.Contains("checked")))
        Assert.Equal("Slow At Night", PlainText(cells(7)))
        ' Eight cells means the rank cells and the remark cell, with no action column for
        ' SaveAndPrint.
        Assert.Equal(8, cells.Length)
        ' Each answer counts as its value times 100 over the highest rank value, 5, so the call
        ' bell's 3 gives 60; the total is the rounded average of the feedback's answers.
        Assert.Contains("Total PSI : 70 %", area)
        ' The comment's "<" is HTML-encoded inside the Article element.
        Assert.Contains("<Article>Very good stay, food &lt; expected</Article>", area)
        ' The remark stands in its cell's title and text.
        Assert.Equal("Doctor's Visit < 5 Min", PlainText(Row(area, "Doctor Explained The Treatment")(7)))
        ' The title attribute carries the remark HTML-encoded, so it is decoded before comparing.
        Assert.Contains("Doctor's Visit < 5 Min", Matches(area, "title='([^']*)'").Select(AddressOf Net.WebUtility.HtmlDecode))
    End Sub

    <Fact>
    Public Sub WithActionAddsTheActionColumn()
        ' Only WithAction adds the ninth cell, index 8, which holds each answer's action.
        Dim area As String = PrintArea(Answered & "WithAction")
        Assert.Contains(">Action</th>", area)
        Assert.Equal("Thanked The Staff", PlainText(Row(area, "Nurses Were Courteous")(8)))
        Assert.Equal("Wait < 10 Min Promised", PlainText(Row(area, "Doctor Explained The Treatment")(8)))
        Assert.DoesNotContain(">Action</th>", PrintArea(Answered & "SaveAndPrint"))
    End Sub

    <Fact>
    Public Sub UnknownPatientPrintsEmptyDetailsAndSexBoxes()
        ' P9 has no patient row, so every detail field prints empty.
        Dim area As String = PrintArea(Blank.Replace("PT_NO=P1", "PT_NO=P9"))
        Assert.Contains("Patient ID : Name : Address : Sex : Male Female Age : Date of Birth :", PlainText(area))
        ' With no sex on record, neither box is checked.
        Assert.Matches("Male <input [^>]*type='checkbox' />  Female <input  type='checkbox'", area)
        ' The questions still print for an unknown patient.
        Assert.Contains("Nurses Were Courteous", area)
    End Sub

    <Fact>
    Public Sub SignatureImagesComeFromTheFeedbacksFtpFolder()
        ' The folder is recreated so that its listing holds only the two files written below.
        Dim folder As String = Path.Combine(SiteFolder, "Uploads", "PF", "1")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
        For Each name As String In {"patient.png", "nurse.png"}
            File.WriteAllBytes(Path.Combine(folder, name), Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8/5+hHgAHggJ/PchI7wAAAABJRU5ErkJggg=="))
        Next
        ' The page splits the listing on the platform's line end, so under Mono each name keeps
        ' the CR of the FTP line; a browser drops it from the URL, as this does.
        Dim sources As String() = Matches(PrintArea(Answered & "SaveAndPrint"), "type='image' src='([^']*)'").Select(Function(s) s.TrimEnd(ControlChars.Cr)).OrderBy(Function(s) s).ToArray()
        ' The listing's order is not fixed, so the sources are sorted. Each one is the site's web
        ' address, then Uploads/PF/1, then the file name.
        Assert.Equal({"http://127.0.0.1:8080/Uploads/PF/1/nurse.png", "http://127.0.0.1:8080/Uploads/PF/1/patient.png"}, sources)

        ' Feedback 2 has no image folder, so it gets no image inputs and the [Signature]
        ' placeholder is removed rather than left in the page.
        Dim other As String = PrintArea("Page=FB_ENTRY&FB_SLNO=1&PT_NO=P2&PFB_SLNO=2&TYPE=SaveAndPrint")
        Assert.Contains("Total PSI : 60 %", other)
        Assert.DoesNotContain("type='image'", other)
        Assert.DoesNotContain("[Signature]", other)
    End Sub
End Class
