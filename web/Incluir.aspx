<%@ Page Language="C#" Inherits="Album_Fotos.Incluir" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Incluir Foto</title>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <p>Foto: <asp:FileUpload ID="fupFoto" runat="server" />
            <asp:CustomValidator ID="cusVal" runat="server" ErrorMessage="Arquivo de imagem inválido" OnServerValidate="cusVal_ServerValidate" /></p>
        <p>Mensagem: <asp:TextBox ID="txtMensagem" runat="server" /></p>
        <p>Data: <asp:TextBox ID="txtData" runat="server" /></p>
        <asp:Calendar ID="calFoto" runat="server" OnSelectionChanged="calFoto_SelectionChanged" />
        <p><asp:Label ID="lblmsg" runat="server" /></p>
        <asp:Button ID="btnEnviar" runat="server" Text="Enviar" OnClick="btnEnviar_Click" />
        <asp:Button ID="btnRetornar" runat="server" Text="Retornar" CausesValidation="false" OnClick="btnRetornar_Click" />
    </form>
</body>
</html>
