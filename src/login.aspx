<%@ Page AutoEventWireup="false" Inherits="Login" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title></title>
    <link id="dynamicStyleSheet" runat="server" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        // The account number and password go to the server as typed.
        function onLogin() {
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <div class="login">
            <asp:Image ID="Image2" runat="server" AlternateText="Bank" />
            <h1><asp:Label ID="uxCompanyName" runat="server" /></h1>
            <h2><asp:Label ID="uxLoginCompanyName" runat="server" /></h2>
            <p>Account number<br /><asp:TextBox ID="uxAccountNumber" runat="server" /></p>
            <p>Password<br /><asp:TextBox ID="uxPassword" runat="server" TextMode="Password" /></p>
            <p><asp:Button ID="btnSubmit" runat="server" Text="Login" />
               <asp:LinkButton ID="uxforgetPassword" runat="server" Text="Forgot password?" /></p>
            <asp:HiddenField ID="ux_rc4_rnd_key" runat="server" />
            <asp:ValidationSummary ID="vldSummary" runat="server" />
            <p><asp:Label ID="uxMessageInfo" runat="server" CssClass="message" Visible="false" /></p>
            <p><asp:Label ID="uxSecureInfo" runat="server" CssClass="secure" /></p>
            <p><asp:Label ID="lblPoweredBy" runat="server" /></p>
        </div>
    </form>
</body>
</html>
