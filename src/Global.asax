<%@ Application Language="C#" Inherits="Manutencao.Global_asax" %>
