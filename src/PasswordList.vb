Namespace Passwordstate

    Public Class PasswordList

        ' The given password lists that the session's user has permission on, read from App_Data
        Public Shared Function QueryPasswordListAccess(PasswordListIDs As String()) As DataTable
            Dim ds As New DataSet
            ds.ReadXml(HttpContext.Current.Server.MapPath("~/App_Data/PasswordLists.xml"))
            Dim UserName As String = CStr(HttpContext.Current.Session("UserName"))
            ' Clone copies only the schema, so dt starts empty but has the columns that ImportRow
            ' needs.
            Dim dt As DataTable = ds.Tables("PasswordLists").Clone

            For Each dr As DataRow In ds.Tables("PasswordLists").Rows
                Dim PasswordListID As String = dr("PasswordListID").ToString
                ' A row is kept only when its ID is among those requested and some Permissions row
                ' pairs that ID with the session's user name. IDs and names are compared as
                ' strings.
                If PasswordListIDs.Contains(PasswordListID) AndAlso
                   ds.Tables("Permissions").Select().Any(Function(p) p("PasswordListID").ToString = PasswordListID AndAlso p("UserName").ToString = UserName) Then
                    dt.ImportRow(dr)
                End If
            Next

            ' dt comes from Clone and holds imported rows, so it stays usable after the DataSet is
            ' disposed.
            ds.Dispose()
            Return dt
        End Function

    End Class

End Namespace
