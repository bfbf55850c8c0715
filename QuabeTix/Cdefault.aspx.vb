Public Class Cdefault
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents HyperLink4 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblState As System.Web.UI.WebControls.Label
    Protected WithEvents HyperLink3 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents txtState As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCity As System.Web.UI.WebControls.Label
    Protected WithEvents HyperLink2 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents txtCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents Hyperlink1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblInstruction As System.Web.UI.WebControls.Label

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' TextChanged is raised only on a postback, so the links are refreshed on the next round trip,
    ''' not while the visitor types.
    ''' </summary>
    Private Sub txtState_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtState.TextChanged
        ResetURL()

    End Sub

    Private Sub txtCity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCity.TextChanged
        ResetURL()

    End Sub

    ''' <summary>
    ''' Rebuilds all four link targets from the current text of both boxes, so a change to either
    ''' box refreshes every link.
    ''' </summary>
    Private Sub ResetURL()

        Hyperlink1.NavigateUrl = "Locations.aspx?Cat=Pizzeria&State=" & Server.UrlEncode(txtState.Text) & "&City=" & Server.UrlEncode(txtCity.Text)

        ' The plus decodes to a space, so Locations receives the category "Hardware Stores", which
        ' is compared with the Category column.
        HyperLink2.NavigateUrl = "Locations.aspx?Cat=Hardware+Stores&State=" & Server.UrlEncode(txtState.Text) & "&City=" & Server.UrlEncode(txtCity.Text)

        HyperLink3.NavigateUrl = "Locations.aspx?Cat=Groceries&State=" & Server.UrlEncode(txtState.Text) & "&City=" & Server.UrlEncode(txtCity.Text)

        ' No Cat parameter here, because Neighbourhood filters only on State and City.
        HyperLink4.NavigateUrl = "Neighbourhood.aspx?State=" & Server.UrlEncode(txtState.Text) & "&City=" & Server.UrlEncode(txtCity.Text)
    End Sub

End Class
