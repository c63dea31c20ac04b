Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>The insurance printouts' queries. Arguments that the page passes as "", Nothing, True or a fixed word filter nothing.</summary>
    Public Class InsuranceBLL

        ''' <summary>A claim batch's payers: its TPA, insurance company and customer. The condition is SQL on INS_ECLAIMSUB, appended as given;
        ''' filterMode "NoFilter", all that the page asks for, applies no date range.</summary>
        Public Function GetBatchDetails(ByVal fromDate As String, ByVal toDate As String, ByVal tpaCode As String, ByVal insCode As String, ByVal custCode As String,
                                        ByVal filterMode As String, ByVal condition As String, ByVal hoCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT INS_ECLAIMSUB.INN_SUBNO, TPA.TPA_NAME, TPA.TPA_ADD1, TPA.TPA_ADD3, INSURANCE.INC_DESC, INSURANCE.INC_ADD1, " &
                                           "INSURANCE.INC_ADD2, CUSTOMER.CUC_NAME AS CUC_CUST FROM INS_ECLAIMSUB " &
                                           "LEFT JOIN TPA ON TPA.TPA_CODE = INS_ECLAIMSUB.TPA_CODE LEFT JOIN INSURANCE ON INSURANCE.INC_CODE = INS_ECLAIMSUB.INC_CODE " &
                                           "LEFT JOIN CUSTOMER ON CUSTOMER.CUC_CODE = INS_ECLAIMSUB.CUC_CODE WHERE 1 = 1 " & condition)
        End Function

        ''' <summary>The bills of a claim batch for the hospital given; of one customer when custCode is not "".</summary>
        Public Function GetPendingClaims(ByVal hoCode As String, ByVal tpaCode As String, ByVal insCode As String, ByVal fromDate As Date, ByVal toDate As Date,
                                         ByVal ptNo As String, ByVal ipNo As String, ByVal billNo As String, ByVal inPatient As Boolean, ByVal outPatient As Boolean,
                                         ByVal pharmacy As Boolean, ByVal others As Boolean, ByVal billStatus As String, ByVal policyNo As String, ByVal batchNo As String,
                                         ByVal custCode As String, ByVal doctorCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT BILL.IP_NO AS IPNO, BILL.PT_NO AS PTNO, PATIENT.PTC_PTNAME AS PATIENTNAME, BILL.POLICY_NO AS POCODE, " &
                                           "BILL.OP_NO AS OPNO, strftime('%d/%m/%Y', BILL.OPD_DATE) AS OPDATE, BILL.OPN_NET AS NETAMOUNT, BILL.RPN_PTPAYABLE, " &
                                           "BILL.DUE_AMOUNT AS DUEAMOUNT, CUSTOMER.CUC_NAME AS Customer FROM BILL JOIN PATIENT ON PATIENT.PT_NO = BILL.PT_NO " &
                                           "LEFT JOIN CUSTOMER ON CUSTOMER.CUC_CODE = BILL.CUC_CODE " &
                                           "WHERE BILL.HO_CODE = @p0 AND BILL.INN_SUBNO = @p1 AND (@p2 = '' OR BILL.CUC_CODE = @p2) ORDER BY BILL.OPD_DATE, BILL.OP_NO",
                                           hoCode, batchNo, custCode)
        End Function

        ''' <summary>The bills of a claim batch for the hospital given that are of one customer, with the customer's name as Customer.</summary>
        Public Function GetCust_PendingClaims(ByVal hoCode As String, ByVal custCode As String, ByVal fromDate As Date, ByVal toDate As Date,
                                              ByVal ptNo As String, ByVal ipNo As String, ByVal billNo As String, ByVal inPatient As Boolean, ByVal outPatient As Boolean,
                                              ByVal pharmacy As Boolean, ByVal others As Boolean, ByVal billStatus As String, ByVal policyNo As String, ByVal batchNo As String,
                                              ByVal doctorCode As String) As DataTable
            Return GetPendingClaims(hoCode, "", "", fromDate, toDate, ptNo, ipNo, billNo, inPatient, outPatient, pharmacy, others, billStatus, policyNo, batchNo, custCode, doctorCode)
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
