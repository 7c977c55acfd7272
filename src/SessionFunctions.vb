Namespace Passwordstate

    Public Module SessionFunctions

        ' Keeps the user that the web server signed in; without one, the request goes to the sign-in page
        Public Sub QuerySessionStatus(PagePath As String)
            Dim Context As HttpContext = HttpContext.Current
            Dim UserName As String = Context.Request.ServerVariables("REMOTE_USER")

            If String.IsNullOrEmpty(UserName) Then
                Context.Response.Redirect("/logon.aspx?ReturnUrl=" & HttpUtility.UrlEncode(PagePath))
            End If

            Context.Session("UserName") = UserName
        End Sub

        Public Function ReturnCSSStyling() As String
            Return "<style>body { font-family: Arial, sans-serif; font-size: 12px; }</style>"
        End Function

    End Module

End Namespace
