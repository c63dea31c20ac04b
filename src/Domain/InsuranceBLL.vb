Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>The insurance printouts' queries. Arguments that the page passes as "", Nothing, True or a fixed word filter nothing.</summary>
    Public Class InsuranceBLL

        ''' <summary>A claim batch's payers: its TPA, insurance company and customer. The condition is SQL on INS_ECLAIMSUB, appended as given;
        ''' filterMode "NoFilter", all that the page asks for, applies no date range.</summary>
        Public Function GetBatchDetails(ByVal fromDate As String, ByVal toDate As String, ByVal tpaCode As String, ByVal insCode As String, ByVal custCode As String,
                                        ByVal filterMode As String, ByVal condition As String, ByVal hoCode As String) As DataTable
            ' No value is bound. The condition is pasted after WHERE 1 = 1, so it must start with
            ' AND, or be empty to list every batch, and the other arguments are ignored. The LEFT
            ' JOINs keep a batch whose TPA, insurance or customer code has no row, with those
            ' names NULL.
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
            ' Hospital and batch must match exactly. The single @p2 serves both tests, so "" keeps
            ' every customer, while Nothing becomes NULL and returns no rows. NETAMOUNT is gross
            ' less discount, e.g. 500 - 50 = 450. Rows sort on the stored OPD_DATE, not the
            ' dd/mm/yyyy text, which would order by day of month first. The inner JOIN drops bills
            ' whose patient row is missing.
            Return DataAccess.GetDataTable("SELECT BILL.IP_NO AS IPNO, BILL.PT_NO AS PTNO, PATIENT.PTC_PTNAME AS PATIENTNAME, BILL.POLICY_NO AS POCODE, " &
                                           "BILL.OP_NO AS OPNO, strftime('%d/%m/%Y', BILL.OPD_DATE) AS OPDATE, BILL.OPN_GROSS - BILL.OPN_DISCOUNT AS NETAMOUNT, BILL.RPN_PTPAYABLE, " &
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
            ' The argument order differs: custCode is second here but sixteenth in
            ' GetPendingClaims. The empty TPA and insurance codes change nothing, as that query
            ' does not read them.
            Return GetPendingClaims(hoCode, "", "", fromDate, toDate, ptNo, ipNo, billNo, inPatient, outPatient, pharmacy, others, billStatus, policyNo, batchNo, custCode, doctorCode)
        End Function

        ''' <summary>The pre-approval requests made in the range, of the status, insurance company and TPA given.</summary>
        Public Function GetPreapprovalRequestList(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal insCode As String, ByVal tpaCode As String,
                                                  ByVal ptNo As String) As DataTable
            ' A Nothing status, insurance or TPA is turned into "" first, so it lifts the filter
            ' just as "", All and ALL do. ptNo is passed but bound to no parameter. BETWEEN
            ' includes both bounds, which are yyyy-MM-dd text from SqlDate. So a date stored with
            ' a time on the last day, as '2030-05-31 10:00', sorts past '2030-05-31' and is left
            ' out. exstatus reads Extended only when PRE_EXTENDED is 1.
            Return DataAccess.GetDataTable("SELECT CASE WHEN PRE.PRE_EXTENDED = 1 THEN 'Extended' ELSE '' END AS exstatus, PRE.PT_NO AS patientno, " &
                                           "PATIENT.PTC_PTNAME AS patientname, TPA.TPA_NAME AS tpa, INSURANCE.INC_DESC AS insurance, PRE.PRE_POLICYNAME AS PolicyName, " &
                                           "PRE.PRE_POLICYNO AS PolicyNo, strftime('%d/%m/%Y', PRE.PRE_DATE) AS ReqDate, PRE.PRE_AMOUNT AS PreReqAmt, PRE.PRE_STATUS AS status " &
                                           "FROM INS_PREAPPROVAL PRE JOIN PATIENT ON PATIENT.PT_NO = PRE.PT_NO LEFT JOIN TPA ON TPA.TPA_CODE = PRE.TPA_CODE " &
                                           "LEFT JOIN INSURANCE ON INSURANCE.INC_CODE = PRE.INC_CODE WHERE PRE.PRE_DATE BETWEEN @p0 AND @p1 " &
                                           "AND (@p2 IN ('', 'All', 'ALL') OR PRE.PRE_STATUS = @p2) AND (@p3 IN ('', 'All', 'ALL') OR PRE.INC_CODE = @p3) " &
                                           "AND (@p4 IN ('', 'All', 'ALL') OR PRE.TPA_CODE = @p4) ORDER BY PRE.PRE_DATE, PRE.PRE_SLNO",
                                           SqlDate(fromDate), SqlDate(toDate), If(status, ""), If(insCode, ""), If(tpaCode, ""))
        End Function

        ''' <summary>The procedure requests made in the range, of the TPA, insurance company and patient given.</summary>
        Public Function GetProcedureRequests(ByVal fromDate As Date, ByVal toDate As Date, ByVal status As String, ByVal mode As String, ByVal tpaCode As String,
                                             ByVal insCode As String, ByVal ptNo As String, ByVal doctorCode As String, ByVal encounterType As String) As DataTable
            ' Only TPA, insurance and patient filter; status, mode, doctorCode and encounterType
            ' are not used. All and ALL lift the TPA and insurance filters but not the patient
            ' one, which only "" or Nothing lifts.
            Return DataAccess.GetDataTable("SELECT REQ.INC_SLNO, REQ.INS_POLICYNO, REQ.PT_NO AS PatientNo, PATIENT.PTC_PTNAME, TPA.TPA_NAME, INSURANCE.INC_DESC, " &
                                           "strftime('%d/%m/%Y', REQ.INS_DATE) AS INS_DATE, REQ.INC_CLOSE FROM INS_PROCREQUEST REQ JOIN PATIENT ON PATIENT.PT_NO = REQ.PT_NO " &
                                           "LEFT JOIN TPA ON TPA.TPA_CODE = REQ.TPA_CODE LEFT JOIN INSURANCE ON INSURANCE.INC_CODE = REQ.INC_CODE " &
                                           "WHERE REQ.INS_DATE BETWEEN @p0 AND @p1 AND (@p2 IN ('', 'All', 'ALL') OR REQ.TPA_CODE = @p2) " &
                                           "AND (@p3 IN ('', 'All', 'ALL') OR REQ.INC_CODE = @p3) AND (@p4 = '' OR REQ.PT_NO = @p4) ORDER BY REQ.INS_DATE, REQ.INC_SLNO",
                                           SqlDate(fromDate), SqlDate(toDate), If(tpaCode, ""), If(insCode, ""), If(ptNo, ""))
        End Function

        ''' <summary>A procedure request's lines whose approval mark (Y, N or R) is the status given, with the mark in words as Status.</summary>
        Public Function GetProcedureDetails_pro(ByVal incSlno As String, ByVal status As String, ByVal withCodes As String) As DataTable
            ' Nothing, "" or any casing of All becomes Y,N,R, the three marks the Status column
            ' names. Anything else passes through, e.g. "Y" keeps only approved lines. A line with
            ' a NULL mark fails the list test in ProcedureLines and is never shown, though its
            ' Status would read Pending. withCodes is not used.
            Return ProcedureLines(incSlno, If(status Is Nothing OrElse status = "" OrElse status.ToUpper() = "ALL", "Y,N,R", status))
        End Function

        ''' <summary>A procedure request's lines whose approval mark is one of the comma-separated marks given.</summary>
        Public Function GetProcedureDetails(ByVal incSlno As String, ByVal marks As String, ByVal withCodes As String) As DataTable
            ' The marks pass unchanged, so Nothing binds as NULL, the comma test yields NULL and
            ' no line is returned. withCodes is not used.
            Return ProcedureLines(incSlno, marks)
        End Function

        Private Function ProcedureLines(ByVal incSlno As String, ByVal marks As String) As DataTable
            ' Both the list and the mark are wrapped in commas before instr, so only whole marks
            ' match: with Y,N the text is ,Y,N, and mark N becomes ,N, which is found at position
            ' 4. Spaces are kept, so the list Y, N never matches the mark N. Any mark other than Y
            ' or R, N included, reads Pending.
            Return DataAccess.GetDataTable("SELECT CPT_CODE, PDC_ALIAS, PDC_DESC, PRN_QTY, SCN_OPRATE, SCN_DISCOUNTPER, NetAmnt, INS_MARK, " &
                                           "CASE INS_MARK WHEN 'Y' THEN 'Approved' WHEN 'R' THEN 'Rejected' ELSE 'Pending' END AS Status, INS_APPROVALCODE, " &
                                           "INS_APPROVALCODE AS approvalcode, strftime('%d/%m/%Y', INS_APPDATE) AS INS_APPDATE, REMARKS AS remarks FROM INS_PROCDETAIL " &
                                           "WHERE INC_SLNO = @p0 AND instr(',' || @p1 || ',', ',' || INS_MARK || ',') > 0 ORDER BY PRN_SLNO", incSlno, marks)
        End Function

        ''' <summary>A procedure request, of the visit and doctor given when they are not "", with its diagnoses.</summary>
        Public Function GetEauthDetails(ByVal visitSlno As String, ByVal incSlno As String, ByVal doCode As String) As InsEauthDetails
            ' The DTO's properties default to "". A request that matches nothing still yields an
            ' object of empty strings, and its diagnoses are loaded all the same.
            Dim details As New InsEauthDetails
            ' Visit and doctor narrow the match only when given; Nothing is turned into "" and so
            ' also lifts the filter. The inner JOIN drops a request whose patient row is missing.
            Dim request = DataAccess.GetDataTable("SELECT REQ.PT_NO, PATIENT.PTC_PTNAME, REQ.MEMBER_ID, REQ.EMIRATES_ID, REQ.ID_PAYER, " &
                                                  "strftime('%d/%m/%Y', REQ.INS_DATE) AS ReqDate, REQ.COMMENTS, REQ.ENCOUNTER_TYPE FROM INS_PROCREQUEST REQ " &
                                                  "JOIN PATIENT ON PATIENT.PT_NO = REQ.PT_NO WHERE REQ.INC_SLNO = @p0 AND (@p1 = '' OR REQ.VISIT_SLNO = @p1) " &
                                                  "AND (@p2 = '' OR REQ.DO_CODE = @p2)", incSlno, If(visitSlno, ""), If(doCode, ""))
            ' Only the first row is read. With no ORDER BY, which row that is among several
            ' matches is not fixed.
            If request.Rows.Count > 0 Then
                Dim row = request.Rows(0)
                ' ToString on a DBNull gives "", so NULL columns end up as empty strings, the same
                ' as the defaults.
                details.Ptno = row("PT_NO").ToString() : details.PatientName = row("PTC_PTNAME").ToString()
                details.MemberID = row("MEMBER_ID").ToString() : details.EmiratesID = row("EMIRATES_ID").ToString()
                details.IDPayer = row("ID_PAYER").ToString() : details.ReqDate = row("ReqDate").ToString()
                details.Comments = row("COMMENTS").ToString() : details.EncounterType = row("ENCOUNTER_TYPE").ToString()
            End If
            ' Diagnoses are keyed by the request alone, not by visit or doctor, so they come back
            ' even when the header query matched nothing. They are listed in row-id order, not by
            ' level or code.
            details.dtDiagnosis = DataAccess.GetDataTable("SELECT LevelType, ICD_CODE, icc_desc FROM INS_DIAGNOSIS WHERE INC_SLNO = @p0 ORDER BY rowid", incSlno)
            Return details
        End Function

        ''' <summary>The insurance company and TPA of a procedure request.</summary>
        Public Function GetInsuranceDetailsByProcedureId(ByVal incSlno As String, ByVal insCode As String, ByVal tpaCode As String) As DataTable
            ' insCode and tpaCode are not used; both names come from the request's own codes. An
            ' unknown incSlno gives no rows. A known one whose codes match nothing gives one row
            ' with NULL names.
            Return DataAccess.GetDataTable("SELECT INSURANCE.INC_DESC, TPA.TPA_NAME FROM INS_PROCREQUEST REQ LEFT JOIN INSURANCE ON INSURANCE.INC_CODE = REQ.INC_CODE " &
                                           "LEFT JOIN TPA ON TPA.TPA_CODE = REQ.TPA_CODE WHERE REQ.INC_SLNO = @p0", incSlno)
        End Function

        ''' <summary>A pre-approval request's patient, insurance company and TPA.</summary>
        Public Function GetInsurancePreRequest(ByVal preSlno As String) As DataTable
            ' The inner JOIN drops a request whose patient is missing. Insurance and TPA are LEFT
            ' JOINed and come back NULL when unknown.
            Return DataAccess.GetDataTable("SELECT PRE.PT_NO AS PatientNo, PATIENT.PTC_PTNAME AS PatientName, INSURANCE.INC_DESC AS INSDESC, TPA.TPA_NAME AS TPAName " &
                                           "FROM INS_PREAPPROVAL PRE JOIN PATIENT ON PATIENT.PT_NO = PRE.PT_NO LEFT JOIN TPA ON TPA.TPA_CODE = PRE.TPA_CODE " &
                                           "LEFT JOIN INSURANCE ON INSURANCE.INC_CODE = PRE.INC_CODE WHERE PRE.PRE_SLNO = @p0", preSlno)
        End Function

        ''' <summary>The queries on a request of the type given, internal (I) or external (E), in the order they were made.</summary>
        Public Function GetQueryData(ByVal incSlno As String, ByVal type As String, ByVal queryType As String) As DataTable
            ' type filters on REQ_TYPE and queryType on IQC_QUERYTYPE, and "" or Nothing lifts
            ' each. QDATE gives the day, so '2030-05-10 09:15:00' becomes 10/05/2030. Rows sort on
            ' the full QDATETIME, with IQC_SLNO breaking ties. A query by an unknown user keeps
            ' its row with a NULL USC_NAME.
            Return DataAccess.GetDataTable("SELECT strftime('%d/%m/%Y', Q.QDATETIME) AS QDATE, Q.QDATETIME, Q.TYPE, Q.QUERY, USERS.UserName AS USC_NAME, " &
                                           "Q.IQC_QUERYTYPE, Q.IQC_QUERYASKTO FROM INS_QUERY Q LEFT JOIN USERS ON USERS.UserCode = Q.USER_CODE " &
                                           "WHERE Q.INC_SLNO = @p0 AND (@p1 = '' OR Q.REQ_TYPE = @p1) AND (@p2 = '' OR Q.IQC_QUERYTYPE = @p2) ORDER BY Q.QDATETIME, Q.IQC_SLNO",
                                           incSlno, If(type, ""), If(queryType, ""))
        End Function

        ''' <summary>A claim record's checklist: each item of the module with whether it is enclosed ("true" or "false") and its remark.</summary>
        Public Function GetCheckList(ByVal moduleName As String, ByVal slNo As String, ByVal sort As String, ByVal active As String) As DataTable
            ' sort and active are not used. Passing Nothing as the check number selects the rows
            ' whose CHECKNO is NULL.
            Return CheckList(moduleName, slNo, Nothing)
        End Function

        ''' <summary>The checklist of a claim record's resubmission of the number given.</summary>
        Public Function GetCheckListResubmission(ByVal moduleName As String, ByVal slNo As String, ByVal checkNo As String, ByVal sort As String, ByVal active As String) As DataTable
            Return CheckList(moduleName, slNo, checkNo)
        End Function

        Private Function CheckList(ByVal moduleName As String, ByVal slNo As String, ByVal checkNo As String) As DataTable
            ' Unlike =, IS treats NULL as equal to NULL. So Nothing, bound as DBNull, finds the
            ' rows with no CHECKNO, and a value finds the rows equal to it. "" is not NULL and
            ' matches only an empty CHECKNO. Status is the text true when ENCLOSED is 1 and false
            ' for any other value, NULL included.
            Return DataAccess.GetDataTable("SELECT ITEM.INSCL_ITEMNAME, CASE WHEN CL.ENCLOSED = 1 THEN 'true' ELSE 'false' END AS Status, CL.REMARK AS remark " &
                                           "FROM INS_CHECKLIST CL JOIN INS_CHECKLISTITEM ITEM ON ITEM.INSCL_SLNO = CL.INSCL_SLNO " &
                                           "WHERE CL.MODULE = @p0 AND CL.SLNO = @p1 AND CL.CHECKNO IS @p2 ORDER BY ITEM.INSCL_SLNO", moduleName, slNo, checkNo)
        End Function

        ''' <summary>The names of a patient, an insurance company and a TPA.</summary>
        Public Function GetInsuranceDetailsForCheckList(ByVal ptNo As String, ByVal insCode As String, ByVal tpaCode As String) As DataTable
            ' Three scalar subqueries with no FROM always give exactly one row. Each name is NULL
            ' when its code matches nothing.
            Return DataAccess.GetDataTable("SELECT (SELECT PTC_PTNAME FROM PATIENT WHERE PT_NO = @p0) AS pname, (SELECT INC_DESC FROM INSURANCE WHERE INC_CODE = @p1) AS iname, " &
                                           "(SELECT TPA_NAME FROM TPA WHERE TPA_CODE = @p2) AS tname", ptNo, insCode, tpaCode)
        End Function

        ''' <summary>A patient's bills in the range, of the module given ("" or "All" for every module).</summary>
        Public Function GetPreviousBill(ByVal ptNo As String, ByVal type As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal billNo As String) As DataTable
            ' billNo is not used, and the patient is required: Nothing becomes NULL and returns no
            ' bills. A type of "", Nothing, All or ALL keeps every module.
            Return DataAccess.GetDataTable("SELECT BILL.PT_NO, PATIENT.PTC_PTNAME, BILL.MODULE AS MODULES, BILL.OP_NO, BILL.OPD_DATE, DOCTOR.DOC_NAME, CUSTOMER.CUC_NAME, " &
                                           "INSURANCE.INC_DESC, BILL.OPN_GROSS, BILL.OPN_DISCOUNT, BILL.CREDIT, BILL.RPN_PTPAYABLE, BILL.DUE_AMOUNT AS DUEAMT, BILL.RECEIVE " &
                                           "FROM BILL JOIN PATIENT ON PATIENT.PT_NO = BILL.PT_NO LEFT JOIN DOCTOR ON DOCTOR.DOC_CODE = BILL.DOC_CODE " &
                                           "LEFT JOIN CUSTOMER ON CUSTOMER.CUC_CODE = BILL.CUC_CODE LEFT JOIN INSURANCE ON INSURANCE.INC_CODE = BILL.INC_CODE " &
                                           "WHERE BILL.PT_NO = @p0 AND (@p1 IN ('', 'All', 'ALL') OR BILL.MODULE = @p1) AND BILL.OPD_DATE BETWEEN @p2 AND @p3 " &
                                           "ORDER BY BILL.OPD_DATE, BILL.OP_NO", ptNo, If(type, ""), SqlDate(fromDate), SqlDate(toDate))
        End Function

        ''' <summary>The reimbursement requisitions of the bills in the range, of the patient, bill and module given, a row for each item asked for.</summary>
        Public Function GetBillDetailsIndmodePrint(ByVal fromDate As Date, ByVal toDate As Date, ByVal ptNo As String, ByVal ipNo As String, ByVal billNo As String,
                                                   ByVal billType As String, ByVal disMode As String, ByVal dis As String, ByVal mode As String, ByVal status As String) As DataTable
            ' The join to INS_REQUISITIONITEM gives one row per item, so a requisition of three
            ' items yields three rows repeating the bill columns. The inner joins drop
            ' requisitions with no items or whose user or patient is missing. ipNo, disMode, dis,
            ' mode and status are not used, and billType filters on MODULE.
            Return DataAccess.GetDataTable("SELECT BILL.PT_NO AS pt_no, PATIENT.PTC_PTNAME AS ptc_ptname, BILL.OPD_DATE AS billdate, BILL.OP_NO AS billno, " &
                                           "DOCTOR.DOC_NAME AS doc_name, CUSTOMER.CUC_NAME AS cuc_name, REQ.RI_NO AS ri_no, strftime('%d/%m/%Y', REQ.RID_DATE) AS rid_date, " &
                                           "strftime('%d/%m/%Y', REQ.RID_RECVDDATE) AS RID_RECVDDATE, strftime('%d/%m/%Y', REQ.RID_DUEDATE) AS RID_DUEDATE, " &
                                           "USERS.UserName AS USC_NAME, ITEM.INSCL_ITEMNAME FROM INS_REQUISITION REQ JOIN BILL ON BILL.OP_NO = REQ.OP_NO " &
                                           "JOIN PATIENT ON PATIENT.PT_NO = BILL.PT_NO JOIN USERS ON USERS.UserCode = REQ.USER_CODE " &
                                           "LEFT JOIN DOCTOR ON DOCTOR.DOC_CODE = BILL.DOC_CODE LEFT JOIN CUSTOMER ON CUSTOMER.CUC_CODE = BILL.CUC_CODE " &
                                           "JOIN INS_REQUISITIONITEM RI ON RI.RI_NO = REQ.RI_NO JOIN INS_CHECKLISTITEM ITEM ON ITEM.INSCL_SLNO = RI.INSCL_SLNO " &
                                           "WHERE BILL.OPD_DATE BETWEEN @p0 AND @p1 AND (@p2 = '' OR BILL.PT_NO = @p2) AND (@p3 = '' OR BILL.OP_NO = @p3) " &
                                           "AND (@p4 IN ('', 'All', 'ALL') OR BILL.MODULE = @p4) ORDER BY REQ.RI_NO, ITEM.INSCL_SLNO",
                                           SqlDate(fromDate), SqlDate(toDate), If(ptNo, ""), If(billNo, ""), If(billType, ""))
        End Function

        ''' <summary>
        ''' Keeps only the date, so 31 May 2030 18:00 becomes 2030-05-31. The invariant culture
        ''' keeps that form whatever the server's culture, and the queries compare these strings
        ''' with the stored dates.
        ''' </summary>
        Private Shared Function SqlDate(ByVal value As Date) As String
            Return value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
