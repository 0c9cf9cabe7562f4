<%@ Application Language="C#" Inherits="ASP.Global_asax" %>
