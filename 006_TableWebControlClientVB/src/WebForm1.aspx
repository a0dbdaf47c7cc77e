<%@ Page Inherits="TableWebControlClientVB.WebForm1" %>
<%@ Register TagPrefix="cc1" Namespace="TableWebControlClientVB.WebControlLibrary1" Assembly="TableWebControlClientVB" %>
<html>
<body>
  <form id="Form1" runat="server">
    <asp:Label id="Label1" runat="server">Click a cell of the table</asp:Label>
    <cc1:WebCustomControl1 id="WebCustomControl11" runat="server" />
  </form>
</body>
</html>
