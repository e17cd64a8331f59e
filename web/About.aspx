<%@ Page Title="Sobre" Language="C#" MasterPageFile="~/Site.Master" Inherits="Album_Fotos.About" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Sobre</h2>
    <p>Álbum de fotos: cada foto é guardada com uma mensagem e uma data.</p>
</asp:Content>
