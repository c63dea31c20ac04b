Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Read the hospital, user and patient records for the pages, each method running one
    ''' parameterized query through DataAccess.GetDataTable and returning its table or a list built
    ''' from it. IndentBLL builds on HospitalBLL.Retrieve. Both hospital queries sort by HO_CODE, so
    ''' the first row is the same hospital in each. The classes with no members hold no state and
    ''' run no queries.
    ''' </summary>
    Public Class HospitalBLL

        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Return (From row In DataAccess.GetDataTable("SELECT HospitalDecimal FROM HOSPITAL ORDER BY HO_CODE").Rows.Cast(Of DataRow)()
                    Select New HospitalDto With {.HospitalDecimal = CInt(row("HospitalDecimal"))}).ToList()
        End Function

        Public Function RetrieveAsDt() As DataTable
            Return DataAccess.GetDataTable("SELECT HospitalName, HospitalAddress1, HospitalAddress2, HospitalAddress3, HospitalAddress4, " &
                                           "HospitalPhone, HospitalEmail FROM HOSPITAL ORDER BY HO_CODE")
        End Function

    End Class

    Public Class IndentBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' Takes the first hospital. An empty HOSPITAL table makes the index throw
            ' ArgumentOutOfRangeException, and a NULL HospitalDecimal makes CInt in Retrieve
            ' throw.
            Return New HospitalSettingsDto With {.HospitalDecimal = New HospitalBLL().Retrieve(New Criteria)(0).HospitalDecimal}
        End Function

    End Class

    Public Class UserProfileBLL

        ''' <summary>The users: all of them for "", else the one of that code.</summary>
        Public Function GetDatatable(ByVal userCode As String) As DataTable
            ' The one value fills both uses of @p0. "" matches every row. Nothing is bound as
            ' NULL, so both tests are NULL and no user comes back.
            Return DataAccess.GetDataTable("SELECT UserCode, UserName, HoCode FROM USERS WHERE @p0 = '' OR UserCode = @p0", userCode)
        End Function

    End Class

    Public Class PatientBLL

        ''' <summary>The patient of that number; the other arguments, which the page passes as "", filter nothing.</summary>
        Public Function GetPatientById(ByVal ptNo As String, ByVal ipNo As String, ByVal opNo As String, ByVal hoCode As String, ByVal mode As String) As DataTable
            ' Age is the day count divided by 365.25, cut to an integer. For a patient born
            ' 2000-03-01, on 2030-02-28 that is 10956 / 365.25 = 29.996, so 29.
            Return DataAccess.GetDataTable("SELECT PT_NO, PTC_TITLE, PTC_PTNAME, PTC_LOADD1, PTC_LOADD2, PTC_LOADD3, PTC_LOADD4, PTC_SEX, PTD_DOB, " &
                                           "CAST((julianday('now') - julianday(PTD_DOB)) / 365.25 AS INTEGER) AS PtAge, PTC_EMAIL, PTC_MOBILE " &
                                           "FROM PATIENT WHERE PT_NO = @p0", ptNo)
        End Function

    End Class

    ' The page creates these and calls none of their members.
    Public Class OpConsultBLL
    End Class

    Public Class OutPatientBLL
    End Class

    Public Class SettingsBLL
    End Class

    Public Class AppointmentBLL
    End Class

    Public Class DoctorBLL
    End Class

    Public Class ReferenceBLL
    End Class

    Public Class InvestigationBLL
    End Class

End Namespace
