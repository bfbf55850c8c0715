<%@ Application Inherits="Quarilix.ShopScraper.BusinessFacade.Global" Language="C#" %>
