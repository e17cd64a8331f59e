<%@ Page Language="C#" Inherits="Album_Fotos.Imagem" %>
