Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>The criteria of a search; the page hands an empty one to HospitalBLL.Retrieve.</summary>
    Public Class Criteria
    End Class

    Public Class HospitalDto
        Public Property HospitalDecimal As Integer
    End Class

    Public Class HospitalSettingsDto
        Public Property HospitalDecimal As Integer
    End Class

    ''' <summary>An e-authorization request, with its diagnoses (LevelType, ICD_CODE, icc_desc).</summary>
    Public Class InsEauthDetails
        Public Property Ptno As String = ""
        Public Property PatientName As String = ""
        Public Property MemberID As String = ""
        Public Property EmiratesID As String = ""
        Public Property IDPayer As String = ""
        Public Property ReqDate As String = ""
        Public Property Comments As String = ""
        Public Property EncounterType As String = ""
        Public Property dtDiagnosis As DataTable
    End Class

    Public Class OpConsultDto
    End Class

    Public Class FeedBackFormDto
    End Class

    Public Class FeedBackFormDetlDto
    End Class

    Public Class StoreNewRequisitionDto
    End Class

End Namespace
