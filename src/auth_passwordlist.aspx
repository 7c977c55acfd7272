<%@ Page Language="VB" AutoEventWireup="false" Debug="true" ViewStateEncryptionMode="Always" CodeBehind="auth_passwordlist.aspx.vb" Inherits="passwords_auth_auth_passwordlist" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title></title>
    <asp:Literal ID="litHead" runat="server"></asp:Literal>
</head>
<body>
    <form id="form1" runat="server">
    <div>
    
    </div>
    </form>
</body>
</html>
