<%@ Page Title="Início" Language="C#" MasterPageFile="~/Site.Master" Inherits="Album_Fotos._Default" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <p>Inclua suas fotos e veja o álbum.</p>
</asp:Content>
