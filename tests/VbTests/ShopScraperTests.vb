Imports System.Net
Imports System.Xml
Imports Xunit

' The ShopScraper service, served at /QuarilixShopScraper, scraping the QuabeTix Locations page.
Public Class ShopScraperTests

    ''' <summary>
    ''' Posts a hand-built SOAP request to the scraper service and returns the text of its result
    ''' element. Most tests parse that text again as XML, with addresses grouped under one element
    ''' per category. The refusal and failure cases instead compare it to fixed messages.
    ''' </summary>
    Private Shared Function GetShoppingAddresses(ByVal State As String, ByVal City As String) As String
        Dim Reply As New XmlDocument
        Using client As New WebClient
            ' The quoted SOAPAction header names the operation that the service runs.
            client.Headers("Content-Type") = "text/xml; charset=utf-8"
            client.Headers("SOAPAction") = """http://tempuri.org/GetShoppingAddresses"""
            ' State and City are inserted without escaping, so callers must pass already-escaped
            ' text, as the failure test does.
            Reply.LoadXml(client.UploadString("http://localhost/QuarilixShopScraper/QuarilixScraper.asmx",
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                "<GetShoppingAddresses xmlns=""http://tempuri.org/""><pState>" & State & "</pState><pCity>" & City &
                "</pCity></GetShoppingAddresses></soap:Body></soap:Envelope>"))
        End Using
        ' InnerText gives the service's string unescaped, which is why it can be loaded as XML
        ' again.
        Return Reply.GetElementsByTagName("GetShoppingAddressesResult")(0).InnerText
    End Function

    Private Shared Function Xml(ByVal Text As String) As XmlDocument
        ' Assigning to the function name sets the value it returns.
        Xml = New XmlDocument
        Xml.LoadXml(Text)
    End Function

    <Fact>
    Public Sub GetShoppingAddressesGivesTheAddressesOfEachCategory()
        Dim Addresses As XmlDocument = Xml(GetShoppingAddresses("NY", "New York"))
        Assert.Equal(2, Addresses.SelectNodes("/ShoppingAddresses/Pizzerias/address").Count)
        Assert.Equal(2, Addresses.SelectNodes("/ShoppingAddresses/Groceries/address").Count)
        Assert.Equal(1, Addresses.SelectNodes("/ShoppingAddresses/HardwareStores/address").Count)
        Dim Shop As XmlNode = Addresses.SelectSingleNode("//address[name='Nuts and Bolts']")
        Assert.Equal("Nuts and Bolts|15 Canal St|10002|NY|New York|212-555-0192", String.Join("|",
            Shop("name").InnerText, Shop("street").InnerText, Shop("zip").InnerText, Shop("state").InnerText,
            Shop("city").InnerText, Shop("phone").InnerText))
        ' An & in a name reaches XPath unescaped once the result is parsed.
        Assert.NotNull(Addresses.SelectSingleNode("/ShoppingAddresses/Groceries/address[name='Bread & Butter']"))
    End Sub

    <Fact>
    Public Sub AScrapeWhosePagesFailGivesNoAddressesOfTheOneBefore()
        ' A successful scrape runs first, so the next reply must not reuse its addresses.
        GetShoppingAddresses("NY", "New York")
        ' "&lt;b&gt;" reaches the service as "<b>" once the envelope is parsed.
        Assert.Equal("Webservice is currently not available. Sorry for the inconvenience.", GetShoppingAddresses("NY", "&lt;b&gt;"))
    End Sub

    <Fact>
    Public Sub ACategoryWithoutAddressesGivesAnEmptyElement()
        Dim Addresses As XmlDocument = Xml(GetShoppingAddresses("CA", "San Diego"))
        Assert.Equal(1, Addresses.SelectNodes("/ShoppingAddresses/Pizzerias/address").Count)
        Dim HardwareStores As XmlNode = Addresses.SelectSingleNode("/ShoppingAddresses/HardwareStores")
        Assert.NotNull(HardwareStores)
        ' An empty category still gets its element, with no child nodes at all.
        Assert.False(HardwareStores.HasChildNodes)
    End Sub

    <Fact>
    Public Sub AnEmptyStateOrCityIsRefused()
        ' An empty value on either side gets a fixed message instead of XML.
        Assert.Equal("State and city should be provided.", GetShoppingAddresses("", "New York"))
        Assert.Equal("State and city should be provided.", GetShoppingAddresses("NY", ""))
    End Sub

End Class
