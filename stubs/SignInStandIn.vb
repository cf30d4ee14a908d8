' Stand-in for the hospital system's login page, which is not part of this code: it signs the
' caller in as the UserCode given in the request and answers OK. The page's session check reads
' the Session("UserCode") that it sets.
Imports System.Web
Imports System.Web.SessionState

Public Class SignInStandIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("UserCode") = context.Request("UserCode")
        context.Response.Write("OK")
    End Sub

End Class
