<%@ Page Inherits="ejemplo.Demo" %>
<%@ Register TagPrefix="cc" Namespace="controles" Assembly="controles" %>
<!DOCTYPE html>
<html>
<head><title>controles</title></head>
<body>
<form runat="server">
    <p>samm_opcionReporte <asp:TextBox ID="txtOpciones" runat="server" Text="comercial.GL|uno.tw" /></p>
    <p>opci&oacute;n <asp:TextBox ID="txtNombre" runat="server" Text="uno" /></p>
    <p>txtTitulo <asp:TextBox ID="txtTitulo" runat="server" /></p>
    <p>
        <cc:BotonImagen ID="btnGuardar" runat="server" ImageUrl="~/img/botones/guardar.gif"
            OnClientClick="document.body.style.cursor='wait'" OnClick="btnGuardar_Click" />
        <cc:BotonImagen ID="btnBorrar" runat="server" ImageUrl="~/img/botones/Borrar.gif" Enabled="false"
            OnClick="btnBorrar_Click" />
    </p>
    <p>Reporte.opciones: <asp:Label ID="lblOpcion" runat="server" /></p>
    <p>Reporte.GetItemValue: <asp:Label ID="lblTitulo" runat="server" /></p>
    <p>Reporte.imagen: <asp:Label ID="lblImagen" runat="server" /></p>
</form>
</body>
</html>
