Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>Requests the print preview page from the site that scripts/site.sh test started.</summary>
Public Module Site
    Public Const PageUrl As String = "http://127.0.0.1:8080/PF/PrintPreview.aspx"
    Public ReadOnly SiteFolder As String = Environment.GetEnvironmentVariable("PF_SITE")

    Public Function GetPage(query As String) As String
        Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
            Return client.DownloadString(PageUrl & "?" & query)
        End Using
    End Function

    ''' <summary>What the page printed into PrintAreaDiv.</summary>
    Public Function PrintArea(query As String) As String
        Dim html As String = GetPage(query)
        Dim start As Integer = html.IndexOf("id=""PrintAreaDiv""")
        Return html.Substring(start, html.IndexOf("<div class=""aspNetHidden"">", start) - start)
    End Function

    ''' <summary>Posts the page back as a browser does when the image button is clicked.</summary>
    Public Function PostBack(query As String, button As String, ByRef headers As WebHeaderCollection) As String
        Dim html As String = GetPage(query)
        Dim form As New NameValueCollection
        For Each field As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            form.Add(field, Regex.Match(html, "id=""" & field & """ value=""([^""]*)""").Groups(1).Value)
        Next
        form.Add(button & ".x", "4")
        form.Add(button & ".y", "4")
        Using client As New WebClient
            Dim body As Byte() = client.UploadValues(PageUrl & "?" & query, form)
            headers = client.ResponseHeaders
            Return Text.Encoding.UTF8.GetString(body)
        End Using
    End Function

    ''' <summary>The text of some HTML, tags taken out and white space folded.</summary>
    Public Function PlainText(html As String) As String
        Return Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]*>", " ")), "\s+", " ").Trim()
    End Function

    ''' <summary>The cells (inner HTML) of the first table row that has a cell whose text is label.</summary>
    Public Function Row(html As String, label As String) As String()
        For Each part As String In Regex.Split(html, "<tr[ >]")
            Dim cells As String() = Regex.Matches(part, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
            If cells.Any(Function(c) PlainText(c) = label) Then Return cells
        Next
        Throw New Xunit.Sdk.XunitException("no row for " & label)
    End Function

    ''' <summary>The text of each cell of the row.</summary>
    Public Function RowText(html As String, label As String) As String()
        Return Row(html, label).Select(AddressOf PlainText).ToArray()
    End Function

    ''' <summary>Each first group of the pattern's matches.</summary>
    Public Function Matches(html As String, pattern As String) As String()
        Return Regex.Matches(html, pattern).Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Public Function ErrorLog() As String
        Dim file As String = Path.Combine(SiteFolder, "Log", "ErrorLog.txt")
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function
End Module
