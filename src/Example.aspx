<%@ Page Language="VB" Inherits="RenleTec.Example" %>
<html>
<body>
    <form id="frmExample" runat="server">
        <h1>Categories</h1>
        <asp:GridView ID="grdCategories" runat="server" />
    </form>
</body>
</html>
