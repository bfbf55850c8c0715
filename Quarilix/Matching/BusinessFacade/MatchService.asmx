<%@ WebService Language="C#" Class="Quarilix.Matching.BusinessFacade.MatchService" %>
