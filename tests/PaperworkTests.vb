''' <summary>
''' Tests the print-preview page's paperwork modes: the enclosure checklist (Mode=CLPrint), the
''' patient's previous bills (Page=PrevBill) and the reimbursement requisition (Page=ReI). Each
''' instance gets an 8-character id that serves as patient number, bill-number prefix and checklist
''' module, which keeps its rows apart from other tests in the shared database. The constructor
''' loads the patient, one IP and one OP bill, and three checklist items. Tests then add checklist
''' or requisition rows that point to items through Item's subquery, open the page through Open, and
''' check the HTML.
''' </summary>
<Collection("site")>
Public Class PaperworkTests
    Private ReadOnly _site As SiteFixture
    ''' <summary>
    ''' xUnit creates a new instance for every test, so each test gets a fresh id and its own rows.
    ''' </summary>
    Private ReadOnly _id As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>Each test has a patient of its own with an IP bill and an OP bill, and the checklist items of its own module.</summary>
    Public Sub New(ByVal site As SiteFixture)
        _site = site
        ' The shared master rows use OR IGNORE, but patient, bills and items use plain INSERT
        ' because their keys contain _id. Both bill dates fall in March 2030, inside the
        ' 01/03–31/03 range the tests ask for.
        _site.Execute($"INSERT OR IGNORE INTO TPA VALUES ('WT', 'alpha tpa', NULL, NULL);
                        INSERT OR IGNORE INTO INSURANCE VALUES ('WI', 'beta insurance', NULL, NULL);
                        INSERT OR IGNORE INTO CUSTOMER VALUES ('WC', 'gamma corp');
                        INSERT OR IGNORE INTO DOCTOR VALUES ('WD', 'dr house');
                        INSERT INTO PATIENT (PT_NO, PTC_PTNAME) VALUES ('{_id}', 'john smith');
                        INSERT INTO BILL (OP_NO, HO_CODE, PT_NO, MODULE, OPD_DATE, DOC_CODE, CUC_CODE, INC_CODE, OPN_GROSS, OPN_DISCOUNT, CREDIT, RPN_PTPAYABLE, DUE_AMOUNT, RECEIVE)
                        VALUES ('{_id}-IP', 'H1', '{_id}', 'IP', '2030-03-20', 'WD', 'WC', 'WI', 1234.5, 34.5, 1000, 200, 900, 100),
                               ('{_id}-OP', 'H1', '{_id}', 'OP', '2030-03-25', 'WD', 'WC', 'WI', 300, 0, 250, 50, 0, 250);
                        INSERT INTO INS_CHECKLISTITEM (MODULE, INSCL_ITEMNAME) VALUES ('{_id}', 'Claim form'), ('{_id}', 'Discharge summary'), ('{_id}', 'Lab reports');")
    End Sub

    Private Function Open(ByVal query As String) As String
        ' A new Browser signs in again as the default user on every call, so no session carries
        ' over between pages.
        Return New Browser(_site).SignInAndOpen("/Insurance/InsPrintPreview.aspx?" & query)
    End Function

    Private Function Item(ByVal name As String) As String
        ' Returns the SQL text of a scalar subquery rather than a number, so tests need not know
        ' the serial numbers the database assigns. It expects item names to be unique within the
        ' module.
        Return $"(SELECT INSCL_SLNO FROM INS_CHECKLISTITEM WHERE MODULE = '{_id}' AND INSCL_ITEMNAME = '{name}')"
    End Function

    <Fact>
    Public Sub ChecklistShowsTheClaimThenEachItemWithYesOrNoAndItsRemark()
        ' The third value is NULL for the first submission and '2' for a resubmission. The fifth
        ' is 1 or 0, shown as Yes or No, and the last is the remark.
        _site.Execute($"INSERT INTO INS_CHECKLIST VALUES ('{_id}', '{_id}-IP', NULL, {Item("Claim form")}, 1, 'signed'),
                                                       ('{_id}', '{_id}-IP', NULL, {Item("Discharge summary")}, 0, NULL),
                                                       ('{_id}', '{_id}-IP', '2', {Item("Lab reports")}, 1, 'resent');")
        ' details decodes to "{_id}-IP&OP?1200?1000": %26 is "&" and %3F is "?". Its fields appear
        ' as bill number, amount and credit amount. checkno=True lists only first-submission rows,
        ' so "Lab reports", saved under '2', is left out.
        Dim page = Open($"Mode=CLPrint&Module={_id}&SlNo={_id}-IP&Ptno={_id}&InsCode=WI&TPCode=WT&details={_id}-IP%26OP%3F1200%3F1000&checkno=True")
        For Each shown In {"<b>CHECKLIST FOR ENCLOSURES</b>", "Patient Name  </td><td style='width:20%'>:&nbsp;<b> john smith</b>", $"Patient ID </td><td style='width:50%'>:&nbsp;<b>{_id}</b>",
                           $"Bill #  </td><td style='width:20%'>:&nbsp;<b> {_id}-IP&amp;OP</b>", "Amount  </td><td style='width:20%'>:&nbsp;<b> 1200</b>",
                           "Credit Amount </td><td style='width:15%'>:&nbsp;<b> 1000</b>", ":<b> beta insurance</b>", "<td style='width:20%'>TPA Name </td><td style='width:35%'>:&nbsp; <b> alpha tpa</b>", "Printed by : Administrator"}
            Assert.Contains(shown, page)
        Next
        ' A remark is rendered with a leading space inside a rmksDiv in the cell after Yes/No.
        Assert.Matches(">Claim form</label></span></div>\s*</td>\s*<td>Yes</td>\s*<td[^>]*>\s*<div class='rmksDiv'[^>]*> signed</div>", page)
        ' A NULL remark leaves the remark cell empty.
        Assert.Matches(">Discharge summary</label></span></div>\s*</td>\s*<td>No</td>\s*<td[^>]*>\s*</td>", page)
        Assert.DoesNotContain("Lab reports", page)
    End Sub

    <Fact>
    Public Sub ChecklistOfAResubmissionShowsItsOwnList()
        _site.Execute($"INSERT INTO INS_CHECKLIST VALUES ('{_id}', '{_id}-IP', NULL, {Item("Claim form")}, 1, NULL),
                                                       ('{_id}', '{_id}-IP', '2', {Item("Lab reports")}, 0, 'to follow');")
        ' checkno=2 lists only rows saved under '2'. No rows are saved under 3, so checkno=3 gives
        ' "No Checklists found".
        Dim page = Open($"Mode=CLPrint&Module={_id}&SlNo={_id}-IP&Ptno={_id}&InsCode=WI&TPCode=WT&details={_id}-IP%3F1200%3F1000&checkno=2")
        Assert.Matches(">Lab reports</label></span></div>\s*</td>\s*<td>No</td>\s*<td[^>]*>\s*<div class='rmksDiv'[^>]*> to follow</div>", page)
        Assert.DoesNotContain("Claim form", page)
        Assert.Contains("No Checklists found", Open($"Mode=CLPrint&Module={_id}&SlNo={_id}-IP&Ptno={_id}&InsCode=WI&TPCode=WT&details=x%3F1%3F1&checkno=3"))
    End Sub

    <Fact>
    Public Sub PreviousBillsShowThePatientsBillsInRangeToTheHospitalsDecimals()
        ' Dates are day/month/year. An empty Type lists bills from every module.
        Dim page = Open($"Page=PrevBill&FDate=01/03/2030&TDate=31/03/2030&PtNo={_id}&Type=")
        Assert.Contains("Previous Bill from  01/03/2030 To 31/03/2030", page)
        ' With HospitalDecimal at 2, 1234.5 appears as "1,234.50". Names are title-cased and
        ' module IP appears as "Ip".
        Assert.Matches($"<td>1</td>\s*<td>{_id}</td>\s*<td>John Smith</td>\s*<td>Ip</td>\s*<td>{_id}-IP</td>\s*<td>20/03/2030</td>\s*<td>Dr House</td>\s*<td>Gamma Corp</td>" &
                       "\s*<td>Beta Insurance</td>\s*<td[^>]*>1,234.50</td>\s*<td[^>]*>34.50</td>\s*<td[^>]*>1,000.00</td>\s*<td[^>]*>200.00</td>\s*<td[^>]*>900.00</td>\s*<td[^>]*>100.00</td>", page)
        Assert.Contains($"<td>{_id}-OP</td>", page)
        Dim inPatientOnly = Open($"Page=PrevBill&FDate=01/03/2030&TDate=31/03/2030&PtNo={_id}&Type=IP")
        Assert.DoesNotContain($"<td>{_id}-OP</td>", inPatientOnly)
        ' An April range matches neither March bill.
        Assert.Contains("No Data Found.", Open($"Page=PrevBill&FDate=01/04/2030&TDate=30/04/2030&PtNo={_id}&Type="))
        ' The HOSPITAL row is shared by the whole collection, so Finally puts it back to 2 for the
        ' other tests that expect two decimals.
        _site.Execute("UPDATE HOSPITAL SET HospitalDecimal = 3;")
        Try
            Assert.Contains(">1,234.500</td>", Open($"Page=PrevBill&FDate=01/03/2030&TDate=31/03/2030&PtNo={_id}&Type=IP"))
        Finally
            _site.Execute("UPDATE HOSPITAL SET HospitalDecimal = 2;")
        End Try
    End Sub

    <Fact>
    Public Sub ReimbursementRequisitionShowsTheBillTheRequisitionAndItsItems()
        ' The stored dates are expected as dd/MM/yyyy on the page. The items are found through
        ' Item's subquery.
        _site.Execute($"INSERT INTO INS_REQUISITION VALUES ('RI{_id}', '{_id}-IP', '2030-03-28', '2030-03-29', '2030-04-05', 'ADMIN');
                        INSERT INTO INS_REQUISITIONITEM VALUES ('RI{_id}', {Item("Discharge summary")}), ('RI{_id}', {Item("Lab reports")});")
        Dim page = Open($"Page=ReI&ptno={_id}&billno={_id}-IP&billtype=IP&dis=&dismode=&frmdate=01/03/2030&todte=31/03/2030&recdte=&duedte=")
        For Each shown In {"<strong>General Hospital</strong><br />1 Main Street<br/> Central District<br/>Phone : 555-0100", "Reimbursement Requisition",
                           $"Patient ID : {_id}", "Patient Name : john smith", "Bill Date : 20/03/2030", "Doctor : Dr House", "Customer : Gamma Corp",
                           "Requisition Date : 28/03/2030", "Received Date : 29/03/2030", "Due Date : 05/04/2030", "Printed by Administrator"}
            Assert.Contains(shown, page)
        Next
        ' Items are numbered from 1 in order and shown title-cased.
        Assert.Matches(">1</td>\s*<td[^>]*>Discharge Summary</td>\s*</tr>\s*<tr>\s*<td[^>]*>2</td>\s*<td[^>]*>Lab Reports</td>", page)
        ' No requisition exists for the OP bill, so the item table is replaced by the not-found
        ' message.
        Assert.Contains("Item Details Not Found.", Open($"Page=ReI&ptno={_id}&billno={_id}-OP&billtype=&dis=&dismode=&frmdate=01/03/2030&todte=31/03/2030&recdte=&duedte="))
    End Sub
End Class
