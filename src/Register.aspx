<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Register.aspx.vb" Inherits="TerminalHRM.Register" %>
<%@ Register Src="~/OpenAuthProviders.ascx" TagPrefix="uc" TagName="OpenAuthProviders" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Register</title></head>
<body>
    <form runat="server">
        <h2>Create a new account</h2>
        <p><asp:Literal runat="server" ID="ErrorMessage" /></p>
        <p><asp:Label runat="server" AssociatedControlID="Email">Email</asp:Label>
            <asp:TextBox runat="server" ID="Email" TextMode="Email" /></p>
        <p><asp:Label runat="server" AssociatedControlID="Password">Password</asp:Label>
            <asp:TextBox runat="server" ID="Password" TextMode="Password" /></p>
        <p><asp:Label runat="server" AssociatedControlID="ConfirmPassword">Confirm password</asp:Label>
            <asp:TextBox runat="server" ID="ConfirmPassword" TextMode="Password" />
            <asp:CompareValidator runat="server" ControlToCompare="Password" ControlToValidate="ConfirmPassword" Display="Dynamic" ErrorMessage="The password and confirmation password do not match." /></p>
        <asp:Button runat="server" OnClick="CreateUser_Click" Text="Register" />
        <h3>Or use another service</h3>
        <uc:OpenAuthProviders runat="server" />
    </form>
</body>
</html>
