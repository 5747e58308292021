Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>Search criteria; the print preview only creates one.</summary>
    Public Class Criteria
    End Class

    ''' <summary>A feedback form; the print preview only creates one.</summary>
    Public Class FeedBackFormDto
    End Class

    ''' <summary>A question of a feedback form; the print preview only creates a list of them.</summary>
    Public Class FeedBackFormDetlDto
    End Class

    ''' <summary>An out-patient consultation; the print preview only creates one.</summary>
    Public Class OpConsultDto
    End Class

    ''' <summary>Where the hospital keeps uploaded images: on its FTP server, and as the web sees them.</summary>
    Public Class HospitalSettingsDto
        Public Property FtpImagePath As String
        Public Property FtpUserName As String
        Public Property FtpPassword As String
        Public Property WebImagePath As String
    End Class
End Namespace
