<%@ Application Inherits="Quarilix.Questionnaire.BusinessFacade.Global" Language="C#" %>
