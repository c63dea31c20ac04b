''' <summary>
''' Tests the print-preview page's letter modes: who a batch's cover letter is addressed to,
''' filtering by customer, the bill-details layout, and reminder letters built from a saved text
''' file. Each test makes its own batch through Batch, signs in with a new Browser, and checks the
''' returned HTML. The constructor loads payers, customers and patients that every test shares.
''' Reminder tests also write files under the site's report folder or read the site's error log.
''' </summary>
<Collection("site")>
Public Class LetterTests
    ''' <summary>
    ''' One site process and one database, shared by every class in the "site" collection.
    ''' </summary>
    Private ReadOnly _site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        _site = site
        ' INSERT OR IGNORE is used because xUnit builds a new instance for each test while the
        ' database lives for the whole collection. A plain INSERT would hit the fixed keys on the
        ' second test, and Execute would then fail its exit-code assert.
        _site.Execute("INSERT OR IGNORE INTO TPA VALUES ('LT', 'Alpha Tpa', '12 Claims Road', 'Dubai');
                       INSERT OR IGNORE INTO INSURANCE VALUES ('LI', 'Beta Insurance', '5 Policy Street', 'Abu Dhabi');
                       INSERT OR IGNORE INTO CUSTOMER VALUES ('LC', 'Gamma Corp'), ('LD', 'Delta Ltd');
                       INSERT OR IGNORE INTO PATIENT (PT_NO, PTC_TITLE, PTC_PTNAME) VALUES ('LP1', 'Mr', 'john smith'), ('LP2', 'Ms', 'jane doe');")
    End Sub

    ''' <summary>A batch sent to the payers given, with a bill of John Smith's (customer LC) and one of Jane Doe's (LD).</summary>
    Private Function Batch(ByVal tpa As String, ByVal insurance As String, Optional ByVal prefix As String = "B") As String
        ' Eight hex characters from a new GUID give each call its own batch number and bill keys,
        ' so tests never see each other's bills.
        Dim batchNo = prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' tpa and insurance are placed into the SQL without quoting, so callers pass a quoted
        ' literal such as "'LT'" or the bare word NULL. The expected total of 300.5 equals gross
        ' less discount summed over both bills: (110.5 − 10) + (200 − 0).
        _site.Execute($"INSERT INTO INS_ECLAIMSUB VALUES ('{batchNo}', '2026-12-01', {tpa}, {insurance}, 'LC');
                        INSERT INTO BILL (OP_NO, HO_CODE, PT_NO, IP_NO, MODULE, POLICY_NO, OPD_DATE, CUC_CODE, OPN_GROSS, OPN_DISCOUNT, CREDIT,
                                          RPN_PTPAYABLE, DUE_AMOUNT, RECEIVE, INN_SUBNO)
                        VALUES ('{batchNo}-1', 'H1', 'LP1', 'IP7', 'IP', 'POL1', '2026-11-20', 'LC', 110.5, 10, 90.5, 10, 90.5, 0, '{batchNo}'),
                               ('{batchNo}-2', 'H1', 'LP2', NULL, 'OP', 'POL2', '2026-11-21', 'LD', 200, 0, 180, 20, 180, 0, '{batchNo}');")
        Return batchNo
    End Function

    <Fact>
    Public Sub CoverLetterGoesToTheBatchsTpaWithItsBillsAndTotal()
        ' The "R&D-" prefix puts an ampersand in the batch number. The test then checks that it
        ' survives URL escaping in the query and comes out as &amp; in the HTML.
        Dim batchNo = Batch("'LT'", "'LI'", "R&D-")
        Dim page = New Browser(_site).SignInAndOpen("/Insurance/InsPrintPreview.aspx?BatchNo=" & Uri.EscapeDataString(batchNo))
        Assert.Contains("Claim No : " & batchNo.Replace("&", "&amp;"), page)
        ' The TPA is set on this batch, so it is the addressee, with its name and address
        ' upper-cased.
        Assert.Contains(" TO <br>CLAIM DEPARTMENT <br>ALPHA TPA<br>12 CLAIMS ROAD,DUBAI", page)
        Assert.Contains("Dear Sir", page)
        ' The inpatient bill shows its IP number above the patient number. The outpatient bill has
        ' IP_NO NULL.
        Assert.Contains(">IP7/<br>LP1</td>", page)
        ' The second patient is stored in lower case and is expected in title case.
        Assert.Contains(">Jane Doe</td>", page)
        Assert.Contains("Total : <strong>300.5</strong>", page)
        Assert.Contains("Yours Sincerely,<br><br>General Hospital<br>1 Main Street<br>Central District<br>Phone : 555-0100", page)
        ' The tools div appears in the default mode; the Mode=Min test checks that it is absent.
        Assert.Contains("id=""divTools""", page)
    End Sub

    ''' <summary>
    ''' With no TPA the insurance company gets the letter. With neither, customer LC gets it, and
    ''' since its row has no address, nothing follows the name's &lt;br&gt;.
    ''' </summary>
    <Theory>
    <InlineData("NULL", "'LI'", " TO <br>CLAIM DEPARTMENT <br>BETA INSURANCE<br>5 POLICY STREET,ABU DHABI")>
    <InlineData("NULL", "NULL", " TO <br>CLAIM DEPARTMENT <br>GAMMA CORP<br>")>
    Public Sub CoverLetterWithoutTpaGoesToTheInsuranceCompanyElseTheCustomer(ByVal tpa As String, ByVal insurance As String, ByVal addressee As String)
        ' These batch numbers contain only "B" and hex digits, so they need no escaping.
        Dim page = New Browser(_site).SignInAndOpen("/Insurance/InsPrintPreview.aspx?BatchNo=" & Batch(tpa, insurance))
        Assert.Contains(addressee, page)
    End Sub

    <Fact>
    Public Sub CoverLetterForACustomerListsOnlyThatCustomersBills()
        ' custcode=LD keeps only the second bill, so the total becomes that bill's 200 gross with
        ' no discount. Mode=Min also drops the tools div.
        Dim page = New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?BatchNo={Batch("'LT'", "'LI'")}&custcode=LD&Mode=Min")
        Assert.Contains(">Delta Ltd</td>", page)
        Assert.DoesNotContain("John Smith", page)
        Assert.Contains("Total : <strong>200</strong>", page)
        Assert.DoesNotContain("id=""divTools""", page)
    End Sub

    <Fact>
    Public Sub DetailsMaxShowsBillDetailsWithoutAddressOrLetter()
        ' DetailsMax shows the bill table without the addressee block, greeting or signature.
        Dim page = New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?BatchNo={Batch("'LT'", "'LI'")}&Mode=DetailsMax")
        Assert.Contains("<strong>Bill Details</strong>", page)
        Assert.Contains(">John Smith</td>", page)
        Assert.DoesNotContain("CLAIM DEPARTMENT", page)
        Assert.DoesNotContain("Dear Sir", page)
        Assert.DoesNotContain("Yours Sincerely", page)
    End Sub

    <Fact>
    Public Sub ReminderLetterShowsTheSavedReminderTextAndTheBills()
        Dim sessionId = Guid.NewGuid().ToString("N")
        ' The page loads a file named session id + "ReminderLetter" + Sno + ".txt" from
        ' src/Insurance/ReportFolder under Root, so SSessionid and Sno=3 in the URL must match
        ' this name.
        Dim reminderFile = Path.Combine(_site.Root, "src", "Insurance", "ReportFolder", sessionId & "ReminderLetter3.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(reminderFile))
        File.WriteAllText(reminderFile, "Our bills of November are still unpaid.")
        Try
            Dim page = New Browser(_site).SignInAndOpen($"/Insurance/InsPrintPreview.aspx?Mode=R&BatchNo={Batch("'LT'", "'LI'")}&Showtable=Y&Sno=3&SSessionid={sessionId}")
            Assert.Contains("<span id=""spTitle"">Reminder Letter</span>", page)
            Assert.Contains("<p>Our bills of November are still unpaid.</p>", page)
            Assert.Contains(">John Smith</td>", page)
            Assert.Contains("Total : <strong>300.5</strong>", page)
            Assert.DoesNotContain("Dear Sir", page)
        Finally
            ' Deleting the file in Finally stops it from being left in the source tree when an
            ' assert fails.
            File.Delete(reminderFile)
        End Try
    End Sub

    ''' <summary>
    ''' There are two failure cases: no file exists for the session id, or an encoded "../" path
    ''' points outside the folder. logged is the start of the exception message the site writes.
    ''' </summary>
    <Theory>
    <InlineData("missing-file", "Could not find")>
    <InlineData("..%2F..%2Foutside", "Invalid report file path.")>
    Public Sub ReminderWithoutItsSavedFileIsLogged(ByVal sessionId As String, ByVal logged As String)
        Dim url = $"/Insurance/InsPrintPreview.aspx?Mode=R&BatchNo={Batch("'LT'", "'LI'")}&Showtable=Y&Sno=1&SSessionid={sessionId}"
        Call New Browser(_site).SignInAndOpen(url)
        ' Picking the one log line that ends with this test's exact URL ignores lines written by
        ' other tests, since each has its own batch number. Single fails if there are no matches
        ' or several.
        Assert.Contains("Method : loadReminderLetter , Exception: " & logged, _site.ErrorLog().Split({vbLf}, StringSplitOptions.None).Single(Function(line) line.EndsWith(url)))
    End Sub
End Class
