Option Strict On
Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class insurance_insprintpreview_aspx
    Inherits Global.EMR_PrintPreview

    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    <DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        Me.AppRelativeVirtualPath = "~/Insurance/InsPrintPreview.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies As String() = New String(1) {}
            dependencies(0) = "~/Insurance/InsPrintPreview.aspx"
            dependencies(1) = "~/Insurance/InsPrintPreview.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control3() As HtmlTitle
        Return New HtmlTitle()
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control4() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "../CSS/bluestyle.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control5() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "../CSS/StyleReport.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control6() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "../CSS/EMRStyle.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "Stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control7() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "../css/EMRPatientRecord.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control8() As HtmlLink
        Dim link As New HtmlLink()
        CType(link, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
        link.Href = "../img/favicon.ico"
        Return link
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As HtmlHead
        Dim head As New HtmlHead("head")
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(__BuildControl__control3())
        parser.AddParsedSubObject(__BuildControl__control4())
        parser.AddParsedSubObject(__BuildControl__control5())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 437, True))
        parser.AddParsedSubObject(__BuildControl__control6())
        parser.AddParsedSubObject(__BuildControl__control7())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <!-- Fav and touch icons -->" & vbCrLf & "    "))
        parser.AddParsedSubObject(__BuildControl__control8())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(437, 4724, True))
        Return head
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlspTitle() As HtmlGenericControl
        Dim span As New HtmlGenericControl("span")
        spTitle = span
        span.ID = "spTitle"
        Dim parser As IParserAccessor = span
        parser.AddParsedSubObject(New LiteralControl("Print Preview"))
        Return span
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlScriptManager1() As ScriptManager
        Dim manager As New ScriptManager()
        ScriptManager1 = manager
        manager.ID = "ScriptManager1"
        Return manager
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControldivTools() As HtmlGenericControl
        Dim div As New HtmlGenericControl("div")
        divTools = div
        div.ID = "divTools"
        CType(div, IAttributeAccessor).SetAttribute("class", "tblReportTools")
        CType(div, IAttributeAccessor).SetAttribute("style", "vertical-align: middle;position: fixed;top: -3px;right:0px;z-index: 21;")
        Dim parser As IParserAccessor = div
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(5161, 424, True))
        Return div
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control9(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    <div class=""divLoadStatus"">" & vbCrLf & "                        Processing.. Please Wait..." & vbCrLf & "                    </div>" & vbCrLf & "                "))
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControldivLoadMessage() As UpdateProgress
        Dim progress As New UpdateProgress()
        divLoadMessage = progress
        progress.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control9))
        progress.ID = "divLoadMessage"
        Return progress
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlgrdList() As GridView
        Dim grid As New GridView()
        grdList = grid
        grid.ApplyStyleSheetSkin(Me)
        grid.ID = "grdList"
        grid.CssClass = "CommonTable"
        grid.AutoGenerateColumns = False
        grid.GridLines = GridLines.None
        grid.Width = New Unit(100.0R, UnitType.Percentage)
        grid.EmptyDataRowStyle.HorizontalAlign = HorizontalAlign.Center
        Return grid
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlPrintAreaDiv() As HtmlGenericControl
        Dim div As New HtmlGenericControl("div")
        PrintAreaDiv = div
        div.TemplateControl = Me
        div.ID = "PrintAreaDiv"
        CType(div, IAttributeAccessor).SetAttribute("style", "display: block")
        Dim parser As IParserAccessor = div
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
        parser.AddParsedSubObject(__BuildControlgrdList())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        Return div
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhidden_button() As Button
        Dim button As New Button()
        hidden_button = button
        button.TemplateControl = Me
        button.ApplyStyleSheetSkin(Me)
        button.ID = "hidden_button"
        button.Text = ""
        button.ClientIDMode = ClientIDMode.Static
        Return button
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhdn_banner() As HtmlInputHidden
        Dim hidden As New HtmlInputHidden()
        hdn_banner = hidden
        hidden.TemplateControl = Me
        hidden.ID = "hdn_banner"
        CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
        hidden.ClientIDMode = ClientIDMode.Static
        Return hidden
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhdn_value() As HtmlInputHidden
        Dim hidden As New HtmlInputHidden()
        hdn_value = hidden
        hidden.TemplateControl = Me
        hidden.ID = "hdn_value"
        CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
        hidden.ClientIDMode = ClientIDMode.Static
        Return hidden
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhdn_header() As HtmlInputHidden
        Dim hidden As New HtmlInputHidden()
        hdn_header = hidden
        hidden.TemplateControl = Me
        hidden.ID = "hdn_header"
        CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
        hidden.ClientIDMode = ClientIDMode.Static
        Return hidden
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhdn_footer() As HtmlInputHidden
        Dim hidden As New HtmlInputHidden()
        hdn_footer = hidden
        hidden.TemplateControl = Me
        hidden.ID = "hdn_footer"
        CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
        hidden.ClientIDMode = ClientIDMode.Static
        Return hidden
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlhdn_radiovalue() As HtmlInputHidden
        Dim hidden As New HtmlInputHidden()
        hdn_radiovalue = hidden
        hidden.TemplateControl = Me
        hidden.ID = "hdn_radiovalue"
        CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
        hidden.ClientIDMode = ClientIDMode.Static
        Return hidden
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControllitData() As HtmlGenericControl
        Dim div As New HtmlGenericControl("div")
        litData = div
        div.TemplateControl = Me
        div.ID = "litData"
        div.ClientIDMode = ClientIDMode.Static
        Dim parser As IParserAccessor = div
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        Return div
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControldiv_header() As HtmlGenericControl
        Dim div As New HtmlGenericControl("div")
        div_header = div
        div.TemplateControl = Me
        div.ID = "div_header"
        div.ClientIDMode = ClientIDMode.Static
        Dim parser As IParserAccessor = div
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        Return div
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControldiv_footer() As HtmlGenericControl
        Dim div As New HtmlGenericControl("div")
        div_footer = div
        div.TemplateControl = Me
        div.ID = "div_footer"
        div.ClientIDMode = ClientIDMode.Static
        Dim parser As IParserAccessor = div
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        Return div
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControl__control10(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlPrintAreaDiv())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </div>" & vbCrLf & "                <div id=""hdnbutton"" style=""visibility: hidden"">" & vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhidden_button())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhdn_banner())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhdn_value())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhdn_header())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhdn_footer())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhdn_radiovalue())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControllitData())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControldiv_header())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControldiv_footer())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                </div>" & vbCrLf & "                "))
    End Sub

    <DebuggerNonUserCode()>
    Private Function __BuildControlUpdatePanel1() As UpdatePanel
        Dim panel As New UpdatePanel()
        UpdatePanel1 = panel
        panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control10))
        panel.ID = "UpdatePanel1"
        Return panel
    End Function

    <DebuggerNonUserCode()>
    Private Function __BuildControlfrmPrintPreview() As HtmlForm
        Dim form As New HtmlForm()
        frmPrintPreview = form
        form.ID = "frmPrintPreview"
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div class=""TitleDisplay"">" & vbCrLf & "        "))
        parser.AddParsedSubObject(__BuildControlspTitle())
        parser.AddParsedSubObject(New LiteralControl("</div>" & vbCrLf & "        "))
        parser.AddParsedSubObject(__BuildControlScriptManager1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div id=""PGBorder"" style=""margin-top: 35px; overflow: auto;"">" & vbCrLf & "           " & vbCrLf & "                     "))
        parser.AddParsedSubObject(__BuildControldivTools())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControldivLoadMessage())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlUpdatePanel1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        Return form
    End Function

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As insurance_insprintpreview_aspx)
        __ctrl.EnableEventValidation = False
        InitializeCulture()
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        parser.AddParsedSubObject(__BuildControl__control2())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        parser.AddParsedSubObject(__BuildControlfrmPrintPreview())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        Me.Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 1384911270
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
