' Lists the AddressDemo rows whose category, state and city match the Cat, State and City
' query-string values, which is where the start page's first three links point. Page_Load opens a
' connection from the ConnectionString app setting and adds the encoded category to the header
' label. It then runs a parameterised SELECT through a data adapter into a DataSet and binds that
' to the grid. Status text goes to txtInfo: a parameter notice when fewer than two query keys
' arrive, a no-records note when the grid is empty, or the error text when binding fails.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Collections.Specialized

Public Class Locations
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents dgrHits As System.Web.UI.WebControls.DataGrid
    Protected WithEvents txtInfo As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblHeader As System.Web.UI.WebControls.Label
    Protected WithEvents hlBack As System.Web.UI.WebControls.HyperLink

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myConn As SqlConnection
        Dim myDataset As New DataSet
        Dim myQuerystring As NameValueCollection
        Dim myDataAdapter As SqlDataAdapter

        myConn = New SqlConnection(ConfigurationSettings.AppSettings.Get("ConnectionString"))
        myConn.Open()

        ' Appends to whatever header text the markup sets; encoding makes the category show as
        ' literal text, and a missing Cat appends nothing.
        lblHeader.Text = lblHeader.Text & Server.HtmlEncode(Request.QueryString("Cat"))

        txtInfo.Text = ""

        myQuerystring = Request.QueryString

        ' Count counts the keys present, not which ones: ?Cat=Groceries&State=WA passes with two
        ' keys, and the absent City is then bound as an empty string, so only rows with an empty
        ' City can match.
        If (myQuerystring.Count >= 2) Then
            Dim sqlStatement As String

            sqlStatement = "SELECT * FROM AddressDemo WHERE Category = @Cat AND State = @State AND City = @City"
            myDataAdapter = New SqlDataAdapter(sqlStatement, myConn)
            myDataAdapter.SelectCommand.Parameters.AddWithValue("@Cat", If(myQuerystring("Cat"), ""))
            myDataAdapter.SelectCommand.Parameters.AddWithValue("@State", If(myQuerystring("State"), ""))
            myDataAdapter.SelectCommand.Parameters.AddWithValue("@City", If(myQuerystring("City"), ""))
            ' Fill runs on the connection already opened above and leaves it open; it is closed in
            ' the Finally block.
            myDataAdapter.Fill(myDataset)
        Else
            txtInfo.Text = "The request could not be processed. Please ensure that the following parameters are included in the querystring: Cat, State and City"
            myConn.Close()
            Exit Sub
        End If

        Try
            dgrHits.DataSource = myDataset
            dgrHits.DataBind()
            ' An empty DataSet binds without error and gives zero grid items, which is how a
            ' no-match result is detected.
            If (dgrHits.Items.Count = 0) Then
                txtInfo.Text = "No records met your criteria"
            End If
        Catch ex As Exception
            txtInfo.Text = "Next error occured: " & Err.Description
        Finally
            myConn.Close()
        End Try
    End Sub
End Class
