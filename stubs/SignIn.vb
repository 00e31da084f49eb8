' STAND-IN for the EMR's sign-in, for development and tests only: it is not part of the product.
' SignIn.ashx?user=U001&ReturnUrl=/DynSave.aspx?... puts a user of the users table (by user code; the
' first one when none is given) into the session as the EMR's sign-in does (UserCode, UserName,
' UserRealName, HoCode) and redirects to ReturnUrl (a path on this site), or lists the users.
Imports System.Configuration
Imports System.Web
Imports System.Web.SessionState
Imports Npgsql

Public Class SignInHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim code As String = If(context.Request.QueryString("user"), "").Trim()
        Dim returnUrl As String = If(context.Request.QueryString("ReturnUrl"), "")
        Dim found As Boolean = False
        Dim users As New List(Of String)
        Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand("SELECT user_code, username, realname, ho_code FROM users ORDER BY user_code", conn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        users.Add(reader.GetString(0) & " " & reader.GetString(1))
                        If Not found AndAlso (code = "" OrElse String.Equals(reader.GetString(0), code, StringComparison.OrdinalIgnoreCase)) Then
                            context.Session("UserCode") = reader.GetString(0)
                            context.Session("UserName") = reader.GetString(1)
                            context.Session("UserRealName") = If(reader.IsDBNull(2), "", reader.GetString(2))
                            context.Session("HoCode") = If(reader.IsDBNull(3), "", reader.GetString(3))
                            found = True
                        End If
                    End While
                End Using
            End Using
        End Using

        If Not found Then
            context.Response.StatusCode = 403
            context.Response.ContentType = "text/plain"
            context.Response.Write("No user " & code)
        ElseIf returnUrl.StartsWith("/") AndAlso Not returnUrl.StartsWith("//") Then
            context.Response.Redirect(returnUrl, False)
        Else
            context.Response.ContentType = "text/plain"
            context.Response.Write("Signed in as " & CStr(context.Session("UserCode")) & " (stand-in sign-in). Users: " & String.Join(", ", users))
        End If
    End Sub

End Class
