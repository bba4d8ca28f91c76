<%@ Page AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="SiePdvWeb._Default" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Reportes Web</title>
</head>
<body>
    <form id="form1" runat="server">
        <%-- Mono's ScriptManager.RegisterStartupScript writes nothing on a page without one (.NET
             falls back to ClientScript): btn17's alert needs it. --%>
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Image ID="Image4" runat="server" AlternateText="Sierra" />
        <asp:Label ID="Label3" runat="server" />
        <p>
            <asp:Label ID="Label4" runat="server" Text="Sucursal:" />
            <asp:DropDownList ID="DropDownList1" runat="server" />
            <asp:Label ID="Label2" runat="server" Text="Contraseña:" />
            <asp:TextBox ID="txtPsw" runat="server" TextMode="Password" />
        </p>
        <p>
            <asp:Button ID="btn11" runat="server" Text="Alto movimiento PLU por cantidad" />
            <asp:Button ID="btn16" runat="server" Text="Cortesías y descuentos" />
            <asp:Button ID="btn17" runat="server" Text="Cancelaciones" />
            <asp:Button ID="btn27" runat="server" Text="Ventas del día" />
            <asp:Button ID="btn30" runat="server" Text="Estadística de ventas" />
        </p>
        <asp:Label ID="lblMsg" runat="server" Visible="false" />
        <asp:Image ID="Image3" runat="server" AlternateText="Sierra" />
    </form>
</body>
</html>
