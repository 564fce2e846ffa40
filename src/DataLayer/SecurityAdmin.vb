Imports System.Web

Namespace Passwordstate

    Public Class SecurityAdmin

        ''' <summary>
        ''' True when the user signed into the session holds the given security administrator role.
        ''' </summary>
        Public Shared Function QueryIfSecurityAdminRole(ByVal Role As String) As Boolean
            Dim UserID As Object = HttpContext.Current.Session("UserID")
            If UserID Is Nothing Then Return False
            Return Common.Query("SELECT 1 FROM SecurityAdminRoles WHERE UserID = @p0 AND Role = @p1", UserID.ToString(), Role).Rows.Count > 0
        End Function

    End Class

End Namespace
