Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Stand-in for the larger program's sign-in, served at /signin.axd: ?UserID=N signs user N into the
''' session, PassiveNode=True marks the session as one on a passive node, then the browser goes on to
''' ReturnURL when one is given.
''' </summary>
Public Class SignInHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If String.IsNullOrEmpty(context.Request("UserID")) Then
            context.Response.StatusCode = 400
            context.Response.Write("A UserID is needed: /signin.axd?UserID=N[&PassiveNode=True][&ReturnURL=...]")
            Return
        End If
        context.Session("UserID") = context.Request("UserID")
        context.Session("PassiveNode") = context.Request("PassiveNode") = "True"
        If String.IsNullOrEmpty(context.Request("ReturnURL")) Then
            context.Response.Write("Signed in as user " & HttpUtility.HtmlEncode(context.Request("UserID")) & ".")
        Else
            context.Response.Redirect(context.Request("ReturnURL"), False)
        End If
    End Sub
End Class
