<%@ Page Language="C#" Inherits="Album_Fotos.Exibir" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Exibir Fotos</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:Repeater ID="Repeater1" runat="server" DataSourceID="SqlDataSource1">
            <ItemTemplate>
                <p><img src="Imagem.aspx?id=<%# Eval("id") %>" alt="" /><br />
                    <%# HttpUtility.HtmlEncode(Eval("mensagem")) %> - <%# Eval("data") %></p>
            </ItemTemplate>
        </asp:Repeater>
        <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:ConexaoSQLFotos %>"
            SelectCommand="SELECT id, mensagem, data FROM Fotos" />
        <asp:Button ID="btnRetornar" runat="server" Text="Retornar" OnClick="btnRetornar_Click" />
    </form>
</body>
</html>
