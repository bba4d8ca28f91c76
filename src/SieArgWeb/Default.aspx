<%@ Page AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="SieArgWeb._Default" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Reportes Web</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:Image ID="Image4" runat="server" AlternateText="Sierra" />
        <asp:Label ID="Label3" runat="server" />
        <p>
            <asp:Label ID="Label4" runat="server" Text="Sucursal:" />
            <asp:DropDownList ID="DropDownList1" runat="server" />
            <asp:Label ID="Label2" runat="server" Text="Contraseña:" />
            <asp:TextBox ID="txtPsw" runat="server" TextMode="Password" />
        </p>
        <p>
            <asp:Button ID="btn01" runat="server" Text="Reporte 01" />
            <asp:Button ID="btn02" runat="server" Text="Reporte 02" />
            <asp:Button ID="btn03" runat="server" Text="Reporte 03" />
            <asp:Button ID="btn04" runat="server" Text="Reporte 04" />
            <asp:Button ID="btn05" runat="server" Text="Reporte 05" />
            <asp:Button ID="btn07" runat="server" Text="Reporte 07" />
        </p>
        <asp:Label ID="lblMsg" runat="server" Visible="false" />
        <asp:Image ID="Image3" runat="server" AlternateText="Sierra" />
    </form>
</body>
</html>
