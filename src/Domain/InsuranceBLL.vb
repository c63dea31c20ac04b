Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>The insurance printouts' queries. Arguments that the page passes as "", Nothing, True or a fixed word filter nothing.</summary>
    Public Class InsuranceBLL

        Public Function GetBatchDetails(ByVal fromDate As String, ByVal toDate As String, ByVal tpaCode As String, ByVal insCode As String, ByVal custCode As String,
                                        ByVal filterMode As String, ByVal condition As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPendingClaims(ByVal hoCode As String, ByVal tpaCode As String, ByVal insCode As String, ByVal fromDate As Date, ByVal toDate As Date,
                                         ByVal ptNo As String, ByVal ipNo As String, ByVal billNo As String, ByVal inPatient As Boolean, ByVal outPatient As Boolean,
                                         ByVal pharmacy As Boolean, ByVal others As Boolean, ByVal billStatus As String, ByVal policyNo As String, ByVal batchNo As String,
                                         ByVal custCode As String, ByVal doctorCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCust_PendingClaims(ByVal hoCode As String, ByVal custCode As String, ByVal fromDate As Date, ByVal toDate As Date,
                                              ByVal ptNo As String, ByVal ipNo As String, ByVal billNo As String, ByVal inPatient As Boolean, ByVal outPatient As Boolean,
                                              ByVal pharmacy As Boolean, ByVal others As Boolean, ByVal billStatus As String, ByVal policyNo As String, ByVal batchNo As String,
                                              ByVal doctorCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPreapprovalRequestList(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal insCode As String, ByVal tpaCode As String,
                                                  ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetProcedureRequests(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal mode As String, ByVal tpaCode As String,
                                             ByVal insCode As String, ByVal ptNo As String, ByVal doctorCode As String, ByVal encounterType As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetProcedureDetails_pro(ByVal incSlno As String, ByVal status As String, ByVal deleted As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetProcedureDetails(ByVal incSlno As String, ByVal marks As String, ByVal withCodes As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEauthDetails(ByVal visitSlno As String, ByVal incSlno As String, ByVal doCode As String) As InsEauthDetails
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceDetailsByProcedureId(ByVal incSlno As String, ByVal insCode As String, ByVal tpaCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsurancePreRequest(ByVal incSlno As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetQueryData(ByVal incSlno As String, ByVal type As String, ByVal queryType As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCheckList(ByVal moduleName As String, ByVal slNo As String, ByVal sort As String, ByVal active As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCheckListResubmission(ByVal moduleName As String, ByVal slNo As String, ByVal checkNo As String, ByVal sort As String, ByVal active As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceDetailsForCheckList(ByVal ptNo As String, ByVal insCode As String, ByVal tpaCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPreviousBill(ByVal ptNo As String, ByVal type As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal billNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBillDetailsIndmodePrint(ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ipNo As String, ByVal billNo As String,
                                                   ByVal billType As String, ByVal disMode As String, ByVal dis As String, ByVal mode As String, ByVal status As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
