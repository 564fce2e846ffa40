Imports System.Configuration
Imports System.Web
Imports Mono.Data.Sqlite

Namespace Passwordstate

    ''' <summary>
    ''' Session and styling helpers shared by the pages, and the SQLite access that the data classes
    ''' use. The connection string is "Database" in web.config.
    ''' </summary>
    Public Class Common

        ''' <summary>
        ''' Sends a session without a signed-in user to the sign-in, which returns to PageURL.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal PageURL As String)
            If HttpContext.Current.Session("UserID") Is Nothing Then
                HttpContext.Current.Response.Redirect("/signin.axd?ReturnURL=" & HttpUtility.UrlEncode(PageURL), True)
            End If
        End Sub

        ''' <summary>
        ''' A style block for the page's head, defining the BaseColor class from the BaseColor setting.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">.BaseColor { background-color: " & ConfigurationManager.AppSettings("BaseColor") & "; }</style>"
        End Function

        Friend Shared Function Query(ByVal SQL As String, ByVal ParamArray Parameters As Object()) As DataTable
            Dim DT As New DataTable
            Using Connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                DT.Load(Command(Connection, SQL, Parameters).ExecuteReader())
            End Using
            Return DT
        End Function

        Friend Shared Sub Execute(ByVal SQL As String, ByVal ParamArray Parameters As Object())
            Using Connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                Command(Connection, SQL, Parameters).ExecuteNonQuery()
            End Using
        End Sub

        ' Parameters are named @p0, @p1, ... in the order given.
        Private Shared Function Command(ByVal Connection As SqliteConnection, ByVal SQL As String, ByVal Parameters As Object()) As SqliteCommand
            Connection.Open()
            Dim Cmd As New SqliteCommand(SQL, Connection)
            For i As Integer = 0 To Parameters.Length - 1
                Cmd.Parameters.AddWithValue("@p" & i, Parameters(i))
            Next
            Return Cmd
        End Function

    End Class

End Namespace
