<%@ Page Inherits="SimplestWebControlClientVB.WebForm1" %>
<%@ Register TagPrefix="cc1" Namespace="SimplestWebControlVB" Assembly="SimplestWebControlVB" %>
<html>
<body>
  <form id="Form1" runat="server">
    <cc1:SimplestWebControlCtrlVB id="SimplestWebControlCtrlVB1" runat="server" Text="Hello from the control" ForeColor="Red" />
  </form>
</body>
</html>
