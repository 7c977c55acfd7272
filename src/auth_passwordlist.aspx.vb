Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Linq
Imports System.Web
Imports System.Collections.Generic
Imports Passwordstate

Partial Public Class passwords_auth_auth_passwordlist
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Runs only on the first request, not on postbacks: it checks the session status for this
    ''' path, injects the page styling, optionally resets the selected list, then calls
    ''' QueryAuthenticationOptions, which redirects in every branch.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        If Me.Page.IsPostBack = False Then

            QuerySessionStatus(Me.Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & ReturnCSSStyling()

            If Request.QueryString("FromNavTree") = "True" Then
                ' Coming from the navigation tree clears any selected password and takes the list
                ' ID from SortSeed, decrypted with the same key QueryAuthenticationOptions uses to
                ' encrypt it, so the value round-trips between these pages.
                Session.Remove("PasswordID")
                Session("PasswordListID") = Passwordstate.Crypto.XORDecryption("9119", Request.QueryString("SortSeed"))
            End If

            QueryAuthenticationOptions()
        End If

    End Sub

#Region " Querying Functions "

    Public Sub QueryAuthenticationOptions()
        Dim PageToRedirectTo As String = ""
        Dim RedirectQueryString As String = ""
        Dim PerSession As Boolean
        Dim AuthenticationType As Integer
        Dim dt As DataTable

        ' Queries access for the single list ID held in session; an empty table is treated as no
        ' permission and sent to an error page.
        dt = PasswordList.QueryPasswordListAccess({CStr(Session("PasswordListID"))})

        If dt.Rows.Count = 0 Then
            ' The presence of a ViewPassword parameter selects the alternate error page and
            ' forwards the full original query string to it.
            If Not (Request.QueryString("ViewPassword") Is Nothing) Then
                Response.Redirect("/error/insufficientpermissions4.aspx?" & Request.QueryString.ToString)
            Else
                Response.Redirect("/error/insufficientpermissions3.aspx")
            End If
        Else
            For Each dr As DataRow In dt.Rows

                AuthenticationType = CInt(dr("AuthenticationType"))
                PerSession = CBool(dr("AuthenticationPerSession"))
                ' Builds "?" plus the current query. For example, "?ViewPassword=5" lacks
                ' SortSeed, so "&SortSeed=" plus the encrypted list ID is appended, letting the
                ' target page recover the list ID the way Page_Load does.
                RedirectQueryString += "?" & Request.QueryString.ToString

                If Not RedirectQueryString.Contains("SortSeed") Then
                    RedirectQueryString += "&SortSeed=" & Passwordstate.Crypto.XOREncryption("9119", dr("PasswordListID").ToString)
                End If

                ' Maps types 0 to 12 to a page, where 0 goes straight to the password view. Any
                ' other value leaves the target empty unless the per-session check below replaces
                ' it.
                Select Case AuthenticationType
                    Case 0
                        PageToRedirectTo = "/passwords/shared/viewpasswords.aspx" & RedirectQueryString
                    Case 1
                        PageToRedirectTo = "/passwords/auth/password.aspx" & RedirectQueryString
                    Case 2
                        PageToRedirectTo = "/passwords/auth/ad.aspx" & RedirectQueryString
                    Case 3
                        PageToRedirectTo = "/passwords/auth/scramble.aspx" & RedirectQueryString
                    Case 4
                        PageToRedirectTo = "/passwords/auth/forms.aspx" & RedirectQueryString
                    Case 5
                        PageToRedirectTo = "/passwords/auth/google.aspx" & RedirectQueryString
                    Case 6
                        PageToRedirectTo = "/passwords/auth/securid.aspx" & RedirectQueryString
                    Case 7
                        PageToRedirectTo = "/passwords/auth/temppincode.aspx" & RedirectQueryString
                    Case 8
                        PageToRedirectTo = "/passwords/auth/authanvil.aspx" & RedirectQueryString
                    Case 9
                        PageToRedirectTo = "/passwords/auth/duo.aspx" & RedirectQueryString
                    Case 10
                        PageToRedirectTo = "/passwords/auth/safenet.aspx" & RedirectQueryString
                    Case 11
                        PageToRedirectTo = "/passwords/auth/otp.aspx" & RedirectQueryString
                    Case 12
                        PageToRedirectTo = "/passwords/auth/radius.aspx" & RedirectQueryString
                End Select

                ' Ordered this way so the check *after* the switch above can force the page through the sessionized state,
                ' regardless of what AuthType is set for this Password List
                If PerSession = True Then
                    ' The flag is keyed per list, for example "PasswordListAuthenticated_42" for
                    ' list 42, so authenticating one list does not skip the prompt for another.
                    If Session("PasswordListAuthenticated_" & Session("PasswordListID")) = True Then
                        PageToRedirectTo = "/passwords/shared/viewpasswords.aspx" & RedirectQueryString
                    End If
                End If

                ' Redirect ends the response, so only the first row's settings are used.
                Response.Redirect(PageToRedirectTo)

            Next

        End If


        dt.Dispose()

    End Sub

#End Region

End Class
