' Runs against the page as ./serve serves it, signed in as users of stubs/users
Public Class PageTests

    ''' <summary>
    ''' The PORT environment variable overrides the port, which falls back to 8080 when it is unset.
    ''' </summary>
    Private Shared ReadOnly PageUrl As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/passwords/auth/auth_passwordlist.aspx"
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test has its own cookies and its own
    ''' server session.
    ''' </summary>
    Private ReadOnly Cookies As New CookieContainer

    ' Opens the page as User in this test's session and returns where it redirects to
    Private Function Open(User As String, Query As String) As String
        Dim Request As HttpWebRequest = CType(WebRequest.Create(PageUrl & Query), HttpWebRequest)
        ' Redirects are not followed, so the 302 comes back and its Location header can be
        ' checked.
        Request.AllowAutoRedirect = False
        Request.CookieContainer = Cookies
        ' Each stub user's password is the name plus "-pass", so alice signs in as
        ' alice:alice-pass.
        Request.Headers("Authorization") = "Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes(User & ":" & User & "-pass"))
        Using Response As HttpWebResponse = CType(Request.GetResponse(), HttpWebResponse)
            Assert.Equal(HttpStatusCode.Found, Response.StatusCode)
            Return Response.Headers("Location")
        End Using
    End Function

    <Fact>
    Public Sub FromNavTreeGoesToTheListsAuthenticationPage()
        Dim Query As String = "?FromNavTree=True&SortSeed=" & Passwordstate.Crypto.XOREncryption("9119", "1")
        Assert.Equal("/passwords/auth/password.aspx" & Query, Open("alice", Query))
    End Sub

    <Fact>
    Public Sub OpeningAgainInTheSessionAppendsTheEncodedID()
        Dim SortSeed As String = Passwordstate.Crypto.XOREncryption("9119", "3")
        Open("alice", "?FromNavTree=True&SortSeed=" & SortSeed)
        ' This request has no query, so the expected SortSeed can only come from the session that
        ' the first request set up.
        Assert.Equal("/passwords/auth/duo.aspx?&SortSeed=" & SortSeed, Open("alice", ""))
    End Sub

    <Fact>
    Public Sub UserWithoutPermissionGoesToAnErrorPage()
        ' The leading "?" is left off so the same text can be rebuilt into the expected location
        ' below.
        Dim Query As String = "FromNavTree=True&SortSeed=" & Passwordstate.Crypto.XOREncryption("9119", "1")
        Assert.Equal("/error/insufficientpermissions3.aspx", Open("bob", "?" & Query))
        Assert.Equal("/error/insufficientpermissions4.aspx?" & Query & "&ViewPassword=1", Open("bob", "?" & Query & "&ViewPassword=1"))
    End Sub

    <Fact>
    Public Sub XOREncryptionGivesHexadecimalThatXORDecryptionUndoes()
        ' Five characters against a four-character key make the fifth character reuse the key's
        ' first character.
        Dim Encoded As String = Passwordstate.Crypto.XOREncryption("9119", "12345")
        Assert.Matches("^[0-9A-F]+$", Encoded)
        Assert.NotEqual("12345", Encoded)
        Assert.Equal("12345", Passwordstate.Crypto.XORDecryption("9119", Encoded))
    End Sub

End Class
