<%@ Application Language="C#" Inherits="Album_Fotos.Global" %>
