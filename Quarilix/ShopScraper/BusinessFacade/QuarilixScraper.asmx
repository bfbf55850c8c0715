<%@ WebService Language="C#" Class="Quarilix.ShopScraper.BusinessFacade.QuarilixScraper" %>
