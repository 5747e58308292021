Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>EMR items; the print preview only creates one.</summary>
    Public Class EMRItemBLL
    End Class

    ''' <summary>Out-patient consultations; the print preview only creates one.</summary>
    Public Class OpConsultBLL
    End Class

    ''' <summary>Vitals; the print preview only creates one.</summary>
    Public Class VitalsBLL
    End Class

    Public Class SettingsBLL
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim dt As DataTable = New ClassDbFunctions().GetDataTable("SELECT FTP_IMAGE_PATH, FTP_USER_NAME, FTP_PASSWORD, WEB_IMAGE_PATH FROM HOSPITAL")
            Dim row As DataRow = dt.Rows(0)
            Return New HospitalSettingsDto With {.FtpImagePath = row.Item("FTP_IMAGE_PATH").ToString(), .FtpUserName = row.Item("FTP_USER_NAME").ToString(),
                                                 .FtpPassword = row.Item("FTP_PASSWORD").ToString(), .WebImagePath = row.Item("WEB_IMAGE_PATH").ToString()}
        End Function
    End Class

    Public Class PatientBLL
        ''' <summary>The patient's details with the age in years; no row for an unknown patient.</summary>
        Public Function GetPatientById(ByVal ptNo As String, ByVal ipNo As String, ByVal opNo As String, ByVal mobile As String, ByVal name As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT PT_NO, PTC_PTNAME, PTC_LOADD1, PTC_LOADD2, PTC_LOADD3, PTC_LOADD4, PTC_SEX, " &
                "DATE_PART('year', AGE(PTD_DOB))::INTEGER AS PtAge, PTD_DOB, PTC_EMAIL, PTC_MOBILE FROM PATIENT WHERE PT_NO = @ptNo",
                New NpgsqlParameter("ptNo", ptNo))
        End Function
    End Class

    ''' <summary>
    ''' Feedback forms, patients' answers and the PSI (patient satisfaction index) reports. An
    ''' answer's PSI is its value as a percentage of the highest rank; a feedback's total PSI is
    ''' the average of its answers', rounded.
    ''' </summary>
    Public Class PatientFeedBackBLL
        Private Const AnswerPSI As String = "D.PFB_ANSVALUE * 100.0 / (SELECT MAX(PFN_VALUE) FROM PF_RANK)"
        Private Shared ReadOnly Months As String() = {"JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC"}

        ''' <summary>GR_CODE and GRC_DESC of the groups; the condition starts with AND.</summary>
        Public Function GetGroup(ByVal condition As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT GR_CODE, GRC_DESC FROM PF_GROUP WHERE 1=1 " & condition & " ORDER BY GR_CODE")
        End Function

        ''' <summary>Every rank: its number, name, status and value.</summary>
        Public Function GetRanks(ByVal condition As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT PFN_SLNO, PFC_RANK, PFC_STATUS, PFN_VALUE FROM PF_RANK WHERE 1=1 " & condition & " ORDER BY PFN_VALUE DESC")
        End Function

        ''' <summary>The questions of a form, A being the form and B its questions.</summary>
        Public Function GetFeedBackFormMaster(ByVal condition As String, ByVal grCode As String, ByVal sgCode As String, ByVal status As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT B.GR_CODE, B.SG_CODE, S.SGC_DESC, B.PFC_OPTION FROM PF_FORM A " &
                "JOIN PF_FORM_DETL B ON B.FB_SLNO = A.FB_SLNO JOIN PF_SUBGROUP S ON S.SG_CODE = B.SG_CODE " &
                "WHERE " & condition & " ORDER BY B.GR_CODE, B.SG_CODE, B.FBN_ORDER, B.FBQ_SLNO")
        End Function

        ''' <summary>A patient's answers, A being the feedback and B its answers, with the feedback's total PSI.</summary>
        Public Function GetFeedBack(ByVal condition As String, ByVal ptNo As String, ByVal fbDate As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT B.GR_CODE, B.SG_CODE, S.SGC_DESC, B.PFC_OPTION, B.PFB_ANSVALUE, B.PFB_REMARKS, B.PFB_ACTIONS, A.FBC_COMMENT, " &
                "(SELECT ROUND(AVG(" & AnswerPSI & ")) FROM PF_FEEDBACK_DETL D WHERE D.PFB_SLNO = A.PFB_SLNO) AS PSI FROM PF_FEEDBACK A " &
                "JOIN (SELECT D.*, Q.GR_CODE, Q.SG_CODE, Q.PFC_OPTION, Q.FBN_ORDER FROM PF_FEEDBACK_DETL D JOIN PF_FORM_DETL Q ON Q.FBQ_SLNO = D.FBQ_SLNO) B ON B.PFB_SLNO = A.PFB_SLNO " &
                "JOIN PF_SUBGROUP S ON S.SG_CODE = B.SG_CODE WHERE 1=1 " & condition & " ORDER BY B.GR_CODE, B.SG_CODE, B.FBN_ORDER, B.FBQ_SLNO")
        End Function

        ''' <summary>Each active question with its average PSI over the feedbacks of the type dated from..to.</summary>
        Public Function GetDeptWisePSIReport(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal groupQuery As String, ByVal groupCondition As String,
                                             ByVal formQuery As String, ByVal formCondition As String) As DataTable
            Return GetPSIReport("AVG(P.PSI) AS PSI", "P.PFD_DATE BETWEEN @fromDate AND @toDate", type, groupQuery, groupCondition, formQuery, formCondition,
                                New NpgsqlParameter("fromDate", fromDate.Date), New NpgsqlParameter("toDate", toDate.Date))
        End Function

        ''' <summary>Each active question with its average PSI in each month of the year, JAN to DEC as the first twelve columns.</summary>
        Public Function GetYearlyDeptWisePSIReport(ByVal year As String, ByVal type As String, ByVal groupQuery As String, ByVal groupCondition As String,
                                                   ByVal formQuery As String, ByVal formCondition As String) As DataTable
            Dim monthColumns As String = String.Join(", ", Months.Select(Function(m, i) "AVG(CASE WHEN EXTRACT(MONTH FROM P.PFD_DATE) = " & (i + 1) & " THEN P.PSI END) AS " & m))
            Return GetPSIReport(monthColumns, "EXTRACT(YEAR FROM P.PFD_DATE) = @year", type, groupQuery, groupCondition, formQuery, formCondition,
                                New NpgsqlParameter("year", CInt(year)))
        End Function

        ''' <summary>
        ''' The report's rows: with groupCondition "All", groupQuery is appended to a select over them
        ''' ("" or " WHERE SG_CODE='…'"); otherwise it goes between the quotes of GR_CODE='…'.
        ''' With formCondition "All" every form counts, otherwise only form formQuery.
        ''' </summary>
        Private Function GetPSIReport(ByVal psiColumns As String, ByVal dateFilter As String, ByVal type As String, ByVal groupQuery As String, ByVal groupCondition As String,
                                      ByVal formQuery As String, ByVal formCondition As String, ByVal ParamArray dateParameters As NpgsqlParameter()) As DataTable
            Dim parameters As New List(Of NpgsqlParameter)(dateParameters)
            parameters.Add(New NpgsqlParameter("type", type))
            Dim sql As String = "SELECT " & psiColumns & ", Q.PFC_OPTION, G.GRC_DESC, S.SGC_DESC, Q.SG_CODE, Q.GR_CODE, Q.FBN_ORDER, Q.FBQ_SLNO " &
                "FROM PF_FORM_DETL Q JOIN PF_GROUP G ON G.GR_CODE = Q.GR_CODE JOIN PF_SUBGROUP S ON S.SG_CODE = Q.SG_CODE " &
                "LEFT JOIN (SELECT D.FBQ_SLNO, F.PFD_DATE, " & AnswerPSI & " AS PSI FROM PF_FEEDBACK_DETL D JOIN PF_FEEDBACK F ON F.PFB_SLNO = D.PFB_SLNO " &
                "WHERE F.PFC_TYPE = @type) P ON P.FBQ_SLNO = Q.FBQ_SLNO AND " & dateFilter & " WHERE Q.FBC_STATUS = 'Y'"
            If formCondition <> "All" Then
                sql &= " AND Q.FB_SLNO = @form"
                parameters.Add(New NpgsqlParameter("form", CInt(formQuery)))
            End If
            sql = "SELECT * FROM (" & sql & " GROUP BY Q.FBQ_SLNO, Q.PFC_OPTION, G.GRC_DESC, S.SGC_DESC, Q.SG_CODE, Q.GR_CODE, Q.FBN_ORDER) R"
            If groupCondition = "All" Then
                sql &= groupQuery
            Else
                sql &= " WHERE GR_CODE='" & groupQuery & "'"
            End If
            Return New ClassDbFunctions().GetDataTable(sql & " ORDER BY GR_CODE, SG_CODE, FBN_ORDER, FBQ_SLNO", parameters.ToArray())
        End Function
    End Class
End Namespace
