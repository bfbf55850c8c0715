<%@ WebService Language="C#" Class="Quarilix.InfoRetrieval.BusinessFacade.InfoRetrievalFacade" %>
