Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' The QuabeTix site, served at /QuabeTix.
Public Class QuabeTixTests

    ''' <summary>
    ''' Tests run against the live site over HTTP, and every check matches the rendered HTML
    ''' literally. GetPage downloads one page under the site root. The postback test first reads the
    ''' hidden fields from the start page, then posts them back with a state and a city, and finally
    ''' follows one of the links it gets. The other tests request the Locations and Neighbourhood
    ''' pages directly with query strings.
    ''' </summary>
    Private Const Site As String = "http://localhost/QuabeTix/"

    Private Shared Function GetPage(ByVal url As String) As String
        Using client As New WebClient
            Return client.DownloadString(Site & url)
        End Using
    End Function

    <Fact>
    Public Sub APostbackWithAStateAndACitySetsTheFourLinks()
        Dim form As New Specialized.NameValueCollection
        ' Each hidden input is copied by name and value only when its attributes are rendered as
        ' name, id and value in that order with double quotes; a field written any other way is
        ' missed and left out of the postback.
        For Each hidden As Match In Regex.Matches(GetPage("Cdefault.aspx"), "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(hidden.Groups(1).Value) = hidden.Groups(2).Value
        Next
        ' Naming txtCity as the event target makes ASP.NET handle the post as a change of the city
        ' box.
        form("__EVENTTARGET") = "txtCity"
        form("txtState") = "NY"
        form("txtCity") = "New York"
        Dim page As String
        Using client As New WebClient
            ' The reply is decoded as ASCII, so the expected strings must stay ASCII.
            page = Text.Encoding.ASCII.GetString(client.UploadValues(Site & "Cdefault.aspx", form))
        End Using

        ' The hrefs are matched HTML-encoded, with & written as &amp; and the space in the city as
        ' +.
        Assert.Contains("href=""Locations.aspx?Cat=Pizzeria&amp;State=NY&amp;City=New+York""", page)
        Assert.Contains("href=""Locations.aspx?Cat=Hardware+Stores&amp;State=NY&amp;City=New+York""", page)
        Assert.Contains("href=""Locations.aspx?Cat=Groceries&amp;State=NY&amp;City=New+York""", page)
        Assert.Contains("href=""Neighbourhood.aspx?State=NY&amp;City=New+York""", page)
        Assert.Contains(">Green Basket Market<", GetPage("Locations.aspx?Cat=Groceries&State=NY&City=New York"))
    End Sub

    <Fact>
    Public Sub LocationsListsTheRowsOfACategoryInACity()
        Dim page As String = GetPage("Locations.aspx?Cat=Pizzeria&State=NY&City=New York")
        Assert.Contains("Locations: Pizzeria", page)
        ' Exactly two cells carry the category in the data colour, so the page must show two rows.
        Assert.Equal(2, Regex.Matches(page, "<td><font color=""#8C4510"">Pizzeria</font></td>").Count)
        Assert.Contains("<td><font color=""#8C4510"">Pizzeria</font></td><td><font color=""#8C4510"">Brick Oven Co</font></td>" &
            "<td><font color=""#8C4510"">48 Bleecker St</font></td><td><font color=""#8C4510"">10012</font></td>" &
            "<td><font color=""#8C4510"">New York</font></td><td><font color=""#8C4510"">NY</font></td>" &
            "<td><font color=""#8C4510"">212-555-0177</font></td>", page)
        Assert.Contains("href=""Cdefault.aspx""", page)
    End Sub

    <Fact>
    Public Sub LocationsSaysWhenNoRowMatches()
        Dim page As String = GetPage("Locations.aspx?Cat=Hardware+Stores&State=CA&City=San Diego")
        Assert.Contains("No records met your criteria", page)
        ' With no matching row, no cell in the data colour may appear at all.
        Assert.DoesNotContain("8C4510", page)
    End Sub

    <Fact>
    Public Sub LocationsAsksForTheParametersWhenFewerThanTwoAreGiven()
        ' Only Cat is given here, which is fewer than two parameters.
        Assert.Contains("Please ensure that the following parameters are included in the querystring: Cat, State and City",
            GetPage("Locations.aspx?Cat=Pizzeria"))
    End Sub

    <Fact>
    Public Sub NeighbourhoodListsTheFactsOfOneCity()
        Dim page As String = GetPage("Neighbourhood.aspx?State=CA&City=San Diego")
        Assert.Contains("<td><font color=""#8C4510"">1386932</font></td><td><font color=""#8C4510"">Los Angeles</font></td>", page)
        Assert.Contains("<td><font color=""#8C4510"">4.1%</font></td>", page)
        ' This value must not appear on this city's page.
        Assert.DoesNotContain("8336817", page)
    End Sub

End Class
