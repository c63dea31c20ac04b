Imports System.Web
Imports System.Collections.Generic
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.IO
Imports Cylaza.Sysatro.CAS
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data
Imports System.Text
Imports System.Globalization
Imports System.Reflection
Imports System.Web.SessionState
Imports System.Web.UI.WebControls.WebControl

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

#Region " Designer "

    ''' <summary>
    ''' Casts the request's profile object to the default profile type; if the configured profile is
    ''' of another type, the cast throws when this property is read.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Casts the running application object to the site's global application class; the cast throws
    ''' if the application instance is of another type.
    ''' </summary>
    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

#Region "Page Variable"
    ''' <summary>
    ''' Created fresh for each request; loadReminderLetter copies the finished letter HTML into its
    ''' Text alongside the print area and view state.
    ''' </summary>
    Dim literaldata As New Literal()
    ''' <summary>
    ''' Shared helper for this page instance; most print routines call its HospitalInformation and
    ''' logging methods, though several routines declare a local GenFunction with the same name that
    ''' hides this field inside them.
    ''' </summary>
    Private _genFun As New GenFunction
    Private _Criteria As New Criteria
    ''' <summary>
    ''' Number of decimal places for money columns, taken from the hospital record in Page_Load;
    ''' INS_PrevBill passes it to FormatNumber, so it stays zero on any path that skips Page_Load's
    ''' first-request block.
    ''' </summary>
    Private decimalCount As Decimal
    Private _HospitalDto As New HospitalDto
    Private _HospitalBll As New Domain.HospitalBLL
    ''' <summary>
    ''' The four hospital header fields below start empty on every request and are filled in
    ''' Page_Load before any print routine runs; the cover and reminder letters read them for the
    ''' officer, phone, email and closing block.
    ''' </summary>
    Dim _HosAddress As String = ""
    Dim _HosPhoneNum As String = ""
    Dim _HosEmail As String = ""
    Dim _HosName As String = ""

#End Region

    ''' <summary>
    ''' Fills the [HospitalName] and [Address] tokens of an already loaded template from the first
    ''' hospital row, building the address as HTML lines; it always returns True, and an empty
    ''' hospital table makes Rows(0) throw to the caller's catch block.
    ''' </summary>
    Private Function HospitalInformationIncReport(ByRef _FileData As String) As Boolean
        Dim objOpconsult As New OpConsultDto
        Dim objBLLOpconsult As New Domain.OpConsultBLL
        Dim dtHospital As New DataTable
        Dim objhospital As New Domain.HospitalBLL
        dtHospital = objhospital.RetrieveAsDt
        Dim _Patient As New Domain.PatientBLL
        Dim _dtPatient As New DataTable
        Dim strAddress As String = ""
        Dim strPhone As String = ""

        ' Only the first row of the hospital table is read here and for every address part below,
        ' so additional hospital rows have no effect.
        _FileData = _FileData.Replace("[HospitalName]", dtHospital.Rows(0)("HospitalName"))

        ' Each address part is added only when the column is not DBNull; a non-null but empty part
        ' adds nothing visible but still takes a line break if text came before it.
        If Not IsDBNull(dtHospital.Rows(0)("HospitalAddress1")) Then
            strAddress = dtHospital.Rows(0)("HospitalAddress1")
        End If
        If Not IsDBNull(dtHospital.Rows(0)("HospitalAddress2")) Then
            ' The trimmed-length test decides whether a separator is needed, so a whitespace-only
            ' first part counts as empty. Example: Address1 "A", Address2 null, Address3 "C" gives
            ' "A<br/> C".
            If strAddress.Trim.Length > 0 Then
                strAddress = strAddress & "<br/> " & dtHospital.Rows(0)("HospitalAddress2")
            Else
                strAddress = dtHospital.Rows(0)("HospitalAddress2")
            End If
        End If
        If Not IsDBNull(dtHospital.Rows(0)("HospitalAddress3")) Then
            If strAddress.Trim.Length > 0 Then
                strAddress = strAddress & "<br/> " & dtHospital.Rows(0)("HospitalAddress3")
            Else
                strAddress = dtHospital.Rows(0)("HospitalAddress3")
            End If
        End If
        If Not IsDBNull(dtHospital.Rows(0)("HospitalAddress4")) Then
            If strAddress.Trim.Length > 0 Then
                strAddress = strAddress & "<br/> " & dtHospital.Rows(0)("HospitalAddress4")
            Else
                strAddress = dtHospital.Rows(0)("HospitalAddress4")
            End If
        End If
        ' The phone is appended after a break labelled "Phone :"; with no address text at all the
        ' value starts with a leading break and the label "Phone:", so the phone still sits on its
        ' own line.
        If Not IsDBNull(dtHospital.Rows(0)("HospitalPhone")) Then
            If strAddress.Trim.Length > 0 Then
                strAddress = strAddress & "<br/>Phone : " & dtHospital.Rows(0)("HospitalPhone")
            Else
                strAddress = "<br/>Phone: " & dtHospital.Rows(0)("HospitalPhone")
            End If
        End If
        ' Email is appended last. Example: address "A<br/> C", phone "123", email "x@y" gives
        ' "A<br/> C<br/>Phone : 123<br/> Email : x@y".
        If Not IsDBNull(dtHospital.Rows(0)("HospitalEmail")) Then
            If strAddress.Trim.Length > 0 Then
                strAddress = strAddress & "<br/> Email : " & dtHospital.Rows(0)("HospitalEmail")
            Else
                strAddress = "Email : " & dtHospital.Rows(0)("HospitalEmail")
            End If
        End If

        ' String.Replace swaps every occurrence, so a template that repeats [Address] gets the
        ' same block each time.
        _FileData = _FileData.Replace("[Address]", strAddress)


        Return True

    End Function

    ''' <summary>
    ''' Builds the printable HTML on the first request only; postbacks skip everything, so the print
    ''' area keeps whatever state the page restores. Query-string values choose which single report
    ''' routine writes into PrintAreaDiv.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' All work sits inside this test, so fields such as decimalCount and the hospital header
        ' strings are only populated on the initial GET.
        If Not IsPostBack Then
            Dim dtHos As New DataTable
            ' This lookup is outside any try block; an empty hospital table makes Rows(0) throw
            ' out of Page_Load rather than being logged like the report routines do.
            dtHos = _HospitalBll.RetrieveAsDt()
            _HosName = dtHos.Rows(0)("HospitalName").ToString()
            ' Joins the four address columns that are not empty with "<br>"; DBNull values turn
            ' into "" through ToString and are dropped. Example: "A", null, "C", "" gives
            ' "A<br>C". Whitespace-only lines are kept because the test compares to "" without
            ' trimming.
            _HosAddress = String.Join("<br>", From column In {"HospitalAddress1", "HospitalAddress2", "HospitalAddress3", "HospitalAddress4"} Let line = dtHos.Rows(0)(column).ToString() Where line <> "" Select line)
            ' Two assignments joined by the statement separator; phone and email keep "" when
            ' their columns are DBNull.
            _HosPhoneNum = dtHos.Rows(0)("HospitalPhone").ToString() : _HosEmail = dtHos.Rows(0)("HospitalEmail").ToString()
            ' This local GenFunction hides the page field for the rest of Page_Load, so
            ' CheckSession runs on a separate helper instance.
            Dim _genFun As New GenFunction
            ' ElementAtOrDefault(0) returns Nothing for an empty result, and reading
            ' HospitalDecimal on the next line then throws.
            _HospitalDto = _HospitalBll.Retrieve(_Criteria).ElementAtOrDefault(0)
            decimalCount = _HospitalDto.HospitalDecimal
            _genFun.CheckSession()
            ' The hidden field carries the Page value to the client; the reminder branch
            ' overwrites it with "R" below.
            hdn_radiovalue.Value = Request.QueryString("Page")
            Dim mode As String = Request("Mode")
            ' Branches are tested in order and only the first match runs, so Page values win over
            ' Mode values: a request with Page=P and Mode=R prints the procedure list.
            ' Request(...) searches the query string, form, cookies and server variables, and its
            ' keys are case-insensitive, so "Tdate" and "TDate" read the same value.
            If Request("Page") = "P" Then
                INS_PSRequestPRO(Request("FDate"), Request("TDate"), Request("Status"), Request("TPA"), Request("Insurance"), Request("Page"), Request("ptno"))
            ElseIf Request("Page") = "PA" Then
                ' Arguments go in to-date then from-date order, matching INS_PREAPPROVAL's
                ' parameter order.
                INS_PREAPPROVAL(Request("Tdate"), Request("Fdate"), Request("Status"), Request("InsCmpny"), Request("tpa"))
            ElseIf Request("Mode") = "R" Then
                hdn_radiovalue.Value = "R"
                loadReminderLetter()
            ElseIf Request("Mode") = "Q" Then
                ' The Ex value becomes QueryLog's query flag, which picks the "Internal" or
                ' "External" label in the printout.
                QueryLog(Request("Inc_slno"), Request("Visitslno"), Request("DoCode"), Request("Ex"), Request("Page"))
            ElseIf Request("Page") = "ReI" Then
                LoadRequesition(Request("ptno"), Request("billno"), Request("billtype"), Request("dis"), Request("dismode"),
                Request("frmdate"), Request("todte"), Request("recdte"), Request("duedte"))
            ElseIf Request("Mode") = "CLPrint" Then
                GenerateChecklist()
            ElseIf Request("Page") = "PrevBill" Then
                INS_PrevBill(Request("FDate"), Request("TDate"), Request("PtNo"), Request("Type"))
            ElseIf Request("Page") = "PROC" Then
                loadEauthorizationPrintout(Request("Inc_slno"), Request("Visitslno"), Request("DoCode"))
            Else
                ' Any request that matches no other branch, including one with no parameters, gets
                ' the insurance cover letter.
                loadCoverLetter()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds the e-authorization printout: loads the HTML template, fills patient and
    ''' authorization fields, then inserts a diagnosis table and a procedure table before writing
    ''' the result to the print area. Any exception is logged and the print area is left untouched,
    ''' because it is assigned only at the end.
    ''' </summary>
    Private Sub loadEauthorizationPrintout(Inc_slno As String, Visitslno As String, DoCode As String)

        Dim objBLLInsurance As New Domain.InsuranceBLL()

        Dim objdtInsurance As New DataTable()

        Dim objEauth As New InsEauthDetails()

        Dim _FileData As String = ""
        Try
            spTitle.InnerText = "EAuthorization"

            Dim strHtmlPath As String
            ' Templates are resolved from the application root's Insurance\html folder, so the
            ' file must exist there on the server or OpenText throws into the catch block.
            strHtmlPath = Server.MapPath("~") & "\Insurance\html\"
            Dim filInfo As New FileInfo(strHtmlPath & "EAuthorisationPrintout.htm")
            Dim _FileReader As StreamReader = filInfo.OpenText
            ' HtmlDecode turns entity-encoded text in the template back into literal characters
            ' before any placeholder is replaced.
            _FileData = Server.HtmlDecode(_FileReader.ReadToEnd())
            _FileReader.Close()

            _genFun.HospitalInformation(_FileData, "")

            ' The authorization record supplies all of the simple text tokens below.
            objEauth = objBLLInsurance.GetEauthDetails(Visitslno, Inc_slno, DoCode)

            ' In VB a Nothing string compares equal to "", so each IIf maps both Nothing and "" to
            ' "" and passes any other value through unchanged.
            _FileData = _FileData.Replace("[PatientID]", IIf(objEauth.Ptno = "", "", objEauth.Ptno))
            _FileData = _FileData.Replace("[PatientName]", IIf(objEauth.PatientName = "", "", objEauth.PatientName))
            _FileData = _FileData.Replace("[MemberID]", IIf(objEauth.MemberID = "", "", objEauth.MemberID))
            _FileData = _FileData.Replace("[EmiratesID]", IIf(objEauth.EmiratesID = "", "", objEauth.EmiratesID))
            _FileData = _FileData.Replace("[AuthRefNo]", IIf(objEauth.IDPayer = "", "", objEauth.IDPayer))
            _FileData = _FileData.Replace("[RequestedDate]", IIf(objEauth.ReqDate = "", "", objEauth.ReqDate))
            _FileData = _FileData.Replace("[Comments]", IIf(objEauth.Comments = "", "", objEauth.Comments))
            _FileData = _FileData.Replace("[User]", Session("UserName"))
            _FileData = _FileData.Replace("[EncounterType]", IIf(objEauth.EncounterType = "", "", objEauth.EncounterType))

            ' Only the first returned row is used; when no row comes back, the [Insurance] and
            ' [TPA] tokens stay in the output as literal text.
            objdtInsurance = objBLLInsurance.GetInsuranceDetailsByProcedureId(Inc_slno, "", "")
            If (Not objdtInsurance Is Nothing AndAlso objdtInsurance.Rows.Count() > 0) Then
                ' ProperCase capitalises the first letter of each word and lowers the rest, e.g.
                ' "ABC HEALTH CARE" becomes "Abc Health Care".
                _FileData = _FileData.Replace("[Insurance]", IIf(IsDBNull(objdtInsurance.Rows(0)("INC_DESC")), "", StrConv(objdtInsurance.Rows(0)("INC_DESC"), VbStrConv.ProperCase)))
                _FileData = _FileData.Replace("[TPA]", IIf(IsDBNull(objdtInsurance.Rows(0)("TPA_NAME")), "", StrConv(objdtInsurance.Rows(0)("TPA_NAME").ToString, VbStrConv.ProperCase)))
            End If

            ' One builder is reused for both tables; it is cleared after the diagnosis table so
            ' the procedure table does not start with diagnosis markup.
            Dim table1 As New StringBuilder()
            ' With no diagnosis rows the builder stays empty, and [Diagnosis] is replaced by an
            ' empty string.
            If Not objEauth.dtDiagnosis Is Nothing AndAlso objEauth.dtDiagnosis.Rows.Count > 0 Then
                table1.AppendLine("<table class='TableData' cellspacing='0' cellpadding='4' style='width:100%;'>")
                table1.AppendLine("<tr  style='vertical-align: middle;height:40px'>")
                table1.AppendLine("<th height='30'  style='width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>")
                table1.AppendLine("Sl#</strong></th>")
                table1.AppendLine("<th height='30'  style='width:12%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>")
                table1.AppendLine("Type</strong></th>")
                table1.AppendLine("<th height='25'  style='color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>")
                table1.AppendLine("Diagnosis</strong></th>")
                table1.AppendLine("</tr>")
                Dim d As Integer = 0
                For d = 0 To objEauth.dtDiagnosis.Rows.Count - 1
                    table1.AppendLine("<tr>")
                    ' The serial column is the loop index plus one, so rows are numbered from 1 in
                    ' the order the data table returns them.
                    table1.AppendLine("<td class='TableData' style='width:5%;text-align:left'>" & d + 1 & "</td>")
                    table1.AppendLine("<td class='TableData'style='white-space:normal;' >" & StrConv(objEauth.dtDiagnosis.Rows(d)("LevelType").ToString, VbStrConv.ProperCase) & "</td>")
                    ' Each diagnosis cell shows the code and description joined by " - ", e.g.
                    ' "CODE - description"; ToString turns DBNull into "", so a missing part
                    ' leaves just the separator.
                    table1.AppendLine("<td class='TableData'style='width:15%;white-space:normal;' >" & objEauth.dtDiagnosis.Rows(d)("ICD_CODE").ToString & " - " & objEauth.dtDiagnosis.Rows(d)("icc_desc").ToString & "</td>")
                    table1.AppendLine("</tr>")
                Next d
                table1.AppendLine("</table>")
            End If

            _FileData = _FileData.Replace("[Diagnosis]", table1.ToString)
            table1.Clear()


            ' The mark list "Y,N,R" is passed so that approved, pending and rejected procedures
            ' are all candidates for the table below.
            objdtInsurance = objBLLInsurance.GetProcedureDetails(Inc_slno, "Y,N,R", "Y")
            If (Not objdtInsurance Is Nothing AndAlso objdtInsurance.Rows.Count > 0) Then

                ' The header has twelve columns, matching the twelve cells written for each
                ' procedure row below.
                table1.AppendLine("<table class='TableData' cellspacing='0' cellpadding='4' style='width:100%;'>")
                table1.AppendLine("<tr  style='vertical-align: middle;height:40px'>")
                table1.AppendLine("<th height='30'  style='width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>Sl#</strong></th>")
                table1.AppendLine("<th height='30'  style='width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>Cpt<br/>Code</strong></th>")
                table1.AppendLine("<th height='30'  style='width:7%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>Proc.Code</strong></th>")
                table1.AppendLine("<th height='30'  style='width:20%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>Procedure</strong></th>")
                table1.AppendLine("<th height='30'  style='text-align:right;width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:right'>Qty</strong></th>")
                table1.AppendLine("<th height='30'  style='text-align:right;width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:right'>Rate</strong></th>")
                table1.AppendLine("<th height='30'  style='text-align:right;width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:right'>Dis%</strong></th>")
                table1.AppendLine("<th height='30'  style='text-align:right;width:7%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:right'>Net Amt</strong></th>")
                table1.AppendLine("<th height='30'  style='width:12%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='margin-left: 12%;;float:left'>Status</strong></th>")
                table1.AppendLine("<th height='30'  style='width:12%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>Approval Code</strong></th>")
                table1.AppendLine("<th height='30'  style='width:12%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>Appr/Rej.<br/> Date</strong></th>")
                table1.AppendLine("<th height='30'  style='width:12%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                table1.AppendLine("<strong style='float:left'>Remarks</strong></th>")
                table1.AppendLine("</tr>")
                Dim d As Integer = 0

                For d = 0 To objdtInsurance.Rows.Count - 1
                    table1.AppendLine("<tr>")
                    table1.AppendLine("<td class='TableData' style='width:5%;text-align:left'>" & d + 1 & "</td>")
                    table1.AppendLine("<td class='TableData'style='width:5%;white-space:normal;' >")
                    ' DBNull cells become ""; other values are written through AppendLine, which
                    ' uses the value's string form.
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("CPT_CODE")), "", objdtInsurance.Rows(d)("CPT_CODE")))
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='width:5%;white-space:normal;' >")
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("PDC_ALIAS")), "", objdtInsurance.Rows(d)("PDC_ALIAS")))
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='width:15%;white-space:normal;' >")
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("PDC_DESC")), "", StrConv(objdtInsurance.Rows(d)("PDC_DESC"), VbStrConv.ProperCase)))
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='text-align:right;white-space:normal;' >")
                    ' A missing quantity prints as 0 rather than blank.
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("PRN_QTY")), 0, objdtInsurance.Rows(d)("PRN_QTY")))
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='text-align:right;white-space:normal;' >")
                    ' Val reads the leading numeric part of the value (0 if there is none), and
                    ' "#0.00" forces two decimals with at least one integer digit: 1234.5 becomes
                    ' "1234.50" and 0.5 becomes "0.50".
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("SCN_OPRATE")), "", Format(Val(objdtInsurance.Rows(d)("SCN_OPRATE")), "#0.00")))
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='text-align:right;white-space:normal;' >")
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("SCN_DISCOUNTPER")), "", Format(Val(objdtInsurance.Rows(d)("SCN_DISCOUNTPER")), "#0.00")))
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='text-align:right;white-space:normal;' >")
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("NetAmnt")), "", Format(Val(objdtInsurance.Rows(d)("NetAmnt")), "#0.00")))
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='padding-left: 1.5% !important;white-space:normal;' >")
                    ' The status cell reads INS_MARK, treating DBNull as "N": "R" prints Rejected,
                    ' "Y" prints Approved, and every other value, null included, prints Pending.
                    If IIf(IsDBNull(objdtInsurance.Rows(d)("INS_MARK")), "N", objdtInsurance.Rows(d)("INS_MARK")) = "R" Then
                        table1.AppendLine("Rejected")
                    ElseIf IIf(IsDBNull(objdtInsurance.Rows(d)("INS_MARK")), "N", objdtInsurance.Rows(d)("INS_MARK")) = "Y" Then
                        table1.AppendLine("Approved")
                    Else
                        table1.AppendLine("Pending")
                    End If
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='white-space:normal;' >")
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("INS_APPROVALCODE")), "", objdtInsurance.Rows(d)("INS_APPROVALCODE")))
                    table1.AppendLine("</td>")
                    table1.AppendLine("<td class='TableData'style='white-space:normal;' >")
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("ins_APPDATE")), "", objdtInsurance.Rows(d)("ins_APPDATE")))
                    table1.AppendLine("</td>")
                    ' Replace removes every [ResponseDate] token on the first pass, so the first
                    ' row's approval date is the one shown and later rows find nothing to replace;
                    ' with no rows the token stays in the output.
                    _FileData = _FileData.Replace("[ResponseDate]", IIf(IsDBNull(objdtInsurance.Rows(d)("ins_APPDATE")), "", objdtInsurance.Rows(d)("ins_APPDATE")))
                    table1.AppendLine("<td class='TableData'style='white-space:normal;' >")
                    table1.AppendLine(IIf(IsDBNull(objdtInsurance.Rows(d)("remarks")), "", objdtInsurance.Rows(d)("remarks")))
                    table1.AppendLine("</td>")
                    table1.AppendLine("</tr>")
                Next d

                table1.AppendLine("</table>")

            End If

            ' With no procedure rows the builder is empty after the earlier Clear, so [Details] is
            ' removed.
            _FileData = _FileData.Replace("[Details]", table1.ToString)

            ' Today's date is formatted, parsed back with CDate and handed to GetDateString with a
            ' day/month/year pattern for the [PrintDate] token.
            _FileData = _FileData.Replace("[PrintDate]", _genFun.GetDateString(CDate(Date.Today().ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture)), "dd/MM/yyyy"))
            ' The print area is written only after every token is filled; an earlier failure
            ' leaves it unchanged.
            PrintAreaDiv.InnerHtml = _FileData

        Catch ex As Exception
            ' The log entry carries the running method's name through reflection plus the
            ' request's raw URL, so the failing report can be traced to its query string.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                        " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Builds the reimbursement requisition: loads the template, fills hospital details twice, then
    ''' takes header fields from the first bill-detail row and lists every row's item name. With no
    ''' rows it replaces the whole template with a "not found" message.
    ''' </summary>
    Private Sub LoadRequesition(ByVal PTNO As String, ByVal billno As String, ByVal billtype As String, ByVal dis As String,
                                        ByVal dismode As String, ByVal frmdate As String, ByVal todte As String,
                                        ByVal recdte As String, ByVal duedte As String)
        Dim _dtCustomer As New StoreNewRequisitionDto

        Dim objBllindent As New Domain.IndentBLL
        Dim _FileData As String = ""
        Dim _genfunction As New GenFunction
        Dim objBllInsurance As New Domain.InsuranceBLL
        Dim dt As New DataTable
        Dim objSb As New StringBuilder
        Dim FrDate As Date
        Dim todate As Date
        Dim _etable As String = ""
        Dim _slno As Integer = 0
        Dim mydate As Date = Date.Today
        Dim Decimalvalue As Integer
        objSb.Append("")

        Try
            ' The text dates are parsed as day/month/year into the Date locals; the return value
            ' of ConvertToDate is not checked here.
            _genfunction.ConvertToDate(frmdate, FrDate, "dd/MM/yyyy")
            _genfunction.ConvertToDate(todte, todate, "dd/MM/yyyy")

            spTitle.InnerText = "Reimbursement "
            Dim strHtmlPath As String
            strHtmlPath = Server.MapPath("~") & "\Insurance\html\"
            Dim filInfo As New FileInfo(strHtmlPath & "ReimbursementPrint.htm")
            Dim _FileReader As StreamReader = filInfo.OpenText
            _FileData = Server.HtmlDecode(_FileReader.ReadToEnd())
            _FileReader.Close()

            ' HospitalInformation runs first, and HospitalInformationIncReport then fills the
            ' [HospitalName] and [Address] tokens with the multi-line address.
            _genFun.HospitalInformation(_FileData, "")
            HospitalInformationIncReport(_FileData)

            _FileData = _FileData.Replace("[ReportHead]", "Reimbursement Requisition")

            ' One query returns the bill rows used both for the header (row 0) and for the item
            ' list (all rows).
            dt = objBllInsurance.GetBillDetailsIndmodePrint(FrDate, todate, PTNO, "", billno, billtype, dismode, dis, "REQ", "All")

            ' The entire template is discarded in this case, so the output is just the message
            ' div.
            If dt.Rows.Count = 0 Then
                _FileData = "<div style='margin-top:10px' class='cssNoContent'>Item Details Not Found.</div>"
                PrintAreaDiv.InnerHtml = _FileData
            Else
                Dim i As Integer = 0
                Dim sRate As String = ""
                ' If the patient number is DBNull the [PtNo] token is left unreplaced rather than
                ' blanked.
                If Not IsDBNull(dt.Rows(0)("pt_no")) Then
                    _FileData = _FileData.Replace("[PtNo]", dt.Rows(0)("pt_no"))
                End If

                If Not IsDBNull(dt.Rows(0)("ptc_ptname")) Then
                    _FileData = _FileData.Replace("[PtName]", dt.Rows(0)("ptc_ptname"))
                End If

                If Not IsDBNull(dt.Rows(0)("billdate")) Then
                    ' Bill date is converted with CDate and rendered through GetDateString as
                    ' day/month/year; DBNull blanks the token.
                    _FileData = _FileData.Replace("[BillDate]", New GenFunction().GetDateString(CDate(dt.Rows(0)("billdate")), "dd/MM/yyyy"))
                Else
                    _FileData = _FileData.Replace("[BillDate]", "")
                End If

                If Not IsDBNull(dt.Rows(0)("billno")) Then
                    ' ProperCase is applied to the bill number as well, so letters in it are
                    ' recased, e.g. "AB12" becomes "Ab12".
                    _FileData = _FileData.Replace("[BillNo]", StrConv(dt.Rows(0)("billno"), VbStrConv.ProperCase))
                Else
                    _FileData = _FileData.Replace("[BillNo]", "")
                End If

                If Not IsDBNull(dt.Rows(0)("doc_name")) Then
                    _FileData = _FileData.Replace("[DoctName]", StrConv(dt.Rows(0)("doc_name"), VbStrConv.ProperCase))
                Else
                    _FileData = _FileData.Replace("[DoctName]", "")
                End If

                If Not IsDBNull(dt.Rows(0)("cuc_name")) Then
                    _FileData = _FileData.Replace("[CusName]", StrConv(dt.Rows(0)("cuc_name"), VbStrConv.ProperCase))
                Else
                    _FileData = _FileData.Replace("[CusName]", "")
                End If
                ' Both [ri_no] blocks replace the same token; Replace removes all occurrences on
                ' the first pass.
                If Not IsDBNull(dt.Rows(0)("ri_no")) Then
                    _FileData = _FileData.Replace("[ri_no]", StrConv(dt.Rows(0)("ri_no"), VbStrConv.ProperCase))
                Else
                    _FileData = _FileData.Replace("[ri_no]", "")
                End If

                If Not IsDBNull(dt.Rows(0)("ri_no")) Then
                    _FileData = _FileData.Replace("[ri_no]", StrConv(dt.Rows(0)("ri_no"), VbStrConv.ProperCase))
                Else
                    _FileData = _FileData.Replace("[ri_no]", "")
                End If

                ' The date is inserted as text after ProperCase, so it keeps whatever format the
                ' data row holds.
                If Not IsDBNull(dt.Rows(0)("rid_date")) Then
                    _FileData = _FileData.Replace("[rid_date]", StrConv(dt.Rows(0)("rid_date"), VbStrConv.ProperCase))
                Else
                    _FileData = _FileData.Replace("[rid_date]", "")
                End If

                ' When the stored received date is null, the date passed in the request is used
                ' instead, HTML-encoded because it comes straight from the client.
                If Not IsDBNull(dt.Rows(0)("RID_RECVDDATE")) Then
                    _FileData = _FileData.Replace("[RecDate]", StrConv(dt.Rows(0)("RID_RECVDDATE"), VbStrConv.ProperCase))
                Else
                    _FileData = _FileData.Replace("[RecDate]", Server.HtmlEncode(recdte))
                End If

                ' Same fallback as the received date: the request's due date, HTML-encoded, fills
                ' [RetDate] when the column is null.
                If Not IsDBNull(dt.Rows(0)("RID_DUEDATE")) Then
                    _FileData = _FileData.Replace("[RetDate]", StrConv(dt.Rows(0)("RID_DUEDATE"), VbStrConv.ProperCase))
                Else
                    _FileData = _FileData.Replace("[RetDate]", Server.HtmlEncode(duedte))
                End If
                ' Date.Today is midnight, and CStr of a midnight Date omits the time, so [date]
                ' shows only the date in the server culture's short format.
                _FileData = _FileData.Replace("[date]", CStr(mydate))
                ' USC_NAME is converted without a DBNull check, so a null user name raises into
                ' the catch block.
                _FileData = _FileData.Replace("[user]", StrConv(dt.Rows(0)("USC_NAME"), VbStrConv.ProperCase))
                Decimalvalue = objBllindent.GetHospitalSettings().HospitalDecimal
                ' Items are numbered with _slno, which starts at 0 and is incremented after each
                ' row, so the first row shows 1 and the numbers match i + 1.
                For i = 0 To dt.Rows.Count - 1
                    objSb.AppendLine("<tr>")
                    objSb.AppendLine("<td style='text-align:left;padding-left: 1%;width:1%' >" & _slno + 1 & "</td>")
                    ' A null item name still produces an empty cell so that every row keeps two
                    ' columns.
                    If Not IsDBNull(dt.Rows(i)("INSCL_ITEMNAME")) Then
                        objSb.AppendLine("<td style='text-align:left' class='vsbRow1'>" & StrConv(dt.Rows(i)("INSCL_ITEMNAME"), VbStrConv.ProperCase) & "</td>")
                    Else
                        objSb.AppendLine("<td style='text-align:left' class='vsbRow1'></td>")
                    End If
                    _slno = _slno + 1
                    objSb.AppendLine("</tr>")
                Next

                ' Only the row markup is inserted; the template around [SubReport] has to supply
                ' the enclosing table.
                _FileData = _FileData.Replace("[SubReport]", objSb.ToString)

                PrintAreaDiv.InnerHtml = _FileData

            End If

            ' Exit Sub here and in the catch block just ends the routine; it has the same effect
            ' as reaching End Sub.
            Exit Sub
        Catch ex As Exception
            Dim _genfun As New GenFunction
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                    " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds a reminder letter for a claim batch from the shared cover-letter template: fills
    ''' batch and recipient details, optionally adds a pending-claims table, then appends saved
    ''' letter text read from a per-session file. The finished HTML goes to the print area, view
    ''' state and the page's Literal.
    ''' </summary>
    Private Sub loadReminderLetter()

        Dim dt_1 As New DataTable
        Dim dt_batch As New DataTable
        Dim striptno As String = ""
        Dim objBLLInsurance As New Domain.InsuranceBLL()
        Dim objDto As New FeedBackFormDto
        Dim objCriteria As New Criteria
        Dim strMessage As String = ""
        Dim strSb As New System.Text.StringBuilder
        Dim currentDate As DateTime = DateTime.Now
        Dim objGenFun = New GenFunction()
        Dim mode As String = Request("Mode")
        strSb.Append("")
        Dim strpath As String
        Dim list As List(Of FeedBackFormDetlDto) = New List(Of FeedBackFormDetlDto)()

        Try

            ' Unlike the insurance reports, this template lives in the root html folder, and it is
            ' the same file loadCoverLetter uses.
            strpath = Server.MapPath("~") & "\html\"
            Dim obj As New FileInfo(strpath & "InsuranceCoverLetter.html")
            Dim _sr As StreamReader = obj.OpenText
            striptno = _sr.ReadToEnd()
            striptno = Server.HtmlDecode(striptno)
            _sr.Close()
            _genFun.HospitalInformation(striptno, "")

            Dim strBatchNo As String = ""
            Dim BatchNo = Request("BatchNo")
            ' The batch number from the request is HTML-encoded before it fills the claim and
            ' transaction number tokens.
            striptno = striptno.Replace("[ClaimNo]", Server.HtmlEncode(BatchNo))
            striptno = striptno.Replace("[TranNo]", Server.HtmlEncode(BatchNo))

            striptno = striptno.Replace("[Date]", DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))

            ' The batch number goes into an extra filter clause with single quotes doubled, e.g.
            ' O'B becomes O''B, so the value stays inside the quoted literal; both date arguments
            ' are the current time.
            dt_batch = objBLLInsurance.GetBatchDetails(CStr(currentDate), CStr(currentDate), "", "", "", "NoFilter", " AND INS_ECLAIMSUB.INN_SUBNO='" & Replace(BatchNo, "'", "''") & "' ", "")
            Dim strTPADetail As String = ""

            If dt_batch.Rows(0)("TPA_NAME").ToString.Trim.Length > 0 Then

                If dt_batch.Rows(0)("TPA_ADD1").ToString.Trim.Length > 0 Then
                    strTPADetail = strTPADetail & dt_batch.Rows(0)("TPA_ADD1").ToString
                End If
                If dt_batch.Rows(0)("TPA_ADD3").ToString.Trim.Length > 0 Then
                    If strTPADetail = "" Then
                        strTPADetail = strTPADetail & dt_batch.Rows(0)("TPA_ADD3").ToString
                    Else
                        strTPADetail = strTPADetail & "," & dt_batch.Rows(0)("TPA_ADD3").ToString
                    End If
                End If
            Else
                If dt_batch.Rows(0)("INC_ADD1").ToString.Trim.Length > 0 Then
                    strTPADetail = strTPADetail & dt_batch.Rows(0)("INC_ADD1").ToString
                End If
                If dt_batch.Rows(0)("INC_ADD2").ToString.Trim.Length > 0 Then
                    If strTPADetail = "" Then
                        strTPADetail = strTPADetail & dt_batch.Rows(0)("INC_ADD2").ToString
                    Else
                        strTPADetail = strTPADetail & "," & dt_batch.Rows(0)("INC_ADD2").ToString
                    End If
                End If
            End If

            ' Mode "DetailsMax" blanks the letter text and uses the heading "Bill Details"; every
            ' other mode fills the full letter body.
            If mode <> "DetailsMax" Then
                striptno = striptno.Replace("[Content1]", "")
                ' Officer, phone and email come from the hospital fields set in Page_Load; the fax
                ' token gets a single space.
                striptno = striptno.Replace("[Officer]", _HosName)
                striptno = striptno.Replace("[Mobile]", _HosPhoneNum)
                striptno = striptno.Replace("[Fax]", " ")
                striptno = striptno.Replace("[Email]", _HosEmail)
                ' The closing paragraph reuses the hospital name, <br>-joined address, phone and
                ' email gathered in Page_Load.
                striptno = striptno.Replace("[Content2]", "If you need any information/clarification concerning enclosed bill ,please do not hesitate to ring or write to the undersigned Assuring you of our best and prompt services and co-operation at all times.Thanking you in anticipation of an early payment.<br><br>Yours Sincerely,<br><br>" & _HosName & "<br>" & _HosAddress & "<br>Phone : " & _HosPhoneNum & "<br>Email : " & _HosEmail & "")
                If dt_batch.Rows(0)("TPA_NAME").ToString.Trim.Length > 0 Then
                    ' When the batch has a TPA, its upper-cased name fills the heading, [TPA] and
                    ' the recipient block.
                    striptno = striptno.Replace("[Head]", "I.P.D Claim For Credit Bills : " & StrConv(dt_batch.Rows(0)("TPA_NAME").ToString, VbStrConv.Uppercase))
                    striptno = striptno.Replace("[TPA]", StrConv(dt_batch.Rows(0)("TPA_NAME").ToString, VbStrConv.Uppercase))
                    striptno = striptno.Replace("[Address]", " TO <br>CLAIM DEPARTMENT <br>" & StrConv(dt_batch.Rows(0)("TPA_NAME").ToString, VbStrConv.Uppercase) & "<br>" & StrConv(strTPADetail, VbStrConv.Uppercase) & "")

                Else
                    ' Without a TPA the insurance company description is used instead and
                    ' [Insurance] is filled; in this branch [TPA] is left unreplaced.
                    striptno = striptno.Replace("[Head]", "I.P.D Claim For Credit Bills : " & StrConv(dt_batch.Rows(0)("INC_DESC").ToString, VbStrConv.Uppercase))
                    striptno = striptno.Replace("[Insurance]", StrConv(dt_batch.Rows(0)("INC_DESC").ToString, VbStrConv.Uppercase))
                    striptno = striptno.Replace("[Address]", " TO <br>CLAIM DEPARTMENT <br>" & StrConv(dt_batch.Rows(0)("INC_DESC").ToString, VbStrConv.Uppercase) & "<br>" & StrConv(strTPADetail, VbStrConv.Uppercase) & "")
                End If
            Else

                striptno = striptno.Replace("[Address]", "")
                striptno = striptno.Replace("[Content1]", "")
                striptno = striptno.Replace("[Content2]", "")
                striptno = striptno.Replace("[Head]", "Bill Details")
            End If

            spTitle.InnerText = "Reminder Letter"
            ' Unlike [Date] above, the print date includes the time with an AM/PM marker,
            ' formatted with the invariant culture.
            striptno = striptno.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))

            ' Only Showtable=Y adds the claims table and the [Amount] total; otherwise those
            ' tokens are handled only by the blanking step after this block.
            If Request("Showtable") = "Y" Then

                ' The header is written as a separate table whose column widths are meant to line
                ' up with the row table built below.
                strSb.AppendLine("<table class='TableData' cellspacing='0' cellpadding='4' style='width:100%;'>")
                strSb.AppendLine("<tr  style='vertical-align: middle;height:40px'>")
                strSb.AppendLine("<td height='30'  style='width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("Sl#</strong></td>")
                strSb.AppendLine("<td height='30'  style='width:12%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("I.P.No/<br>Hospital No</strong></td>")
                strSb.AppendLine("<td height='25'  style='color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("Patient Name </strong></td>")
                strSb.AppendLine("<td height='25'  style='width:15%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("UHID/CCN of<br>Insurance Co</strong></td>")
                strSb.AppendLine("<td style='width:8%;text-align:left;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill #</strong></td>")
                strSb.AppendLine("<td style='width:8%;text-align:left;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill Date</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill Amount</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Patient Paid</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Net Amount</strong></td>")
                strSb.AppendLine("</tr>")
                strSb.AppendLine("</table>")

                ' Pending claims are filtered by the session's HoCode and the batch number from
                ' the request.
                dt_1 = objBLLInsurance.GetPendingClaims(Session("HoCode"), "", "", Nothing, Nothing, "", "", "", True, True, True, True, "BP", "", Request("BatchNo"), "", "")
                ' Compute returns DBNull for an empty table, whose ToString is "", so [Amount] is
                ' blanked when there are no claims.
                strMessage = dt_1.Compute("Sum(NETAMOUNT)", "").ToString
                striptno = striptno.Replace("[Amount]", strMessage)

                If dt_1.Rows.Count > 0 And IsNothing(dt_1) = False Then

                    Dim cnt As Integer = 0
                    Dim i As Integer = 0
                    Dim j As Int32
                    Dim dtAdmnUsage As New DataTable
                    Dim str_Admns As String = ""
                    Dim dblsubtotal As Double = 0.0
                    Dim dblgrandtotal As Double = 0.0
                    strSb.AppendLine("<table class='TableData' style='width:100%;'>")
                    For i = 0 To dt_1.Rows.Count - 1
                        strSb.AppendLine("<tr>")
                        strSb.AppendLine("<td class='TableData' style='width:5%;text-align:left'>" & i + 1 & "</td>")
                        ' The admission number, when present, is shown above the patient number as
                        ' "IPNO/<br>PTNO"; otherwise only the patient number appears.
                        If dt_1.Rows(i)("IPNO").ToString.Trim.Length > 0 Then
                            strSb.AppendLine("<td class='TableData'style='width:12%;white-space:normal;' >" & dt_1.Rows(i)("IPNO").ToString & "/<br>" & dt_1.Rows(i)("PTNO").ToString & "</td>")
                        Else
                            strSb.AppendLine("<td class='TableData'style='width:12%;white-space:normal;' >" & dt_1.Rows(i)("PTNO").ToString & "</td>")
                        End If
                        strSb.AppendLine("<td class='TableData'style='white-space:normal;' >" & StrConv(dt_1.Rows(i)("PATIENTNAME").ToString, VbStrConv.ProperCase) & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:15%;white-space:normal;' >" & dt_1.Rows(i)("POCODE").ToString & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:8%;white-space:normal;' >" & dt_1.Rows(i)("OPNO").ToString & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:8%;white-space:normal;' >" & dt_1.Rows(i)("OPDATE").ToString & "</td>")
                        ' Bill amount, patient-paid and due amounts each go through Val and
                        ' "#0.00", so a non-numeric value prints as "0.00".
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("NETAMOUNT").ToString), "#0.00") & "</td>")
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("RPN_PTPAYABLE").ToString), "#0.00") & "</td>")
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("DUEAMOUNT").ToString), "#0.00") & "</td>")

                        strSb.AppendLine("</tr>")
                    Next
                    strSb.AppendLine("</tr>")
                    strSb.AppendLine("</table>")
                    ' Both the header table and the rows table fill [Summary]; the builder is then
                    ' cleared for reuse.
                    striptno = striptno.Replace("[Summary]", strSb.ToString)
                    strSb.Clear()
                    ' This is an intermediate write; the final assignment below replaces it once
                    ' [Content3] is filled, and it is what stays visible if reading the letter
                    ' file fails.
                    PrintAreaDiv.InnerHtml = striptno
                End If

            End If

            ' Removes [Summary] when no table was inserted; after a successful insert the token is
            ' already gone and this does nothing.
            striptno = striptno.Replace("[Summary]", "")


            ' The letter body comes from a text file named by the session id, the literal
            ' "ReminderLetter" and Sno, e.g. SSessionid "abc" and Sno "3" give
            ' ReportFolder\abcReminderLetter3.txt under the current page's folder.
            Dim Sno As String = Request.QueryString("Sno")
            Dim Sessionid As String = Request.QueryString("SSessionid")
            Dim path As String = Server.MapPath(".") & "\ReportFolder\"
            Dim reportFolder As String = System.IO.Path.GetFullPath(path)
            ' GetFullPath resolves relative segments such as "..", so the comparison below sees
            ' the real target path.
            path = System.IO.Path.GetFullPath(path & Sessionid & "ReminderLetter" & Sno & ".txt")
            ' A resolved path outside ReportFolder throws, which the catch block logs; the letter
            ' then keeps only what was written to the print area earlier.
            If Not path.StartsWith(reportFolder, StringComparison.OrdinalIgnoreCase) Then
                Throw New UnauthorizedAccessException("Invalid report file path.")
            End If
            ' A missing file also throws here into the catch block.
            Dim lines As String() = IO.File.ReadAllLines(path)

            ' Lines are joined with no separator, so the file's line breaks are dropped and only
            ' markup inside the file controls layout.
            striptno = striptno.Replace("[Content3]", String.Join("", lines))

            strSb.Clear()
            PrintAreaDiv.InnerHtml = striptno
            ' The final HTML is kept in view state and the Literal as well as the print area, so
            ' the same markup is held in three places.
            ViewState("FileData") = striptno
            literaldata.Text = striptno

        Catch ex As Exception

            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                       " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the insurance cover letter for a claim batch: fills batch and recipient details,
    ''' picks the recipient from TPA, insurance company or customer, and appends a pending-claims
    ''' table for either one customer or the whole batch. Exceptions are logged, and the print area
    ''' is only set once a table of claims has been built.
    ''' </summary>
    Private Sub loadCoverLetter()

        Dim dt_1 As New DataTable
        Dim dt_batch As New DataTable
        Dim striptno As String = ""
        Dim objBLLInsurance As New Domain.InsuranceBLL()
        Dim objDto As New FeedBackFormDto
        Dim objCriteria As New Criteria
        Dim strMessage As String = ""
        Dim strSb As New System.Text.StringBuilder
        Dim currentDate As DateTime = DateTime.Now
        Dim objGenFun = New GenFunction()
        Dim mode As String = Request("Mode")
        strSb.Append("")
        Dim strpath As String
        Dim list As List(Of FeedBackFormDetlDto) = New List(Of FeedBackFormDetlDto)()

        Try

            ' Mode "Min" hides the toolbar and adds a small top margin to the print area.
            If mode = "Min" Then
                divTools.Visible = False
                PrintAreaDiv.Attributes.Add("style", "margin-top:1%")
            End If

            strpath = Server.MapPath("~") & "\html\"
            Dim obj As New FileInfo(strpath & "InsuranceCoverLetter.html")
            Dim _sr As StreamReader = obj.OpenText
            striptno = _sr.ReadToEnd()
            striptno = Server.HtmlDecode(striptno)
            _sr.Close()
            _genFun.HospitalInformation(striptno, "")

            Dim strBatchNo As String = ""
            Dim BatchNo = Request("BatchNo")
            striptno = striptno.Replace("[ClaimNo]", Server.HtmlEncode(BatchNo))
            striptno = striptno.Replace("[TranNo]", Server.HtmlEncode(BatchNo))

            striptno = striptno.Replace("[Date]", DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))

            dt_batch = objBLLInsurance.GetBatchDetails(CStr(currentDate), CStr(currentDate), "", "", "", "NoFilter", " AND INS_ECLAIMSUB.INN_SUBNO='" & Replace(BatchNo, "'", "''") & "' ", "")
            Dim strTPADetail As String = ""

            If dt_batch.Rows(0)("TPA_NAME").ToString.Trim.Length > 0 Then

                If dt_batch.Rows(0)("TPA_ADD1").ToString.Trim.Length > 0 Then
                    strTPADetail = strTPADetail & dt_batch.Rows(0)("TPA_ADD1").ToString
                End If
                If dt_batch.Rows(0)("TPA_ADD3").ToString.Trim.Length > 0 Then
                    If strTPADetail = "" Then
                        strTPADetail = strTPADetail & dt_batch.Rows(0)("TPA_ADD3").ToString
                    Else
                        strTPADetail = strTPADetail & "," & dt_batch.Rows(0)("TPA_ADD3").ToString
                    End If
                End If
            Else
                If dt_batch.Rows(0)("INC_ADD1").ToString.Trim.Length > 0 Then
                    strTPADetail = strTPADetail & dt_batch.Rows(0)("INC_ADD1").ToString
                End If
                If dt_batch.Rows(0)("INC_ADD2").ToString.Trim.Length > 0 Then
                    If strTPADetail = "" Then
                        strTPADetail = strTPADetail & dt_batch.Rows(0)("INC_ADD2").ToString
                    Else
                        strTPADetail = strTPADetail & "," & dt_batch.Rows(0)("INC_ADD2").ToString
                    End If
                End If
            End If

            ' Unlike the reminder letter, [Content1] gets an opening salutation here.
            If mode <> "DetailsMax" Then
                striptno = striptno.Replace("[Content1]", "Dear Sir <br>Kindly find enclosed here with our listed bill for payment.")
                striptno = striptno.Replace("[Officer]", _HosName)
                striptno = striptno.Replace("[Mobile]", _HosPhoneNum)
                striptno = striptno.Replace("[Fax]", " ")
                striptno = striptno.Replace("[Email]", _HosEmail)
                striptno = striptno.Replace("[Content2]", "If you need any information/clarification concerning enclosed bill ,please do not hesitate to ring or write to the undersigned Assuring you of our best and prompt services and co-operation at all times.Thanking you in anticipation of an early payment.<br><br>Yours Sincerely,<br><br>" & _HosName & "<br>" & _HosAddress & "<br>Phone : " & _HosPhoneNum & "<br>Email : " & _HosEmail & "")
                ' The recipient is chosen in priority order TPA, insurance company, customer; if
                ' all three names are blank, none of [Head], [Address] or [Customer] is replaced.
                If dt_batch.Rows(0)("TPA_NAME").ToString.Trim.Length > 0 Then
                    striptno = striptno.Replace("[Head]", "I.P.D Claim For Credit Bills : " & StrConv(dt_batch.Rows(0)("TPA_NAME").ToString, VbStrConv.Uppercase))
                    striptno = striptno.Replace("[TPA]", StrConv(dt_batch.Rows(0)("TPA_NAME").ToString, VbStrConv.Uppercase))
                    striptno = striptno.Replace("[Address]", " TO <br>CLAIM DEPARTMENT <br>" & StrConv(dt_batch.Rows(0)("TPA_NAME").ToString, VbStrConv.Uppercase) & "<br>" & StrConv(strTPADetail, VbStrConv.Uppercase) & "")
                    ' [Customer] is filled with the upper-cased customer name in each of the three
                    ' branches.
                    striptno = striptno.Replace("[Customer]", " " & StrConv(dt_batch.Rows(0)("CUC_CUST").ToString, VbStrConv.Uppercase) & "")
                ElseIf dt_batch.Rows(0)("INC_DESC").ToString.Trim.Length > 0 Then
                    striptno = striptno.Replace("[Head]", "I.P.D Claim For Credit Bills : " & StrConv(dt_batch.Rows(0)("INC_DESC").ToString, VbStrConv.Uppercase))
                    striptno = striptno.Replace("[Insurance]", StrConv(dt_batch.Rows(0)("INC_DESC").ToString, VbStrConv.Uppercase))
                    striptno = striptno.Replace("[Address]", " TO <br>CLAIM DEPARTMENT <br>" & StrConv(dt_batch.Rows(0)("INC_DESC").ToString, VbStrConv.Uppercase) & "<br>" & StrConv(strTPADetail, VbStrConv.Uppercase) & "")
                    striptno = striptno.Replace("[Customer]", " " & StrConv(dt_batch.Rows(0)("CUC_CUST").ToString, VbStrConv.Uppercase) & "")
                ElseIf dt_batch.Rows(0)("CUC_CUST").ToString.Trim.Length > 0 Then
                    striptno = striptno.Replace("[Head]", "I.P.D Claim For Credit Bills : " & StrConv(dt_batch.Rows(0)("CUC_CUST").ToString, VbStrConv.Uppercase))
                    ' With only a customer, [Insurance] is blanked and the recipient block uses
                    ' the customer name.
                    striptno = striptno.Replace("[Insurance]", "")
                    striptno = striptno.Replace("[Address]", " TO <br>CLAIM DEPARTMENT <br>" & StrConv(dt_batch.Rows(0)("CUC_CUST").ToString, VbStrConv.Uppercase) & "<br>" & StrConv(strTPADetail, VbStrConv.Uppercase) & "")
                    striptno = striptno.Replace("[Customer]", " " & StrConv(dt_batch.Rows(0)("CUC_CUST").ToString, VbStrConv.Uppercase) & "")
                End If
            Else
                striptno = striptno.Replace("[Address]", "")
                striptno = striptno.Replace("[Content1]", "")
                striptno = striptno.Replace("[Content2]", "")
                striptno = striptno.Replace("[Head]", "Bill Details")
            End If

            spTitle.InnerText = "Cover Letter"

            ' A custcode in the request switches to a per-customer claims list with an extra
            ' Customer column; without one, all pending claims of the batch are listed.
            Dim strCustCode As String = Request("custcode")
            If strCustCode <> "" Then
                striptno = striptno.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))

                ' The header table here has ten columns, one more than the general list, to hold
                ' the Customer column.
                strSb.AppendLine("<table class='TableData' cellspacing='0' cellpadding='4' style='width:100%;'>")
                strSb.AppendLine("<tr  style='vertical-align: middle;height:40px'>")
                strSb.AppendLine("<td height='30'  style='width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("Sl#</strong></td>")
                strSb.AppendLine("<td height='30'  style='width:12%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("I.P.No/<br>Hospital No</strong></td>")
                strSb.AppendLine("<td height='25'  style='width:8%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("Patient Name </strong></td>")
                strSb.AppendLine("<td height='25'  style='width:15%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("UHID/CCN of<br>Insurance Co</strong></td>")
                strSb.AppendLine("<td height='25'  style='width:15%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("Customer</strong></td>")
                strSb.AppendLine("<td style='width:8%;text-align:left;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill #</strong></td>")
                strSb.AppendLine("<td style='width:8%;text-align:left;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill Date</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill Amount</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Patient Paid</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Net Amount</strong></td>")
                strSb.AppendLine("</tr>")
                strSb.AppendLine("</table>")


                ' [Content3] is blanked here, whereas the reminder letter fills it from a saved
                ' file.
                striptno = striptno.Replace("[Content3]", "")
                dt_1 = objBLLInsurance.GetCust_PendingClaims(Session("HoCode"), strCustCode, Nothing, Nothing, "", "", "", True, True, True, True, "BP", "", Request("BatchNo"), "")
                ' An empty result makes Compute return DBNull, so [Amount] becomes "".
                strMessage = dt_1.Compute("Sum(NETAMOUNT)", "").ToString
                striptno = striptno.Replace("[Amount]", strMessage)

                ' The print area is assigned only inside this block, so a customer with no pending
                ' claims leaves the print area without any letter output.
                If dt_1.Rows.Count > 0 And IsNothing(dt_1) = False Then
                    Dim cnt As Integer = 0
                    Dim i As Integer = 0
                    Dim j As Int32
                    Dim dtAdmnUsage As New DataTable
                    Dim str_Admns As String = ""
                    Dim dblsubtotal As Double = 0.0
                    Dim dblgrandtotal As Double = 0.0
                    strSb.AppendLine("<table class='TableData' style='width:100%;'>")
                    For i = 0 To dt_1.Rows.Count - 1
                        strSb.AppendLine("<tr>")
                        strSb.AppendLine("<td class='TableData' style='width:5%;text-align:left'>" & i + 1 & "</td>")

                        If dt_1.Rows(i)("IPNO").ToString.Trim.Length > 0 Then
                            strSb.AppendLine("<td class='TableData'style='width:12%;white-space:normal;' >" & dt_1.Rows(i)("IPNO").ToString & "/<br>" & dt_1.Rows(i)("PTNO").ToString & "</td>")
                        Else
                            strSb.AppendLine("<td class='TableData'style='width:12%;white-space:normal;' >" & dt_1.Rows(i)("PTNO").ToString & "</td>")
                        End If
                        strSb.AppendLine("<td class='TableData'style='width:8%;white-space:normal;' >" & StrConv(dt_1.Rows(i)("PATIENTNAME").ToString, VbStrConv.ProperCase) & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:15%;white-space:normal;' >" & dt_1.Rows(i)("POCODE").ToString & "</td>")
                        ' Customer names are shown as returned by the query, without case
                        ' conversion.
                        strSb.AppendLine("<td class='TableData'style='width:15%;white-space:normal;' >" & dt_1.Rows(i)("Customer").ToString & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:8%;white-space:normal;' >" & dt_1.Rows(i)("OPNO").ToString & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:8%;white-space:normal;' >" & dt_1.Rows(i)("OPDATE").ToString & "</td>")
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("NETAMOUNT").ToString), "#0.00") & "</td>")
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("RPN_PTPAYABLE").ToString), "#0.00") & "</td>")
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("DUEAMOUNT").ToString), "#0.00") & "</td>")

                        strSb.AppendLine("</tr>")
                    Next
                    strSb.AppendLine("</tr>")
                    strSb.AppendLine("</table>")
                    striptno = striptno.Replace("[Summary]", strSb.ToString)
                    strSb.Clear()
                    PrintAreaDiv.InnerHtml = striptno
                End If

            Else

                striptno = striptno.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))

                strSb.AppendLine("<table class='TableData' cellspacing='0' cellpadding='4' style='width:100%;'>")
                strSb.AppendLine("<tr  style='vertical-align: middle;height:40px'>")
                strSb.AppendLine("<td height='30'  style='width:5%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("Sl#</strong></td>")
                strSb.AppendLine("<td height='30'  style='width:12%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("I.P.No/<br>Hospital No</strong></td>")
                strSb.AppendLine("<td height='25'  style='color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("Patient Name </strong></td>")
                strSb.AppendLine("<td height='25'  style='width:15%;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                strSb.AppendLine("<strong style='float:left'>")
                strSb.AppendLine("UHID/CCN of<br>Insurance Co</strong></td>")
                strSb.AppendLine("<td style='width:8%;text-align:left;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill #</strong></td>")
                strSb.AppendLine("<td style='width:8%;text-align:left;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill Date</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Bill Amount</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Patient Paid</strong></td>")
                strSb.AppendLine("<td style='width:12%;text-align:right;color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'><strong >")
                strSb.AppendLine("Net Amount</strong></td>")
                strSb.AppendLine("</tr>")
                strSb.AppendLine("</table>")


                ' Same as the customer branch: [Content3] is cleared before the claims are
                ' fetched.
                striptno = striptno.Replace("[Content3]", "")
                ' The general list uses the same pending-claims query and batch filter as the
                ' reminder letter.
                dt_1 = objBLLInsurance.GetPendingClaims(Session("HoCode"), "", "", Nothing, Nothing, "", "", "", True, True, True, True, "BP", "", Request("BatchNo"), "", "")
                strMessage = dt_1.Compute("Sum(NETAMOUNT)", "").ToString
                striptno = striptno.Replace("[Amount]", strMessage)

                ' As in the customer branch, no rows means the print area is never assigned.
                If dt_1.Rows.Count > 0 And IsNothing(dt_1) = False Then

                    Dim cnt As Integer = 0
                    Dim i As Integer = 0
                    Dim j As Int32
                    Dim dtAdmnUsage As New DataTable
                    Dim str_Admns As String = ""
                    Dim dblsubtotal As Double = 0.0
                    Dim dblgrandtotal As Double = 0.0
                    strSb.AppendLine("<table class='TableData' style='width:100%;'>")
                    For i = 0 To dt_1.Rows.Count - 1
                        strSb.AppendLine("<tr>")
                        strSb.AppendLine("<td class='TableData' style='width:5%;text-align:left'>" & i + 1 & "</td>")
                        If dt_1.Rows(i)("IPNO").ToString.Trim.Length > 0 Then
                            strSb.AppendLine("<td class='TableData'style='width:12%;white-space:normal;' >" & dt_1.Rows(i)("IPNO").ToString & "/<br>" & dt_1.Rows(i)("PTNO").ToString & "</td>")
                        Else
                            strSb.AppendLine("<td class='TableData'style='width:12%;white-space:normal;' >" & dt_1.Rows(i)("PTNO").ToString & "</td>")
                        End If
                        strSb.AppendLine("<td class='TableData'style='white-space:normal;' >" & StrConv(dt_1.Rows(i)("PATIENTNAME").ToString, VbStrConv.ProperCase) & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:15%;white-space:normal;' >" & dt_1.Rows(i)("POCODE").ToString & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:8%;white-space:normal;' >" & dt_1.Rows(i)("OPNO").ToString & "</td>")
                        strSb.AppendLine("<td class='TableData'style='width:8%;white-space:normal;' >" & dt_1.Rows(i)("OPDATE").ToString & "</td>")
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("NETAMOUNT").ToString), "#0.00") & "</td>")
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("RPN_PTPAYABLE").ToString), "#0.00") & "</td>")
                        strSb.AppendLine("<td class='TableData'style='text-align:right;width:12%;white-space:normal;' >" & Format(Val(dt_1.Rows(i)("DUEAMOUNT").ToString), "#0.00") & "</td>")

                        strSb.AppendLine("</tr>")
                    Next
                    strSb.AppendLine("</tr>")
                    strSb.AppendLine("</table>")
                    striptno = striptno.Replace("[Summary]", strSb.ToString)
                    strSb.Clear()
                    PrintAreaDiv.InnerHtml = striptno
                End If

            End If




        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                    " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Registers a client script block under a key built from the current second plus a random
    ''' number, so several scripts registered in the same second normally get distinct keys. When
    ''' addScriptTag is True the script is wrapped in a jQuery document-ready handler; the final
    ''' True argument makes ASP.NET add the script tags.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then Script = "$(document).ready(function() {   " + Script + "});"
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, (DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500)), Script, True)
    End Sub

    ''' <summary>
    ''' Fills patient tokens from the patient whose number is in Request("PT_NO"), then always sets
    ''' the print date and form name; it always returns True.
    ''' </summary>
    Private Function PatientDetails(ByRef _FileData As String) As Boolean
        Dim objBllpatient As New Domain.PatientBLL
        Dim dtpatient As New DataTable
        Dim objPatient As New Criteria
        dtpatient = objBllpatient.GetPatientById(Request("PT_NO"), "", "", "", "")
        ' If the lookup returns Nothing, the patient tokens are left as they are and only the
        ' print date and form name are filled.
        If Not IsNothing(dtpatient) Then
            If dtpatient.Rows.Count > 0 Then

                _FileData = _FileData.Replace("[CurDate]", Date.Today().Date().ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
                _FileData = _FileData.Replace("[PatientID]", dtpatient.Rows(0)("PT_NO"))
                ' Dots are stripped from the title before ". " is added, and the whole string is
                ' proper-cased, e.g. title "MR." and name "TEST NAME" give "Mr. Test Name".
                _FileData = _FileData.Replace("[PatientName]", StrConv(dtpatient.Rows(0)("PTC_TITLE").ToString.Replace(".", "") & ". " & dtpatient.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase))

                ' The comma is used only when both lines are non-null; otherwise the two ToString
                ' results are simply joined, and DBNull contributes "".
                If Not IsDBNull(dtpatient.Rows(0)("PTC_LOADD1")) And Not IsDBNull(dtpatient.Rows(0)("PTC_LOADD2")) Then
                    _FileData = _FileData.Replace("[Address1]", dtpatient.Rows(0)("PTC_LOADD1").ToString & "," & dtpatient.Rows(0)("PTC_LOADD2").ToString)
                Else
                    _FileData = _FileData.Replace("[Address1]", dtpatient.Rows(0)("PTC_LOADD1").ToString & dtpatient.Rows(0)("PTC_LOADD2").ToString)
                End If
                If (Not IsDBNull(dtpatient.Rows(0)("PTC_LOADD3"))) And Not IsDBNull(dtpatient.Rows(0)("PTC_LOADD4")) Then
                    _FileData = _FileData.Replace("[Address2]", dtpatient.Rows(0)("PTC_LOADD3").ToString & "," & dtpatient.Rows(0)("PTC_LOADD4").ToString)
                Else
                    _FileData = _FileData.Replace("[Address2]", dtpatient.Rows(0)("PTC_LOADD3").ToString & dtpatient.Rows(0)("PTC_LOADD4").ToString)
                End If
                ' The single-letter sex code is turned into a word by GetGender.
                _FileData = _FileData.Replace("[Sex]", GetGender(dtpatient.Rows(0)("PTC_SEX")))
                _FileData = _FileData.Replace("[Age]", dtpatient.Rows(0)("PtAge").ToString)
                Dim _strdob As String
                If IsDBNull(dtpatient.Rows(0)("PTD_DOB")) Then
                    _strdob = ""
                Else
                    ' Date of birth is converted with CDate and printed as day/month/year with the
                    ' invariant culture; DBNull prints as empty.
                    _strdob = CDate(dtpatient.Rows(0)("PTD_DOB")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                End If

                _FileData = _FileData.Replace("[DOB]", _strdob)
                _FileData = _FileData.Replace("[Email]", dtpatient.Rows(0)("PTC_EMAIL").ToString)
                _FileData = _FileData.Replace("[Mobile]", dtpatient.Rows(0)("PTC_MOBILE").ToString)


            Else
                ' With no matching patient the form is left blank for handwriting, and [Sex]
                ' becomes two unchecked checkboxes.
                _FileData = _FileData.Replace("[PatientID]", "")
                _FileData = _FileData.Replace("[PatientName]", "")
                _FileData = _FileData.Replace("[Address1]", "")
                _FileData = _FileData.Replace("[Address2]", "")
                _FileData = _FileData.Replace("[Sex]", "Male <input  type='checkbox' />  Female <input  type='checkbox' />   ")
                _FileData = _FileData.Replace("[Age]", "")
                _FileData = _FileData.Replace("[DOB]", "")
                _FileData = _FileData.Replace("[Email]", "")
                _FileData = _FileData.Replace("[Mobile]", "")
            End If
        End If

        _FileData = _FileData.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
        _FileData = _FileData.Replace("[FormName]", "Patient Feed Back Form")
        Return True
    End Function

    ''' <summary>
    ''' Leaving this override empty skips the base check that throws when a server control renders
    ''' outside a runat=server form, which lets controls be rendered to a string.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
        ' Tell WebForms this page can return anything
    End Sub

    ''' <summary>
    ''' Builds a bound grid column from the given field name, header, format string and visibility,
    ''' applying the same horizontal alignment to both the header and the item cells.
    ''' </summary>
    Private Function CreateBoundField(ByVal strData As String, ByVal strHeader As String, ByVal strFormat As String, ByVal Align As HorizontalAlign, ByVal boolVisible As Boolean) As System.Web.UI.WebControls.BoundField
        Dim BoundField As New System.Web.UI.WebControls.BoundField
        BoundField.DataField = strData
        BoundField.HeaderText = strHeader
        BoundField.DataFormatString = strFormat
        BoundField.ItemStyle.HorizontalAlign = Align
        BoundField.HeaderStyle.HorizontalAlign = Align
        BoundField.Visible = boolVisible
        Return BoundField
    End Function

    ''' <summary>
    ''' Builds the pre-approval request list for a date range, status, insurance company and TPA in
    ''' the shared InsurancePrint template. On failure it logs the error and registers a client-side
    ''' error message.
    ''' </summary>
    Private Sub INS_PREAPPROVAL(ByVal tdate As String, ByVal fdate As String, ByVal status As String, ByVal insurance As String, ByVal tpa As String)


        Dim dt As DataTable
        Dim fromDate As Date
        Dim Todate As Date
        Dim objBll_insapproval As Domain.InsuranceBLL

        Dim objGenFun As New GenFunction

        objBll_insapproval = New Domain.InsuranceBLL

        dt = New DataTable
        Dim objsb As StringBuilder = New StringBuilder
        Dim _FileData As String = ""
        Try

            Dim strHtmlPath As String
            strHtmlPath = Server.MapPath("~") & "\Insurance\html\"
            Dim _File As New FileInfo(strHtmlPath & "InsurancePrint.htm")
            Dim _FileReader As StreamReader = _File.OpenText
            _FileData = Server.HtmlDecode(_FileReader.ReadToEnd())
            _FileReader.Close()

            _genFun.HospitalInformation(_FileData, "")

            ' Parsed as day/month/year into the Date locals; the results of ConvertToDate are not
            ' checked.
            objGenFun.ConvertToDate(fdate, fromDate, "dd/MM/yyyy")
            objGenFun.ConvertToDate(tdate, Todate, "dd/MM/yyyy")


            ' Format with "dd/MMM/yyyy" prints the month as its abbreviated name in the current
            ' culture.
            _FileData = _FileData.Replace("[Heading]", "Pre Approval Request Lists from  " & Format(fromDate, "dd/MMM/yyyy") & " To " & Format(Todate, "dd/MMM/yyyy"))
            _FileData = _FileData.Replace("[CurDate]", DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))

            Dim _objBLLUserProfile As New Domain.UserProfileBLL
            Dim _dtUser As DataTable
            _dtUser = _objBLLUserProfile.GetDatatable("")
            ' The user list is filtered by the session's UserCode; if no user matches, indexing
            ' (0) throws into the catch block.
            Dim strUserName = _dtUser.Select("[UserCode]='" & Session("UserCode") & "'")(0)("UserName")
            _FileData = _FileData.Replace("[EnterBy]", strUserName)
            _FileData = _FileData.Replace("[SubHead]", "")

            ' The empty final argument is passed as-is to the pre-approval query.
            dt = objBll_insapproval.GetPreapprovalRequestList(fromDate, Todate, status, insurance, tpa, "")

            objsb.AppendLine("<div id='DivDashBoardOP' class='' style='margin-top: 4%;width: 98%;height: auto;'' >")
            objsb.AppendLine("   " & vbTab & "<div id='DivOutPatListPending'  style='overflow: hidden;height: auto;'  >")
            objsb.AppendLine(" <table  id='TblPreApprovalList' width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable'  >")
            objsb.AppendLine("    <thead>")
            objsb.AppendLine("       <tr>")
            objsb.AppendLine("           <th>Sl#</th>")
            objsb.AppendLine("           <th>Patient No.</th>")
            objsb.AppendLine("           <th>Patient Name</th>")
            objsb.AppendLine("           <th>TPA</th>")
            objsb.AppendLine("           <th>Insurance</th>")
            objsb.AppendLine("           <th>Policy</th>")
            objsb.AppendLine("           <th>Policy/Card No.</th>")
            objsb.AppendLine("           <th>Requested Date</th>")
            objsb.AppendLine("           <th>Requested Amount</th>")
            objsb.AppendLine("           <th>Status</th>")
            objsb.AppendLine("       </tr>")
            objsb.AppendLine("    </thead>")
            objsb.AppendLine("    <tbody>")
            ' With no rows, one message row spans all ten columns of the header.
            If (dt.Rows.Count > 0) Then
                For i As Integer = 0 To dt.Rows.Count - 1

                    ' Rows whose exstatus is "Extended" are highlighted with a light yellow
                    ' background.
                    If (dt.Rows(i)("exstatus").ToString() = "Extended") Then
                        objsb.AppendLine("       <tr style='background-color:lightyellow;'>")
                    Else
                        objsb.AppendLine("       <tr>")
                    End If
                    objsb.AppendLine("           <td>" & (i + 1) & "</td>")
                    objsb.AppendLine("           <td>" & dt.Rows(i)("patientno").ToString() & "</td>")
                    objsb.AppendLine("           <td>" & dt.Rows(i)("patientname").ToString() & "</td>")
                    objsb.AppendLine("           <td>" & dt.Rows(i)("tpa").ToString() & "</td>")
                    objsb.AppendLine("           <td>" & dt.Rows(i)("insurance").ToString() & "</td>")
                    objsb.AppendLine("           <td>" & dt.Rows(i)("PolicyName").ToString() & "</td>")
                    objsb.AppendLine("           <td>" & dt.Rows(i)("PolicyNo").ToString() & "</td>")
                    objsb.AppendLine("           <td>" & dt.Rows(i)("ReqDate").ToString() & " </td>")
                    ' The requested amount is right-aligned and formatted with two decimals
                    ' through Val; non-numeric text prints as "0.00".
                    objsb.AppendLine("           <td style='text-align:right;padding-right: 6%;' >" & Format(Val(dt.Rows(i)("PreReqAmt").ToString()), "#0.00") & "</td>")
                    objsb.AppendLine("           <td>" & dt.Rows(i)("status").ToString() & "</td>")
                    objsb.AppendLine("       </tr>")
                Next
            Else
                objsb.AppendLine("       <tr>")
                objsb.AppendLine("           <td colspan='10' style='text-align:center' > No Pre Approval Request To Display.</td>")
                objsb.AppendLine("       </tr>")
            End If
            objsb.AppendLine("    </tbody>")
            objsb.AppendLine(" </table>")
            objsb.AppendLine("</div>")

            objsb.AppendLine("</div>")

            _FileData = _FileData.Replace("[Report]", objsb.ToString)
            _FileData = _FileData.Replace("[SubHead]", "")
            PrintAreaDiv.InnerHtml = _FileData
            PrintAreaDiv.Visible = True

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                       " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Unlike most routines on this page, this one also shows an error on the client,
            ' through GenFunction's RunScript rather than the page's own RunScript.
            objGenFun.RunScript(Me, "ShowError('Error','Something Wrong Happens ')", True)
        End Try
    End Sub
    ''' <summary>
    ''' Lists procedure requests in a date range with one row per request and one line per
    ''' procedure, and derives an overall status from the request's close code and its procedures'
    ''' approval marks. Requests whose filtered procedure list is empty are left out.
    ''' </summary>
    Private Sub INS_PSRequestPRO(ByVal fromDate As String, ByVal todate As String, Optional ByVal Status As String = "All",
                                Optional ByVal TPA As String = "", Optional ByVal Insurance As String = "", Optional ByVal ppage As String = "", Optional ByVal ptno As String = "")

        Dim _genFun As New GenFunction
        Dim objBLLInsurance As New Domain.InsuranceBLL()
        Dim obj_insptn As New Domain.OutPatientBLL()
        Dim objBLLSetting As Domain.SettingsBLL = New Domain.SettingsBLL()
        Dim objAppBll As New Domain.AppointmentBLL
        Dim dtAppts As New DataTable
        Dim objDoctor As New Domain.DoctorBLL


        ' This local hides the page's hospital-name field inside this routine.
        Dim _HosName As String = ""
        Dim Appsett As New HospitalSettingsDto
        Dim i As Integer = 0

        Dim _FileData As String = ""

        Dim objBLLRef As New Domain.ReferenceBLL
        Dim objclsBLLInv As New Domain.InvestigationBLL

        Try
            Dim dt As DataTable
            Dim dt1 As DataTable
            Dim dt2 As DataTable


            dt = New DataTable
            dt1 = New DataTable
            dt2 = New DataTable
            Dim frmdate As Date
            Dim todate1 As Date
            Dim objsb As StringBuilder = New StringBuilder

            ' An empty or unparsable from-date becomes today, and an empty or unparsable to-date
            ' falls back to the from-date, so empty inputs list a single day, today.
            If fromDate = "" Then
                frmdate = Date.Today
            ElseIf Not (_genFun.ConvertToDate(fromDate, frmdate, "dd/MM/yyyy")) Then
                frmdate = Date.Today
            End If

            If todate = "" Then
                todate1 = frmdate
            ElseIf Not (_genFun.ConvertToDate(todate, todate1, "dd/MM/yyyy")) Then
                todate1 = frmdate
            End If
            If Insurance Is Nothing Then
                Insurance = ""
            End If

            Dim strHtmlPath As String
            strHtmlPath = Server.MapPath("~") & "\Insurance\html\"
            Dim filInfo As New FileInfo(strHtmlPath & "InsurancePrint.htm")
            Dim _FileReader As StreamReader = filInfo.OpenText
            _FileData = Server.HtmlDecode(_FileReader.ReadToEnd())
            _FileReader.Close()

            _genFun.HospitalInformation(_FileData, "")


            _FileData = _FileData.Replace("[Heading]", "Procedure Request Lists from  " & Format(frmdate, "dd/MMM/yyyy") & " To " & Format(todate1, "dd/MMM/yyyy"))
            _FileData = _FileData.Replace("[CurDate]", DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))

            Dim _objBLLUserProfile As New Domain.UserProfileBLL
            Dim _dtUser As DataTable
            _dtUser = _objBLLUserProfile.GetDatatable("")
            Dim strUserName = _dtUser.Select("[UserCode]='" & Session("UserCode") & "'")(0)("UserName")
            _FileData = _FileData.Replace("[EnterBy]", strUserName)
            _FileData = _FileData.Replace("[SubHead]", "")

            Dim Refcount As Integer = 0
            ' The request list is fetched with "ALL" for status; the Status argument is applied
            ' later, per request, to its procedure details.
            dt = objBLLInsurance.GetProcedureRequests(frmdate, todate1, "ALL", "Insprereq", TPA, Insurance, ptno, "", "ALL")
            objsb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='margin-top: 4%;width: 100%;height:auto;' >")
            objsb.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='height:auto;'>")
            objsb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable' id='tblOpWaiting'>")
            objsb.AppendLine("    <thead>")
            objsb.AppendLine("      <tr>")
            objsb.AppendLine("        <th style='width:5%;text-align:center'>#</th>")
            objsb.AppendLine("        <th style='width:10%;padding-right: 2%;'>Policy No.</th>")
            objsb.AppendLine("        <th style='width:10%;padding-right: 2%;'>Patient ID</th>")
            objsb.AppendLine("        <th style='width:10%;padding-right: 2%;'>Patient Name</th>")
            objsb.AppendLine("        <th style='width:10%;padding-right: 2%;'>TPA</th>")
            objsb.AppendLine("        <th style='width:10%;padding-right: 2%;'>Insurance</th>")
            objsb.AppendLine("        <th style='width:10%;padding-right: 2%;'>Requested Date</th>")
            objsb.AppendLine("        <th style='width:10%;padding-right: 2%;'>Status</th>")
            objsb.AppendLine("        <th style='width:10%;padding-right: 2%;'>Procedure</th>")
            objsb.AppendLine("        <th style='width:5%;'>Qty</th>")
            objsb.AppendLine("        <th style='width:5%;'>Rate</th>")
            objsb.AppendLine("        <th style='width:10%;  padding-right: 2%;'>Discount</th>")
            objsb.AppendLine("        <th style='width:10%;  padding-right: 2%;'>NetAmount</th>")
            objsb.AppendLine("        <th style='width:10%;'>Proc.Status</th>")
            objsb.AppendLine("        <th style='width:10%;'>Appr/Rej Date</th>")
            objsb.AppendLine("        <th style='width:10%;'>Appr Code</th>")
            objsb.AppendLine("      </tr>")
            objsb.AppendLine("    </thead>")
            objsb.AppendLine("    <tbody>")
            If dt.Rows.Count > 0 Then

                For j As Integer = 0 To dt.Rows.Count - 1
                    Dim Mark As String
                    ' Only requests with at least one procedure matching Status are printed, and
                    ' Refcount numbers the printed rows consecutively, so the numbers skip no
                    ' values even when requests are skipped.
                    dt2 = objBLLInsurance.GetProcedureDetails_pro(dt.Rows(j)("INC_SLNO").ToString, Status, "N")
                    If (dt2.Rows.Count > 0) Then
                        Refcount = Refcount + 1
                        objsb.AppendLine("      <tr>")
                        objsb.AppendLine("      <td style='width:5%;text-align:left'>" & Refcount & "</td>")
                        objsb.AppendLine("      <td style='width:10%;'>" & dt.Rows(j)("INS_POLICYNO").ToString() & "</td>")
                        objsb.AppendLine("      <td style='width:10%;'>" & dt.Rows(j)("PatientNo").ToString() & "</td>")
                        objsb.AppendLine("      <td style='width:10%;'>" & dt.Rows(j)("PTC_PTNAME").ToString() & "</td>")
                        objsb.AppendLine("      <td style='width:5%;'>" & dt.Rows(j)("TPA_NAME").ToString() & "</td>")
                        objsb.AppendLine("      <td style='width:10%;'>" & dt.Rows(j)("INC_DESC").ToString() & "</td>")
                        objsb.AppendLine("      <td style='width:10%;'> " & dt.Rows(j)("INS_DATE").ToString() & "</td>")
                        Dim flag As Integer = 0
                        Dim flag_N As Integer = 0
                        Dim flag_R As Integer = 0
                        ' INC_CLOSE picks the status cell: N is Not Sent, S and Y derive a status
                        ' from the procedure marks, and R, Q, D, I, E and W map to fixed labels;
                        ' DBNull is treated as "".
                        If (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "N") Then
                            objsb.AppendLine("<td style='width:10%;text-align:left;'> Not Sent </td>")
                        ElseIf (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "S") Then
                            ' For sent requests, the three flags record whether any procedure is
                            ' marked Y (approved), N (pending) or R (rejected).
                            dt1 = objBLLInsurance.GetProcedureDetails(IIf(IsDBNull(dt.Rows(j)("INC_SLNO")), "", dt.Rows(j)("INC_SLNO")), "Y,N,R", "N")

                            For k As Integer = 0 To dt1.Rows.Count - 1
                                Mark = IIf(IsDBNull(dt1.Rows(k)("INS_MARK")), "", dt1.Rows(k)("INS_MARK").ToString())
                                If Mark = "Y" Then
                                    flag = 1
                                ElseIf Mark = "N" Then
                                    flag_N = 1
                                ElseIf Mark = "R" Then
                                    flag_R = 1
                                End If
                            Next
                            ' VB's And binds tighter than Or. Y with N gives Partialy Approved; R
                            ' without N gives Completed(R); only Y gives Completed(F); N with R
                            ' and no Y gives Partialy Rejected; only N, or no marks at all, gives
                            ' Sent. Example: marks Y and R set flag=1, flag_R=1 and give
                            ' Completed(R).
                            If flag = 1 And flag_N = 1 And flag_R = 1 Or flag = 1 And flag_N = 1 And flag_R = 0 Then
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Partialy Approved/Pending/Rejected'> Partialy Approved </td>")
                            ElseIf flag = 1 And flag_N = 0 And flag_R = 1 Or flag = 0 And flag_N = 0 And flag_R = 1 Then
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Partially Approved&PartiallyRejected or fully Rejected'> Completed(R) </td>")
                            ElseIf flag = 1 And flag_N = 0 And flag_R = 0 Then
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Fully Approved'> Completed(F) </td>")
                            ElseIf flag = 0 And flag_N = 1 And flag_R = 1 Then
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Partialy Pending/Rejected'> Partialy Rejected </td>")
                            Else
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Sent'> Sent </td>")
                            End If
                        ElseIf (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "Y") Then
                            ' Closed requests use the same flag rules as sent ones; dt1 is cleared
                            ' and then replaced by the new query result.
                            dt1.Clear()
                            dt1 = objBLLInsurance.GetProcedureDetails(IIf(IsDBNull(dt.Rows(j)("INC_SLNO")), "", dt.Rows(j)("INC_SLNO")), "Y,N,R", "N")

                            For k As Integer = 0 To dt1.Rows.Count - 1
                                Mark = IIf(IsDBNull(dt1.Rows(k)("INS_MARK")), "", dt1.Rows(k)("INS_MARK").ToString())
                                If Mark = "Y" Then
                                    flag = 1
                                ElseIf Mark = "N" Then
                                    flag_N = 1
                                ElseIf Mark = "R" Then
                                    flag_R = 1
                                End If
                            Next
                            If flag = 1 And flag_N = 1 And flag_R = 1 Or flag = 1 And flag_N = 1 And flag_R = 0 Then
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Partialy Approved/Pending/Rejected'> Partialy Approved </td>")
                            ElseIf flag = 1 And flag_N = 0 And flag_R = 1 Or flag = 0 And flag_N = 0 And flag_R = 1 Then
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Partially Approved&PartiallyRejected or fully Rejected'> Completed(R) </td>")
                            ElseIf flag = 1 And flag_N = 0 And flag_R = 0 Then
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Fully Approved'> Completed(F) </td>")
                            ElseIf flag = 0 And flag_N = 1 And flag_R = 1 Then
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Partialy Pending/Rejected'> Partialy Rejected </td>")
                            Else
                                objsb.AppendLine("<td style='width:10%;text-align:left;' title='Sent'> Sent </td>")
                            End If
                        ElseIf (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "R") Then
                            objsb.AppendLine("<td style='width:10%;text-align:left;'> Rejected </td>")
                        ElseIf (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "Q") Then
                            objsb.AppendLine("<td style='width:10%;text-align:left;'> Ext. Query Asked </td>")
                        ElseIf (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "D") Then
                            objsb.AppendLine("<td style='width:10%;text-align:left;'> Ext. Query Replied </td>")
                        ElseIf (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "I") Then
                            objsb.AppendLine("<td style='width:10%;text-align:left;'> Int. Query Asked </td>")
                        ElseIf (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "E") Then
                            objsb.AppendLine("<td style='width:10%;text-align:left;'> Int. Query Replied </td>")
                        ElseIf (IIf(IsDBNull(dt.Rows(j)("INC_CLOSE")), "", dt.Rows(j)("INC_CLOSE")) = "W") Then
                            objsb.AppendLine("<td style='width:10%;text-align:left;'> Ext. Query Submitted </td>")
                        End If
                        ' The first procedure shares the request's row; each later procedure
                        ' closes the row and opens a new one with eight empty cells, so its values
                        ' line up under the eight procedure columns of the 16-column header.
                        For i = 0 To dt2.Rows.Count - 1
                            If Not i = 0 Then
                                objsb.AppendLine("      </tr>")
                                objsb.AppendLine("      <tr>")
                                objsb.AppendLine("      <td style='width:5%;text-align:left'></td>")
                                objsb.AppendLine("      <td style='width:10%;'></td>")
                                objsb.AppendLine("      <td style='width:10%;'></td>")
                                objsb.AppendLine("      <td style='width:10%;'></td>")
                                objsb.AppendLine("      <td style='width:5%;'></td>")
                                objsb.AppendLine("      <td style='width:10%;'></td>")
                                objsb.AppendLine("      <td style='width:10%;'></td>")
                                objsb.AppendLine("      <td style='width:10%;'></td>")
                            End If
                            objsb.AppendLine("      <td style='width:15%;white-space:initial'>" & dt2.Rows(i)("PDC_DESC").ToString() & "</td>")
                            objsb.AppendLine("      <td style='width:10%;'>" & dt2.Rows(i)("PRN_QTY").ToString() & "</td>")
                            objsb.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(dt2.Rows(i)("SCN_OPRATE").ToString()), "#0.00") & "</td>")
                            objsb.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(dt2.Rows(i)("SCN_DISCOUNTPER").ToString()), "#0.00") & "</td>")
                            objsb.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(dt2.Rows(i)("NetAmnt").ToString()), "#0.00") & "</td>")
                            objsb.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & dt2.Rows(i)("Status").ToString() & "</td>")
                            objsb.AppendLine("      <td style='width:10%;text-align:left; padding-right: 2%;'>" & dt2.Rows(i)("INS_APPDATE").ToString() & "</td>")
                            objsb.AppendLine("      <td style='width:10%;text-align:left; padding-right: 2%;'>" & dt2.Rows(i)("approvalcode").ToString() & "</td>")
                        Next i

                        ' Closes the row opened for the request or for its last procedure.
                        objsb.AppendLine("      </tr>")
                    End If
                Next
            Else
                objsb.AppendLine("      <tr>")
                ' The message spans all 16 header columns.
                objsb.AppendLine("      <td colspan='16' style='text-align:center;'> No procedure Requests</td>")
                objsb.AppendLine("      </tr>")
            End If

            objsb.AppendLine("    </tbody>")
            objsb.AppendLine("</table>")
            objsb.AppendLine("</div>")
            objsb.AppendLine("</div>")
            _FileData = _FileData.Replace("[Report]", objsb.ToString)
            _FileData = _FileData.Replace("[SubHead]", "")
            PrintAreaDiv.InnerHtml = _FileData
            PrintAreaDiv.Visible = True

        Catch ex As Exception
            Dim objGenFun = New GenFunction()
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                    " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
    ''' <summary>
    ''' Prints the query conversation for a pre-request or e-authorization: fills patient and
    ''' insurance fields, then builds a message table grouped by date, with asks on the left,
    ''' replies on the right and badges showing who replied. Exceptions are logged and the print
    ''' area keeps its previous state.
    ''' </summary>
    Public Sub QueryLog(ByVal Inc_slno As String, ByVal Visitslno As String, ByVal DoCode As String, ByVal Query_flag As String, ByVal Page As String)
        Dim _genFun As New GenFunction
        Dim objBLLInsurance As New Domain.InsuranceBLL()

        Dim objdtInsurance As New DataTable()

        Dim objEauth As New InsEauthDetails()

        Dim objdtQuery As New DataTable()

        Dim _FileData As String = ""

        Dim St_S As String
        Dim strHtmlPath As String
        Dim str As New StringBuilder
        Dim usertype As String = ""
        Dim strQ As String
        Try

            strHtmlPath = Server.MapPath("~") & "\Insurance\html\"
            Dim filInfo As New FileInfo(strHtmlPath & "QueryPrintout.htm")
            Dim _FileReader As StreamReader = filInfo.OpenText
            _FileData = Server.HtmlDecode(_FileReader.ReadToEnd())
            _FileReader.Close()

            _genFun.HospitalInformation(_FileData, "")

            ' Page "Prereq" reads patient and insurance names from the pre-request record; any
            ' other Page value uses the e-authorization record and insurance lookup, as
            ' loadEauthorizationPrintout does.
            If (Page = "Prereq") Then
                objdtInsurance = objBLLInsurance.GetInsurancePreRequest(Inc_slno)

                If (Not objdtInsurance Is Nothing AndAlso objdtInsurance.Rows.Count() > 0) Then

                    _FileData = _FileData.Replace("[PatientID]", IIf(IsDBNull(objdtInsurance.Rows(0)("PatientNo")), "", objdtInsurance.Rows(0)("PatientNo")))
                    _FileData = _FileData.Replace("[PatientName]", IIf(IsDBNull(objdtInsurance.Rows(0)("PatientName")), "", objdtInsurance.Rows(0)("PatientName")))
                    _FileData = _FileData.Replace("[Insurance]", IIf(IsDBNull(objdtInsurance.Rows(0)("INSDESC")), "", objdtInsurance.Rows(0)("INSDESC")))
                    _FileData = _FileData.Replace("[TPA]", IIf(IsDBNull(objdtInsurance.Rows(0)("TPAName")), "", objdtInsurance.Rows(0)("TPAName")))
                    _FileData = _FileData.Replace("[User]", Session("UserName"))

                End If
            Else
                objEauth = objBLLInsurance.GetEauthDetails(Visitslno, Inc_slno, DoCode)


                _FileData = _FileData.Replace("[PatientID]", IIf(objEauth.Ptno = "", "", objEauth.Ptno))
                _FileData = _FileData.Replace("[PatientName]", IIf(objEauth.PatientName = "", "", objEauth.PatientName))
                _FileData = _FileData.Replace("[MemberID]", IIf(objEauth.MemberID = "", "", objEauth.MemberID))
                _FileData = _FileData.Replace("[EmiratesID]", IIf(objEauth.EmiratesID = "", "", objEauth.EmiratesID))
                _FileData = _FileData.Replace("[AuthRefNo]", IIf(objEauth.IDPayer = "", "", objEauth.IDPayer))
                _FileData = _FileData.Replace("[RequestedDate]", IIf(objEauth.ReqDate = "", "", objEauth.ReqDate))
                _FileData = _FileData.Replace("[Comments]", IIf(objEauth.Comments = "", "", objEauth.Comments))
                _FileData = _FileData.Replace("[User]", Session("UserName"))
                _FileData = _FileData.Replace("[EncounterType]", IIf(objEauth.EncounterType = "", "", objEauth.EncounterType))

                objdtInsurance = objBLLInsurance.GetInsuranceDetailsByProcedureId(Inc_slno, "", "")
                If (Not objdtInsurance Is Nothing AndAlso objdtInsurance.Rows.Count() > 0) Then
                    _FileData = _FileData.Replace("[Insurance]", IIf(IsDBNull(objdtInsurance.Rows(0)("INC_DESC")), "", StrConv(objdtInsurance.Rows(0)("INC_DESC"), VbStrConv.ProperCase)))
                    _FileData = _FileData.Replace("[TPA]", IIf(IsDBNull(objdtInsurance.Rows(0)("TPA_NAME")), "", StrConv(objdtInsurance.Rows(0)("TPA_NAME").ToString, VbStrConv.ProperCase)))
                End If

            End If

            ' Inc_slno and Type are read from the request again rather than from the parameters; a
            ' missing key makes ToString throw into the catch block.
            objdtQuery = objBLLInsurance.GetQueryData(Request("Inc_slno").ToString().Trim(), Request("Type").ToString().Trim(), Query_flag)

            If Not IsNothing(objdtQuery) AndAlso objdtQuery.Rows.Count > 0 Then
                St_S = "<table id='tblIssItem' class='mdl_rigt_cntnt_table CommonTable' style='width:100%;height:auto;colour:black; border:none;padding:7px;'>"
                ' qdt holds the date of the current group; a date header row is written for the
                ' first message and again each time QDATE changes, so messages must arrive ordered
                ' by date for the grouping to hold.
                Dim qdt As Object = IIf(IsDBNull(objdtQuery.Rows(0)("QDATE")), "", objdtQuery.Rows(0)("QDATE"))
                For a As Integer = 0 To objdtQuery.Rows.Count - 1
                    strQ = ""
                    If (Query_flag = "I") Then
                        strQ = "Internal Query - "
                    ElseIf (Query_flag = "E") Then
                        strQ = "External Query - "
                    End If

                    If (a = 0) Then
                        St_S = St_S & "<tr><td  class='HeadDt' colspan='1' align='center'><strong>" & strQ
                        St_S = St_S & IIf(IsDBNull(objdtQuery.Rows(a)("QDATE")), "", objdtQuery.Rows(a)("QDATE"))
                        St_S = St_S & "</strong></td></tr>"
                    ElseIf (qdt <> IIf(IsDBNull(objdtQuery.Rows(a)("QDATE")), "", objdtQuery.Rows(a)("QDATE"))) Then
                        St_S = St_S & "<tr><td  class='HeadDt' colspan='1' align='center'><strong>"
                        St_S = St_S & IIf(IsDBNull(objdtQuery.Rows(a)("QDATE")), "", objdtQuery.Rows(a)("QDATE"))
                        St_S = St_S & "</strong></td></tr>"
                        qdt = IIf(IsDBNull(objdtQuery.Rows(a)("QDATE")), "", objdtQuery.Rows(a)("QDATE"))
                    End If

                    ' usertype remembers the TYPE of the last message that got a full header;
                    ' consecutive messages of the same type print only time and text. Example:
                    ' ASK, ASK, REP prints a full ask, a compact ask, then a full reply.
                    If (objdtQuery.Rows(a)("TYPE") = "ASK") Then

                        If (usertype = objdtQuery.Rows(a)("TYPE")) Then
                            ' Query text is HTML-encoded before insertion; the time is formatted
                            ' as a 12-hour clock with seconds.
                            St_S = St_S & "<tr><td align='left' style='padding:3px;align=left;white-space:pre-line;width: 100px; max-width: 100px;word-break: break-word; overflow: hidden; text-overflow: ellipsis;' ><div><i><strong>" & IIf(IsDBNull(objdtQuery.Rows(a)("QDATETIME")), "", Format(objdtQuery.Rows(a)("QDATETIME"), "hh:mm:ss tt")) & "</strong></i></div><div class='Query'>" & Server.HtmlEncode(IIf(IsDBNull(objdtQuery.Rows(a)("QUERY")), "", objdtQuery.Rows(a)("QUERY"))) & "</div></td></tr>"
                        Else
                            St_S = St_S & "<tr>"
                            St_S = St_S & "<td align='left' style='padding:3px;align=left;white-space:pre-line;width: 100px; max-width: 100px;word-break: break-word; overflow: hidden; text-overflow: ellipsis;' >"
                            St_S = St_S & "<div class='UserType' title='Insurance' style='background:yellow;color:black; !important'>I</div>"
                            ' Any query type other than "I" adds the external-query icon next to
                            ' the Insurance badge.
                            If (objdtQuery.Rows(a)("IQC_QUERYTYPE") <> "I") Then
                                St_S = St_S & "<img class='UserType' title='External Query' style='width: 15px;' src='../img/Priority03.png' tooltip='External Query'>"
                            End If
                            St_S = St_S & "<i><strong>&nbsp;&nbsp;" & IIf(IsDBNull(objdtQuery.Rows(a)("USC_NAME")), "", objdtQuery.Rows(a)("USC_NAME")) & "&nbsp;Asked >" & "</strong></i><br>"
                            St_S = St_S & "<div><i><strong>" & IIf(IsDBNull(objdtQuery.Rows(a)("QDATETIME")), "", Format(objdtQuery.Rows(a)("QDATETIME"), "hh:mm:ss tt")) & "</strong></i></div>"
                            St_S = St_S & "<div class='Query' title='" & IIf(IsDBNull(objdtQuery.Rows(a)("USC_NAME")), "", objdtQuery.Rows(a)("USC_NAME")) & "&nbsp;Asked :&nbsp;" & Server.HtmlEncode(IIf(IsDBNull(objdtQuery.Rows(a)("QUERY")), "", objdtQuery.Rows(a)("QUERY"))) & "' >"
                            St_S = St_S & Server.HtmlEncode(IIf(IsDBNull(objdtQuery.Rows(a)("QUERY")), "", objdtQuery.Rows(a)("QUERY")))
                            St_S = St_S & "</div>"
                            St_S = St_S & "</td>"
                            St_S = St_S & "</tr>"
                            usertype = objdtQuery.Rows(a)("TYPE")
                        End If

                    ElseIf (objdtQuery.Rows(a)("TYPE") = "REP") Then
                        ' Replies use the same grouping rule as asks but are right-aligned and use
                        ' the RQuery style.
                        If (usertype = objdtQuery.Rows(a)("TYPE")) Then
                            St_S = St_S & "<tr><td align='right' style='padding:3px;align=left;white-space:pre-line;width: 100px; max-width: 100px;word-break: break-word; overflow: hidden; text-overflow: ellipsis;' ><div><i><strong>" & IIf(IsDBNull(objdtQuery.Rows(a)("QDATETIME")), "", Format(objdtQuery.Rows(a)("QDATETIME"), "hh:mm:ss tt")) & "</strong></i></div><div class='RQuery'>" & Server.HtmlEncode(IIf(IsDBNull(objdtQuery.Rows(a)("QUERY")), "", objdtQuery.Rows(a)("QUERY"))) & "</div></td></tr>"
                        Else
                            St_S = St_S & "<tr>"
                            St_S = St_S & "<td align='right' style='padding:3px;align=left;white-space:pre-line;width: 100px; max-width: 100px;word-break: break-word; overflow: hidden; text-overflow: ellipsis;' >"
                            St_S = St_S & "<i><strong> < " & IIf(IsDBNull(objdtQuery.Rows(a)("USC_NAME")), "", objdtQuery.Rows(a)("USC_NAME")) & "&nbsp;Replied </strong></i>"
                            ' The badge shows whom the question was asked of: D gives a red Doctor
                            ' badge, N a green Nurse badge, and any other value a yellow Insurance
                            ' badge.
                            If (objdtQuery.Rows(a)("IQC_QUERYASKTO") = "D") Then
                                St_S = St_S & "<div class='RUserType' title='Doctor' style='background:red  !important'>D</div>"
                            ElseIf (objdtQuery.Rows(a)("IQC_QUERYASKTO") = "N") Then
                                St_S = St_S & "<div class='RUserType' title='Nurse' style='background:green !important'>N</div>"
                            Else
                                St_S = St_S & "<div class='RUserType' title='Insurance' style='background:yellow;color:black; !important'>I</div>"
                            End If
                            If (objdtQuery.Rows(a)("IQC_QUERYTYPE") <> "I") Then
                                St_S = St_S & "<img class='RUserType' title='External Query' style='width: 15px;' src='../img/Priority03.png' tooltip='External Query'>"
                            End If
                            St_S = St_S & "<br><div><i><strong>" & IIf(IsDBNull(objdtQuery.Rows(a)("QDATETIME")), "", Format(objdtQuery.Rows(a)("QDATETIME"), "hh:mm:ss tt")) & "</strong></i></div>"
                            St_S = St_S & "<div class='RQuery' title='" & IIf(IsDBNull(objdtQuery.Rows(a)("USC_NAME")), "", objdtQuery.Rows(a)("USC_NAME")) & "&nbsp;Replied :&nbsp;" & Server.HtmlEncode(IIf(IsDBNull(objdtQuery.Rows(a)("QUERY")), "", objdtQuery.Rows(a)("QUERY"))) & "' >"
                            St_S = St_S & Server.HtmlEncode(IIf(IsDBNull(objdtQuery.Rows(a)("QUERY")), "", objdtQuery.Rows(a)("QUERY")))
                            St_S = St_S & "</div>"
                            St_S = St_S & "</td>"
                            St_S = St_S & "</tr>"
                            usertype = objdtQuery.Rows(a)("TYPE")
                        End If
                    End If
                Next
                ' A legend row explaining the external-query icon and the I, D and N badges closes
                ' the table.
                St_S = St_S & "<tr><td  align='left'>"
                St_S = St_S & "<img class='UserType' title='External Query' style='width: 15px;' src='../img/Priority03.png' tooltip='External Query'><span class='UserTypeText' >Ext. Query</span>"
                St_S = St_S & "<span class='UserType' title='Insurance' style='background:yellow;color:black; !important'>I</span><span class='UserTypeText' >Insurance</span>"
                St_S = St_S & "<span class='UserType' title='Doctor' style='background:red !important'>D</span><span class='UserTypeText' >Doctor</span>"
                St_S = St_S & "<span class='UserType' title='Nurse' style='background:green !important'>N</span><span class='UserTypeText' >Nurse</span>"
                St_S = St_S & "</td></tr></table>"
            Else
                ' With no query rows, a single "No Data Found." table replaces the conversation.
                St_S = "<table id='tblIssItem' class='mdl_rigt_cntnt_table CommonTable'  ><tr><td>No Data Found.</td></tr></table>"
            End If

            _FileData = _FileData.Replace("[Details]", St_S)



            ' The current time is formatted, parsed back with CDate and passed to GetDateString as
            ' day/month/year for [PrintDate].
            _FileData = _FileData.Replace("[PrintDate]", _genFun.GetDateString(CDate(DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture)), "dd/MM/yyyy"))
            PrintAreaDiv.InnerHtml = _FileData
            PrintAreaDiv.Visible = True
        Catch ex As Exception

            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                        " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
    ''' <summary>
    ''' Prints the enclosure checklist for a bill: fills the shared template header, appends a
    ''' patient and bill summary and then one row per checklist item showing whether it is enclosed
    ''' and its remark. All inputs come from the query string.
    ''' </summary>
    Public Sub GenerateChecklist()
        Dim dtCheckList As DataTable = New DataTable()
        Dim objBLLInsurance As Domain.InsuranceBLL
        Dim _dtPatient As DataTable
        Dim strFileData As String
        Dim str As New StringBuilder
        str.Append("")
        Dim strSplitDetails As String()
        Dim strDetails As String
        Dim strPatientId As String
        Dim strSlNo As String
        Dim strCheckNo As String
        Dim strInsCode As String
        Dim strTPCode As String
        Dim strModule As String
        Dim strCheckList As String
        Dim intSno As Integer = 0
        Try
            objBLLInsurance = New Domain.InsuranceBLL

            Dim strHtmlPath As String
            strHtmlPath = Server.MapPath("~") & "\Insurance\html\"
            Dim filInfo As New FileInfo(strHtmlPath & "InsurancePrint.htm")
            Dim _FileReader As StreamReader = filInfo.OpenText
            strFileData = Server.HtmlDecode(_FileReader.ReadToEnd())
            _FileReader.Close()

            _genFun.HospitalInformation(strFileData, "")

            ' [Heading], [SubHead] and [Report] are blanked, and the checklist is appended after
            ' the whole template rather than inserted into a token.
            strFileData = strFileData.Replace("[Heading]", "")
            strFileData = strFileData.Replace("[CurDate]", DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
            Dim objUserProfileBLL As New Domain.UserProfileBLL
            Dim dtUser As DataTable
            dtUser = objUserProfileBLL.GetDatatable("")
            Dim strUserName = dtUser.Select("[UserCode]='" & Session("UserCode") & "'")(0)("UserName")
            strFileData = strFileData.Replace("[EnterBy]", strUserName)
            strFileData = strFileData.Replace("[SubHead]", "")

            strFileData = strFileData.Replace("[Report]", "")
            ' Each of these keys must be present; a missing one makes ToString throw into the
            ' catch block.
            strModule = Request("Module").ToString().Trim()
            strSlNo = Request("SlNo").ToString().Trim()
            strPatientId = Request("Ptno").ToString().Trim()
            strInsCode = Request("InsCode").ToString().Trim()
            strTPCode = Request("TPCode").ToString().Trim()
            strDetails = Request("details").ToString().Trim()
            strCheckNo = Request("checkno").ToString().Trim()
            ' details carries "?"-separated bill number, amount and credit amount, e.g.
            ' "B1?500?300"; fewer than three parts make the indexing below throw when a patient
            ' row is found.
            strSplitDetails = strDetails.Split("?")

            ' checkno "True" loads the full sorted checklist for the module; any other value loads
            ' the resubmission checklist for that check number.
            If (strCheckNo <> "True") Then
                dtCheckList = objBLLInsurance.GetCheckListResubmission(strModule, strSlNo, strCheckNo, "", "Y")
            Else
                dtCheckList = objBLLInsurance.GetCheckList(strModule, strSlNo, "sort", "Y")
            End If
            strCheckList = strFileData
            ' The summary header and the column headings are added only when checklist rows exist.
            If Not IsNothing(dtCheckList) AndAlso dtCheckList.Rows.Count > 0 Then
                strCheckList = strCheckList & "<table  style='margin-top:-10px;line-height:24px;color:navy;text-align:left;float:Left;color: #187DDB;background-color: white;padding: 15px;width:95%;'>"
                strCheckList = strCheckList & "<tr><td colspan='3' style='text-align: center;color: black;font-size: large;'> <b>CHECKLIST FOR ENCLOSURES</b></td><tr>"
                _dtPatient = objBLLInsurance.GetInsuranceDetailsForCheckList(strPatientId.Trim, strInsCode.Trim, strTPCode.Trim)
                If Not IsNothing(_dtPatient) AndAlso _dtPatient.Rows.Count > 0 Then
                    If Not IsDBNull(_dtPatient.Rows(0)("pname")) Then
                        strCheckList = strCheckList & "<td style='width:20%'>Patient Name  </td><td style='width:20%'>:&nbsp;<b> " & _dtPatient.Rows(0)("pname") & "</b></td>"
                    End If
                    ' The patient id and the three detail parts come from the request and are
                    ' HTML-encoded; the names from the database are inserted as stored.
                    strCheckList = strCheckList & "<td style='width:15%'>Patient ID </td><td style='width:50%'>:&nbsp;<b>" & Server.HtmlEncode(strPatientId) & "</b></td></tr>"
                    strCheckList = strCheckList & "<tr><td style='width:20%'>Bill #  </td><td style='width:20%'>:&nbsp;<b> " & Server.HtmlEncode(strSplitDetails(0)) & "</b></td></tr>"
                    strCheckList = strCheckList & "<tr><td style='width:20%'>Amount  </td><td style='width:20%'>:&nbsp;<b> " & Server.HtmlEncode(strSplitDetails(1)) & "</b></td>"
                    strCheckList = strCheckList & "<td style='width:10%'>Credit Amount </td><td style='width:15%'>:&nbsp;<b> " & Server.HtmlEncode(strSplitDetails(2)) & "</b></td></tr>"

                    If Not IsDBNull(_dtPatient.Rows(0)("iname")) Then
                        strCheckList = strCheckList & "<tr><td style='width:20%'>Company Name  </td><td style='width:&nbsp;50%'>:<b> " & _dtPatient.Rows(0)("iname") & "</b></td>"
                    End If
                    If Not IsDBNull(_dtPatient.Rows(0)("tname")) Then
                        strCheckList = strCheckList & "<tr><td style='width:20%'>TPA Name </td><td style='width:35%'>:&nbsp; <b> " & _dtPatient.Rows(0)("tname") & "</b></td></tr>"
                    End If
                End If
                strCheckList = strCheckList & "</table>"
                strCheckList = strCheckList & "<table id='tblIssItem' class='mdl_rigt_cntnt_table CommonTable' style='width:100%;height:auto;colour:black; border:none;padding:7px;'>"
                strCheckList = strCheckList & "<tr><td style='width: 200px;font-weight: bold;padding-left: 12px;'>Checklist</td>" & _
                "<td style='width: 35px;font-weight: bold;'>Enclosed</td><td style='500px'>Remarks</td></tr>"

            End If

            ' Each checklist row gets its own label class, label1, label2 and so on, from the
            ' running counter.
            For Each row As DataRow In dtCheckList.Rows
                intSno += 1
                str.AppendLine("<tr style='background-color:white;'>")
                str.AppendLine("<td >")
                ' Doubled single quotes stored in the item name are collapsed for display, e.g.
                ' "Doctor''s note" shows as "Doctor's note".
                str.AppendLine("<div style='width: 235px'><span style='margin-top:10px;'><label class='label" & intSno & "' style='margin-left:10px;' id='" & row("INSCL_ITEMNAME").ToString().Replace("''", "'") & "'>" & row("INSCL_ITEMNAME").ToString().Replace("''", "'") & "</label></span></div>")
                str.AppendLine("</td>")
                ' Only the exact string "true" prints Yes; any other value, including "True",
                ' prints No.
                If row("Status") = "true" Then
                    str.AppendLine("<td>Yes</td>")
                Else
                    str.AppendLine("<td>No</td>")
                End If
                str.AppendLine("<td style='vertical-align: initial;' >")
                If (Not IsDBNull(row("remark"))) Then
                    str.AppendLine("<div class='rmksDiv' style='width: auto;height:50%;'> " & row("remark").ToString & "</div>")
                End If
                str.AppendLine("</td>")
                str.AppendLine("</tr>")
            Next

            ' An empty checklist adds a single "No Checklists found" row instead.
            If dtCheckList.Rows.Count > 0 Then

            Else
                str.AppendLine("<tr>")
                str.AppendLine("<td colspan='2'>")
                str.AppendLine("<br /><div style='width: 68%;' class='cssNoContent'>No Checklists found .</div>")
                str.AppendLine("</td>")
                str.AppendLine("</tr>")
            End If
            str.AppendLine("</table>")
            strCheckList = strCheckList & str.ToString()
            PrintAreaDiv.InnerHtml = strCheckList
            PrintAreaDiv.Visible = True

        Catch ex As Exception
            Dim _genfun As New GenFunction
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                    " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

            Exit Sub
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Lists a patient's previous bills of a given type for a date range in the shared
    ''' InsurancePrint template, formatting money with the hospital's decimal setting. Exceptions
    ''' are logged only.
    ''' </summary>
    Private Sub INS_PrevBill(ByVal fdate As String, ByVal tdate As String, ByVal PtNo As String, ByVal Type As String)


        Dim dt As DataTable
        Dim fromDate As Date
        Dim Todate As Date
        Dim objBll_insapproval As Domain.InsuranceBLL

        Dim objGenFun As New GenFunction

        objBll_insapproval = New Domain.InsuranceBLL

        dt = New DataTable
        Dim objsb As StringBuilder = New StringBuilder
        Dim _FileData As String = ""
        Try

            Dim strHtmlPath As String
            strHtmlPath = Server.MapPath("~") & "\Insurance\html\"
            Dim _File As New FileInfo(strHtmlPath & "InsurancePrint.htm")
            Dim _FileReader As StreamReader = _File.OpenText
            _FileData = Server.HtmlDecode(_FileReader.ReadToEnd())
            _FileReader.Close()

            _genFun.HospitalInformation(_FileData, "")

            ' The text dates are parsed as day/month/year; the returned success flag is ignored.
            objGenFun.ConvertToDate(fdate, fromDate, "dd/MM/yyyy")
            objGenFun.ConvertToDate(tdate, Todate, "dd/MM/yyyy")


            ' The heading shows both dates through GetDateString with day/month/year.
            _FileData = _FileData.Replace("[Heading]", "Previous Bill from  " & _genFun.GetDateString(fromDate, "dd/MM/yyyy") & " To " & _genFun.GetDateString(Todate, "dd/MM/yyyy"))
            _FileData = _FileData.Replace("[CurDate]", DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))

            Dim _objBLLUserProfile As New Domain.UserProfileBLL
            Dim _dtUser As DataTable
            _dtUser = _objBLLUserProfile.GetDatatable("")
            Dim strUserName = _dtUser.Select("[UserCode]='" & Session("UserCode") & "'")(0)("UserName")
            _FileData = _FileData.Replace("[EnterBy]", strUserName)
            _FileData = _FileData.Replace("[SubHead]", "")

            dt = objBll_insapproval.GetPreviousBill(PtNo, Type, fromDate, Todate, "")

            ' With no rows, a one-cell "No Data Found." table replaces the report.
            If dt.Rows.Count > 0 Then
                objsb.AppendLine("<div id='DivOutPatListPending' style='height: 523px' > ")
                objsb.AppendLine("<table  id='tblPrevBill' width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable'  >")
                objsb.AppendLine("   <tr>")
                objsb.AppendLine("     <th>Sl#</th>")
                objsb.AppendLine("     <th>Patient ID</th>")
                objsb.AppendLine("     <th>Patient Name</th>")
                objsb.AppendLine("     <th>Module</th>")
                objsb.AppendLine("     <th>Bill #</th>")
                objsb.AppendLine("     <th>Bill Date</th>")
                objsb.AppendLine("     <th>Doctor</th>")
                objsb.AppendLine("     <th>Customer</th>")
                objsb.AppendLine("     <th>Insurance</th>")
                objsb.AppendLine("     <th style='text-align:right;'>Gross</th>")
                objsb.AppendLine("     <th style='text-align:right;'>Discount</th>")
                objsb.AppendLine("     <th style='text-align:right;'>Credit</th>")
                objsb.AppendLine("     <th style='text-align:right;'>Patient<br>Payable</th>")
                objsb.AppendLine("     <th style='text-align:right;'>Due</br>Amount</th>")
                objsb.AppendLine("     <th style='text-align:right;'>Recieved</br>Amount</th>")
                objsb.AppendLine("    </tr>")
                objsb.AppendLine("  <tbody>")
                For j As Integer = 0 To dt.Rows.Count - 1
                    objsb.AppendLine("<tr>")
                    objsb.AppendLine("<td>" & j + 1 & "</td>")
                    objsb.AppendLine("<td>" & IIf(IsDBNull(dt.Rows(j)("PT_NO")), "", (dt.Rows(j)("PT_NO").ToString())) & "</td>")
                    objsb.AppendLine("<td>" & IIf(IsDBNull(dt.Rows(j)("PTC_PTNAME")), "", StrConv(dt.Rows(j)("PTC_PTNAME").ToString(), VbStrConv.ProperCase)) & "</td>")
                    objsb.AppendLine("<td>" & IIf(IsDBNull(dt.Rows(j)("MODULES")), "", StrConv(dt.Rows(j)("MODULES").ToString(), VbStrConv.ProperCase)) & "</td>")
                    objsb.AppendLine("<td>" & IIf(IsDBNull(dt.Rows(j)("OP_NO")), "", (dt.Rows(j)("OP_NO").ToString())) & "</td>")
                    ' The bill date is converted with CDate and reformatted as day/month/year;
                    ' DBNull prints as empty.
                    objsb.AppendLine("<td>" & IIf(IsDBNull(dt.Rows(j)("OPD_DATE")), "", _genFun.GetDateString(CDate(dt.Rows(j)("OPD_DATE").ToString()), "dd/MM/yyyy")) & "</td>")
                    objsb.AppendLine("<td>" & IIf(IsDBNull(dt.Rows(j)("DOC_NAME")), "", StrConv(dt.Rows(j)("DOC_NAME").ToString(), VbStrConv.ProperCase)) & "</td>")
                    objsb.AppendLine("<td>" & IIf(IsDBNull(dt.Rows(j)("CUC_NAME")), "", StrConv(dt.Rows(j)("CUC_NAME").ToString(), VbStrConv.ProperCase)) & "</td>")
                    objsb.AppendLine("<td>" & IIf(IsDBNull(dt.Rows(j)("INC_DESC")), "", StrConv(dt.Rows(j)("INC_DESC").ToString(), VbStrConv.ProperCase)) & "</td>")
                    ' Amounts use FormatNumber with decimalCount places and the server culture's
                    ' grouping, e.g. with decimalCount 3, 1234.5 prints as 1234.500 plus group
                    ' separators; decimalCount is zero if Page_Load's first-request block did not
                    ' set it.
                    objsb.AppendLine("<td style='text-align:right;'>" & IIf(IsDBNull(dt.Rows(j)("OPN_GROSS")), "", FormatNumber(Val(dt.Rows(j)("OPN_GROSS").ToString()), decimalCount)) & "</td>")
                    objsb.AppendLine("<td style='text-align:right;'>" & IIf(IsDBNull(dt.Rows(j)("OPN_DISCOUNT")), "", FormatNumber(Val(dt.Rows(j)("OPN_DISCOUNT").ToString()), decimalCount)) & "</td>")
                    objsb.AppendLine("<td style='text-align:right;'>" & IIf(IsDBNull(dt.Rows(j)("CREDIT")), "", FormatNumber(Val(dt.Rows(j)("CREDIT").ToString()), decimalCount)) & "</td>")
                    objsb.AppendLine("<td style='text-align:right;'>" & IIf(IsDBNull(dt.Rows(j)("RPN_PTPAYABLE")), "", FormatNumber(Val(dt.Rows(j)("RPN_PTPAYABLE").ToString()), decimalCount)) & "</td>")
                    objsb.AppendLine("<td style='text-align:right;'>" & IIf(IsDBNull(dt.Rows(j)("DUEAMT")), "", FormatNumber(Val(dt.Rows(j)("DUEAMT").ToString()), decimalCount)) & "</td>")
                    objsb.AppendLine("<td style='text-align:right;'>" & IIf(IsDBNull(dt.Rows(j)("RECEIVE")), "", FormatNumber(Val(dt.Rows(j)("RECEIVE").ToString()), decimalCount)) & "</td>")

                    objsb.AppendLine("</tr>")
                Next
                objsb.AppendLine("    </tbody>")
                objsb.AppendLine(" </table>")
                objsb.AppendLine("</div>")
            Else
                objsb.AppendLine("<div><table><tr><td>No Data Found.</td></tr></table></div>")
            End If
            _FileData = _FileData.Replace("[Report]", objsb.ToString)
            _FileData = _FileData.Replace("[SubHead]", "")
            PrintAreaDiv.InnerHtml = _FileData
            PrintAreaDiv.Visible = True

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & _
                                       " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Maps a gender code to a word; the match is case-sensitive, so "m" or any unknown code
    ''' returns "Other".
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function

End Class
