<%@ Page Language="C#" AutoEventWireup="false" Inherits="Fennoren.WebForm1" %>
<html>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>
