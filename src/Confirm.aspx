<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Confirm.aspx.vb" Inherits="TerminalHRM.Confirm" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Account confirmation</title></head>
<body>
    <h2>Account confirmation</h2>
    <p><asp:Literal runat="server" ID="StatusMessage" /></p>
</body>
</html>
