' Sign-in stand-in: the larger program's sign-in page is not part of this code. This plain replacement,
' mapped at ~/Login.aspx, signs in a user whose code the users table holds and sends them back to ReturnUrl.
Imports System.Web
Imports System.Web.SessionState
Imports Cylaza.Sysatro.CAS.Domain

Public Class LoginStandIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim userCode = If(context.Request("UserCode"), "")
        Dim returnUrl = If(context.Request("ReturnUrl"), "~/Insurance/InsPrintPreview.aspx")
        If userCode = "" Then
            context.Response.Write("<form method='get'>User code <input name='UserCode' /><input type='hidden' name='ReturnUrl' value='" &
                                   HttpUtility.HtmlAttributeEncode(returnUrl) & "' /><input type='submit' value='Sign in' /></form>")
            Return
        End If
        Dim users = New UserProfileBLL().GetDatatable(userCode)
        If users.Rows.Count = 0 Then
            context.Response.StatusCode = 403
            context.Response.Write("Unknown user code.")
            Return
        End If
        context.Session("UserCode") = users.Rows(0)("UserCode")
        context.Session("UserName") = users.Rows(0)("UserName")
        context.Session("HoCode") = users.Rows(0)("HoCode")
        context.Response.Redirect(returnUrl)
    End Sub

End Class
