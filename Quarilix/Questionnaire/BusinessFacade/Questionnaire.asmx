<%@ WebService Language="C#" Class="Quarilix.Questionnaire.BusinessFacade.Facade" %>
