Imports System.Globalization

''' <summary>
''' Joins the xunit collection named site, so these tests share one SiteFixture and its database and
''' do not run in parallel with each other.
''' </summary>
<Collection("site")>
Public Class AuthorizationTests
    Private ReadOnly _site As SiteFixture
    ''' <summary>
    ''' xunit builds a new instance per test, so each test gets its own TPA code. The lists it
    ''' opens, filtered by that code, skip rows that other tests left in the shared database.
    ''' </summary>
    Private ReadOnly _tpa As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Formatted like the stored dates, so a request dated with it falls on the day the page uses
    ''' when no date is given.
    ''' </summary>
    Private Shared ReadOnly Today As String = Date.Today.ToString("yyyy-MM-dd")

    ''' <summary>Each test has a TPA of its own, by which the lists it opens are filtered.</summary>
    Public Sub New(ByVal site As SiteFixture)
        _site = site
        ' The constructor runs before every test. The shared insurance and patients therefore use
        ' INSERT OR IGNORE, while the TPA, new each time, can be a plain insert.
        _site.Execute($"INSERT INTO TPA VALUES ('{_tpa}', 'alpha tpa', NULL, NULL);
                        INSERT OR IGNORE INTO INSURANCE VALUES ('AI', 'beta insurance', NULL, NULL);
                        INSERT OR IGNORE INTO PATIENT (PT_NO, PTC_PTNAME) VALUES ('AP1', 'john smith'), ('AP2', 'jane doe');")
    End Sub

    ''' <summary>A procedure request of John Smith's on the date given, in the state given, with a line for each mark.</summary>
    Private Function ProcedureRequest(ByVal close As String, ByVal marks As String, Optional ByVal day As String = "2030-05-10") As String
        Dim incSlno = _tpa & "-" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The values fill the columns by position. The printout test reads M-1, 784-1, AUTH-9,
        ' Outpatient and urgent back, and opens the request with visit V1 and doctor D1.
        _site.Execute($"INSERT INTO INS_PROCREQUEST VALUES ('{incSlno}', 'AP1', 'POL1', '{_tpa}', 'AI', 'V1', 'D1', 'M-1', '784-1', 'AUTH-9', 'Outpatient', 'urgent', '{day}', '{close}');")
        ' Empty entries are dropped, so "" adds no lines. Each mark gives one line named after it:
        ' Y gives code CY, description procedure Y and approval code AP-Y.
        For Each mark In marks.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            ' The net of 180 is 2 at 100 less 10 percent: 200 - 20.
            _site.Execute($"INSERT INTO INS_PROCDETAIL (INC_SLNO, CPT_CODE, PDC_ALIAS, PDC_DESC, PRN_QTY, SCN_OPRATE, SCN_DISCOUNTPER, NetAmnt, INS_MARK, INS_APPROVALCODE, INS_APPDATE, REMARKS)
                            VALUES ('{incSlno}', 'C{mark}', 'A{mark}', 'procedure {mark}', 2, 100, 10, 180, '{mark}', 'AP-{mark}', '2030-05-12', 'remark {mark}');")
        Next
        Return incSlno
    End Function

    Private Function ProcedureList(ByVal query As String) As String
        ' The TPA filter is fixed to this test's code, with insurance and patient left empty; the
        ' query string adds dates and status.
        Return New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?Page=P&TPA={_tpa}&Insurance=&ptno=&{query}")
    End Function

    <Fact>
    Public Sub PreApprovalListShowsTheRequestsInRangeAndTintsExtendedOnes()
        ' Two requests fall in May, the first with the extended flag set. The third, on 1 June,
        ' lies outside the range asked for.
        _site.Execute($"INSERT INTO INS_PREAPPROVAL VALUES ('{_tpa}1', 'AP1', '{_tpa}', 'AI', 'Gold', 'POL1', '2030-05-10', 1500, 'Pending', 1),
                                                        ('{_tpa}2', 'AP2', '{_tpa}', 'AI', 'Silver', 'POL2', '2030-05-11', 250.5, 'Approved', 0),
                                                        ('{_tpa}3', 'AP2', '{_tpa}', 'AI', 'Silver', 'POL3', '2030-06-01', 99, 'Approved', 0);")
        ' Dates go in as dd/MM/yyyy, and the heading shows them as dd/MMM/yyyy. An empty Status
        ' lifts the status filter.
        Dim page = New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?Page=PA&Fdate=01/05/2030&Tdate=31/05/2030&Status=&InsCmpny=AI&tpa={_tpa}")
        Assert.Contains("Pre Approval Request Lists from  01/May/2030 To 31/May/2030", page)
        Assert.Contains("Printed by : Administrator", page)
        Assert.Matches("<tr style='background-color:lightyellow;'>\s*<td>1</td>\s*<td>AP1</td>\s*<td>john smith</td>", page)
        ' The six skipped cells are name, TPA, insurance, policy name, policy number and date.
        ' 250.5 prints with two decimals.
        Assert.Matches("<tr>\s*<td>2</td>\s*<td>AP2</td>(\s*<td>[^<]*</td>){6}\s*<td style='[^']*' >250.50</td>\s*<td>Approved</td>", page)
        Assert.DoesNotContain("POL3", page)
    End Sub

    <Fact>
    Public Sub EmptyListsSayThereIsNothingToShow()
        ' Status All and an empty insurance lift those filters, and this test's TPA has no
        ' requests, so each list shows its empty message.
        Assert.Contains("No Pre Approval Request To Display.", New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?Page=PA&Fdate=01/05/2030&Tdate=31/05/2030&Status=All&InsCmpny=&tpa={_tpa}"))
        Assert.Contains("No procedure Requests", ProcedureList("FDate=01/05/2030&TDate=31/05/2030&Status="))
    End Sub

    <Fact>
    Public Sub ProcedureRequestListShowsEachRequestWithItsStateAndLines()
        ' A request in state S with one approved and one pending line, which the list reads as
        ' Partialy Approved.
        ProcedureRequest("S", "Y,N")
        Dim page = ProcedureList("FDate=01/05/2030&TDate=31/05/2030&Status=")
        Assert.Contains("Procedure Request Lists from  01/May/2030 To 31/May/2030", page)
        Assert.Matches("<td style='width:10%;'>POL1</td>\s*<td style='width:10%;'>AP1</td>\s*<td style='width:10%;'>john smith</td>\s*<td style='width:5%;'>alpha tpa</td>" &
                       "\s*<td style='width:10%;'>beta insurance</td>\s*<td style='width:10%;'> 10/05/2030</td>\s*<td[^>]*> Partialy Approved </td>", page)
        Assert.Matches(">procedure Y</td>\s*<td style='width:10%;'>2</td>(\s*<td[^>]*>100.00</td>)(\s*<td[^>]*>10.00</td>)(\s*<td[^>]*>180.00</td>)\s*<td[^>]*>Approved</td>\s*<td[^>]*>12/05/2030</td>\s*<td[^>]*>AP-Y</td>", page)
        Assert.Contains(">procedure N</td>", page)
    End Sub

    ''' <summary>
    ''' For state S the rows work out as follows. Pending lines beside approved ones read Partialy
    ''' Approved, and pending lines beside rejected ones read Partialy Rejected. Only pending lines
    ''' read Sent. With no pending line, any rejection reads Completed(R), else Completed(F). Codes
    ''' Q, D, I, E and W name query steps.
    ''' </summary>
    <Theory>
    <InlineData("S", "Y,N,R", "Partialy Approved")>
    <InlineData("S", "Y,R", "Completed(R)")>
    <InlineData("S", "R", "Completed(R)")>
    <InlineData("S", "Y", "Completed(F)")>
    <InlineData("S", "N,R", "Partialy Rejected")>
    <InlineData("S", "N", "Sent")>
    <InlineData("Y", "Y,N", "Partialy Approved")>
    <InlineData("Y", "Y", "Completed(F)")>
    <InlineData("N", "Y", "Not Sent")>
    <InlineData("R", "R", "Rejected")>
    <InlineData("Q", "N", "Ext. Query Asked")>
    <InlineData("D", "N", "Ext. Query Replied")>
    <InlineData("I", "N", "Int. Query Asked")>
    <InlineData("E", "N", "Int. Query Replied")>
    <InlineData("W", "N", "Ext. Query Submitted")>
    Public Sub RequestStateIsPutInWordsFromItsCodeAndItsLinesMarks(ByVal close As String, ByVal marks As String, ByVal words As String)
        ProcedureRequest(close, marks)
        ' The words are escaped because some hold regex signs, such as the brackets of
        ' Completed(R). The title attribute may or may not be present.
        Assert.Matches("<td style='width:10%;text-align:left;'( title='[^']*')?> " & Text.RegularExpressions.Regex.Escape(words) & " </td>",
                       ProcedureList("FDate=01/05/2030&TDate=31/05/2030&Status="))
    End Sub

    <Fact>
    Public Sub ProcedureRequestListShowsOnlyRequestsAndLinesOfTheStatusGiven()
        ProcedureRequest("S", "Y,N")
        ' Both requests carry POL1. The single POL1 cell checked below shows that under Status=Y
        ' the request with no approved line is dropped entirely.
        ProcedureRequest("S", "N")
        Dim page = ProcedureList("FDate=01/05/2030&TDate=31/05/2030&Status=Y")
        Assert.Contains(">procedure Y</td>", page)
        Assert.DoesNotContain(">procedure N</td>", page)
        Assert.Single(Text.RegularExpressions.Regex.Matches(page, ">POL1</td>"))
    End Sub

    ''' <summary>
    ''' An empty date and one that names no real day, 31 February, both fall back to today.
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("31/02/2030")>
    Public Sub ProcedureRequestListFallsBackToTodayForAnEmptyOrUnreadableDate(ByVal fromDate As String)
        ProcedureRequest("N", "N", Today)
        ' The older request has an approved line, so its absence below tells the two requests
        ' apart.
        ProcedureRequest("N", "Y", "2030-05-10")
        Dim page = ProcedureList($"FDate={fromDate}&TDate=&Status=")
        Dim todayText = Date.Today.ToString("dd/MMM/yyyy", CultureInfo.InvariantCulture)
        Assert.Contains($"Procedure Request Lists from  {todayText} To {todayText}", page)
        Assert.Contains(">procedure N</td>", page)
        Assert.DoesNotContain(">procedure Y</td>", page)
    End Sub

    <Fact>
    Public Sub EAuthorizationPrintoutShowsTheRequestItsDiagnosesAndLines()
        Dim incSlno = ProcedureRequest("S", "Y,R,N")
        _site.Execute($"INSERT INTO INS_DIAGNOSIS VALUES ('{incSlno}', 'PRINCIPAL', 'J45', 'Asthma'), ('{incSlno}', 'secondary', 'E11', 'Diabetes');")
        Dim page = New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?Page=PROC&Inc_slno={incSlno}&Visitslno=V1&DoCode=D1")
        ' The response date is the lines' approval date, 2030-05-12. Insurance and TPA names
        ' stored in lower case are expected title-cased.
        For Each shown In {"Patient ID : AP1", "Patient Name : john smith", "Member ID : M-1", "Emirates ID : 784-1", "Auth. Ref. No : AUTH-9",
                           "Encounter Type : Outpatient", "Requested Date : 10/05/2030", "Response Date : 12/05/2030", "Insurance : Beta Insurance",
                           "TPA : Alpha Tpa", "Comments : urgent", ">Principal</td>", "J45 - Asthma</td>", "E11 - Diabetes</td>",
                           "Printed by Administrator on " & Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)}
            Assert.Contains(shown, page)
        Next
        ' Each line row has its code, six more cells, then its state in words. The approved line
        ' also shows its approval code.
        Assert.Matches("CY\s*</td>(\s*<td[^>]*>\s*[^<]*</td>){6}\s*<td[^>]*>\s*Approved\s*</td>\s*<td[^>]*>\s*AP-Y", page)
        Assert.Matches("CR\s*</td>(\s*<td[^>]*>\s*[^<]*</td>){6}\s*<td[^>]*>\s*Rejected\s*</td>", page)
        Assert.Matches("CN\s*</td>(\s*<td[^>]*>\s*[^<]*</td>){6}\s*<td[^>]*>\s*Pending\s*</td>", page)
    End Sub

    <Fact>
    Public Sub QueryLogShowsTheQueriesByDayAskedAndRepliedInTurn()
        Dim incSlno = ProcedureRequest("Q", "N")
        ' Six external queries of request type P over two days, asked and replied in turn, plus
        ' one internal query that must not show.
        _site.Execute($"INSERT INTO INS_QUERY (INC_SLNO, REQ_TYPE, TYPE, IQC_QUERYTYPE, IQC_QUERYASKTO, QUERY, USER_CODE, QDATETIME) VALUES
                        ('{incSlno}', 'P', 'ASK', 'E', 'D', 'Why an MRI?', 'ADMIN', '2030-05-10 09:15:00'),
                        ('{incSlno}', 'P', 'ASK', 'E', 'D', 'Is a CT enough?', 'ADMIN', '2030-05-10 09:20:00'),
                        ('{incSlno}', 'P', 'REP', 'E', 'D', 'Severe pain.', 'ADMIN', '2030-05-10 14:00:00'),
                        ('{incSlno}', 'P', 'REP', 'E', 'D', 'No, it is not.', 'ADMIN', '2030-05-10 14:05:00'),
                        ('{incSlno}', 'P', 'ASK', 'E', 'N', 'Patient''s vitals?', 'ADMIN', '2030-05-11 08:00:00'),
                        ('{incSlno}', 'P', 'REP', 'E', 'N', 'Normal.', 'ADMIN', '2030-05-11 09:00:00'),
                        ('{incSlno}', 'P', 'ASK', 'I', 'D', 'Internal note.', 'ADMIN', '2030-05-11 10:00:00');")
        Dim page = New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?Mode=Q&Inc_slno={incSlno}&Visitslno=V1&DoCode=D1&Ex=E&Type=P")
        Assert.Contains("Patient Name : john smith", page)
        ' Each day's heading appears once, followed by its queries in time order.
        Assert.Matches("<strong>External Query - 10/05/2030</strong>.*Why an MRI\?.*Is a CT enough\?.*Severe pain\..*No, it is not\..*<strong>11/05/2030</strong>.*Patient&#39;s vitals\?.*Normal\.", page)
        Assert.Contains("title='Administrator&nbsp;Asked :&nbsp;Patient&#39;s vitals?'", page)
        ' Who a query was asked of is shown by code, with D titled Doctor and N titled Nurse.
        Assert.Matches("&nbsp;Replied </strong></i><div class='RUserType' title='Doctor'[^>]*>D</div>.*Severe pain", page)
        Assert.Matches("&nbsp;Replied </strong></i><div class='RUserType' title='Nurse'[^>]*>N</div>.*Normal", page)
        Assert.DoesNotContain("Internal note.", page)
        Assert.Contains("No Data Found.", New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?Mode=Q&Inc_slno={incSlno}&Visitslno=V1&DoCode=D1&Ex=E&Type=PA"))
    End Sub

    <Fact>
    Public Sub QueryLogOfAPreApprovalRequestTakesItsHeaderFromThatRequest()
        _site.Execute($"INSERT INTO INS_PREAPPROVAL VALUES ('{_tpa}Q', 'AP2', '{_tpa}', 'AI', 'Gold', 'POL1', '2030-05-10', 1500, 'Pending', 0);
                        INSERT INTO INS_QUERY (INC_SLNO, REQ_TYPE, TYPE, IQC_QUERYTYPE, IQC_QUERYASKTO, QUERY, USER_CODE, QDATETIME)
                        VALUES ('{_tpa}Q', 'PA', 'ASK', 'I', 'D', 'Which policy?', 'ADMIN', '2030-05-10 09:15:00');")
        ' With Page=Prereq the header comes from the pre-approval request, so patient AP2 shows
        ' rather than the procedure request's AP1.
        Dim page = New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?Mode=Q&Inc_slno={_tpa}Q&Visitslno=&DoCode=&Ex=I&Type=PA&Page=Prereq")
        For Each shown In {"Patient ID : AP2", "Patient Name : jane doe", "Insurance : beta insurance", "TPA : alpha tpa", "Printed by Administrator",
                           "<strong>Internal Query - 10/05/2030</strong>", "Which policy?"}
            Assert.Contains(shown, page)
        Next
    End Sub
End Class
