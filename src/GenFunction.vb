''' <summary>
''' General functions of the EMR pages: dates, the hospital header and the error log.
''' </summary>
Public Class GenFunction
    ''' <summary>Parses text in exactly the given format; on bad text returns False and leaves the date as it was.</summary>
    Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
        Dim parsed As Date
        If Not Date.TryParseExact(text, format, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsed) Then
            Return False
        End If
        value = parsed
        Return True
    End Function

    ''' <summary>Fills the hospital placeholders of a print template from the hospital row.</summary>
    Public Sub HospitalInformation(ByRef html As String, ByVal branchCode As String)
        Dim dt As DataTable = New ClassDbFunctions().GetDataTable("SELECT HSC_NAME, HSC_ADDRESS FROM HOSPITAL")
        If dt.Rows.Count > 0 Then
            html = html.Replace("[HospitalName]", dt.Rows(0).Item("HSC_NAME").ToString())
            html = html.Replace("[HospitalAddress]", dt.Rows(0).Item("HSC_ADDRESS").ToString())
        End If
    End Sub

    ''' <summary>Appends the message and the exception to Log/ErrorLog.txt under the site.</summary>
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal pageName As String, ByVal userName As String)
        Dim folder As String = System.Web.HttpContext.Current.Server.MapPath("~/Log")
        IO.Directory.CreateDirectory(folder)
        IO.File.AppendAllText(IO.Path.Combine(folder, "ErrorLog.txt"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & Environment.NewLine & ex.ToString() & Environment.NewLine)
    End Sub
End Class
