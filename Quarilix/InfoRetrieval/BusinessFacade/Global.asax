<%@ Application Inherits="Quarilix.InfoRetrieval.BusinessFacade.Global" Language="C#" %>
