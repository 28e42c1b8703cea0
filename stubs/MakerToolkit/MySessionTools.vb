' Stand-in for the maker's MySessionTools library and its sign-in: the session values that the
' pages read, and a small sign-in handler that fills them; not part of the product.
Namespace MySessionTools

    Public Class SessionManager
        ''' <summary>The working year, as a ROC year (西元 - 1911).</summary>
        Public Shared ReadOnly Property Default_Year As Integer
            Get
                Return MyExtensionsTools.ExtenNum.ToMyInteger(HttpContext.Current.Session("Default_Year") & "")
            End Get
        End Property

        Public Shared ReadOnly Property Default_Month As Integer
            Get
                Return MyExtensionsTools.ExtenNum.ToMyInteger(HttpContext.Current.Session("Default_Month") & "")
            End Get
        End Property

        Public Shared ReadOnly Property Login_UserName As String
            Get
                Return HttpContext.Current.Session("Login_UserName") & ""
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Sign-in stand-in (SignIn.axd, registered in web.config): asks for a user name, the year (ROC)
    ''' and the month, keeps them in the session and sends the user back to ReturnUrl. It checks no
    ''' password.
    ''' </summary>
    Public Class SignInHandler
        Implements IHttpHandler, SessionState.IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
            With context.Request
                If .HttpMethod = "POST" AndAlso Trim(.Form("user")) <> "" Then
                    context.Session("Login_UserName") = Trim(.Form("user"))
                    context.Session("Default_Year") = MyExtensionsTools.ExtenNum.ToMyInteger(.Form("year"))
                    context.Session("Default_Month") = MyExtensionsTools.ExtenNum.ToMyInteger(.Form("month"))
                    context.Response.Redirect(If(.QueryString("ReturnUrl"), "~/FrmActPayee.aspx"))
                    Return
                End If
            End With
            context.Response.ContentType = "text/html"
            context.Response.Write(String.Format("<html><head><meta charset=""utf-8"" /><title>登入</title></head><body><form method=""post"">" &
                "使用者 <input name=""user"" /> 年度 <input name=""year"" value=""{0}"" /> 月份 <input name=""month"" value=""{1}"" /> " &
                "<input type=""submit"" value=""登入"" /></form></body></html>", Today.Year - 1911, Today.Month))
        End Sub
    End Class

End Namespace
