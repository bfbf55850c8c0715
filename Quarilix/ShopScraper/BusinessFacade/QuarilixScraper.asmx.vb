Option Explicit On 
Option Strict On

Imports System.Web.Services
Imports System.ComponentModel

<WebService(Namespace:="http://tempuri.org/")> _
Public Class QuarilixScraper
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Frees the container created in InitializeComponent before the base class releases its
    ''' own resources.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


#End Region

#Region "Public WebMethods as service offering to the client"

    ''' <summary>
    ''' ShopScraper method to scrape a list of fortune 500 companies's
    ''' shopping addresses
    ''' </summary>
    ''' <param name="pState">State</param>
    ''' <param name="pCity">City</param>
    ''' <returns>Shop list with addresses</returns>
    <WebMethod()> _
    Public Function GetShoppingAddresses(ByVal pState As String, _
                                         ByVal pCity As String) _
                                         As String

        ' Start index for both the category loop and the address loop.
        Const DEFAULT_CATEGORY_INDEX As Byte = 0

        'Expected Web service return value
        Dim lShoppingAddressesXML As String

        ' A Nothing argument compares equal to "" in Visual Basic, so it also gets this
        ' message. Both sides are evaluated because Or does not short-circuit.
        If pState = "" Or pCity = "" Then
            Return "State and city should be provided."
        End If

        Try
            'Create and initialize our scraper with state and city passed.
            Dim lAddressScraper As _
                New DataAccess.AddressScraper(pState, pCity)
            Dim lListOfCategories() As _
                DataAccess.AddressScraper. _
                Hits = lAddressScraper.ScrapeShoppingAddresses()

            lShoppingAddressesXML = "<ShoppingAddresses>"

            'Iterate through each category in our default city
            Dim lCatIdx As Byte
            Dim lAddIdx As Integer
            ' A Length above 256 makes CByte throw OverflowException, which ends in the Catch
            ' block. A category without addresses gives an empty element.
            For lCatIdx = DEFAULT_CATEGORY_INDEX To CByte(lListOfCategories.Length - 1)
                ' Nothing entries are skipped, so no element is written for them.
                If lListOfCategories(lCatIdx) Is Nothing = False Then

                    lShoppingAddressesXML += "<" & _
                        lListOfCategories(lCatIdx).Category & ">"

                    'Iterate through each addresses to construct our XML document.
                    For lAddIdx = DEFAULT_CATEGORY_INDEX To _
                        lListOfCategories(lCatIdx).Addresses.Length - 1

                        'Retrieve the addresses on each category
                        If lListOfCategories(lCatIdx).Addresses(lAddIdx) Is Nothing = False Then
                            'Append addresses on each category
                            lShoppingAddressesXML += "<address>"
                            With lListOfCategories(lCatIdx).Addresses(lAddIdx)
                                lShoppingAddressesXML += _
                                    "<name>" & System.Security.SecurityElement.Escape(.Name) & "</name>" & _
                                    "<street>" & System.Security.SecurityElement.Escape(.Street) & "</street>" & _
                                    "<zip>" & System.Security.SecurityElement.Escape(.Zip) & "</zip>" & _
                                    "<state>" & System.Security.SecurityElement.Escape(.State) & "</state>" & _
                                    "<city>" & System.Security.SecurityElement.Escape(.City) & "</city>" & _
                                    "<phone>" & System.Security.SecurityElement.Escape(.Phone) & "</phone>"
                            End With
                            lShoppingAddressesXML += "</address>"
                        End If
                    Next
                    ' The closing tag reuses the Category text so it matches the opening tag.
                    lShoppingAddressesXML += "</" & _
                        lListOfCategories(lCatIdx).Category & ">"
                End If
            Next

            lShoppingAddressesXML += "</ShoppingAddresses>"

        Catch ex As Exception
            ' Entries go to the local machine's Application log under the source
            ' QuarilixScraper.
            Dim logger As New System.Diagnostics.EventLog("application", ".", "QuarilixScraper")
            logger.WriteEntry("Exception, " & ex.Source & ": " & ex.Message)
            ' This replaces any partly built XML, so a failure returns only this plain text
            ' and never a half-built document.
            lShoppingAddressesXML = _
                "Webservice is currently not available. Sorry " & _
                "for the inconvenience."
        End Try

        'Return our shopping addresses list
        Return lShoppingAddressesXML

    End Function


#End Region

End Class
