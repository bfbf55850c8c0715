<%@ Application Inherits="QuabeTix.Global" Language="C#" %>
