<%@ Application Inherits="RaltaZo.Global" Language="C#" %>
