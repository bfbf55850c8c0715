' Shows the NeighbourhoodInfo rows for the State and City given in the query string, which is
' where the start page's fourth link points. Page_Load opens a connection from the
' ConnectionString app setting, runs a parameterised SELECT into a DataSet and binds it to
' dgrInfo. Status goes to lblMessage. The connection stays open through Fill and binding and is
' closed either on the early exit or in the Finally block.
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Collections.Specialized

Public Class Neighbourhood
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
    Protected WithEvents dgrInfo As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblNeighborhoodInfo As System.Web.UI.WebControls.Label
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

        ' Cleared first so that only messages set during this request are shown.
        lblMessage.Text = ""

        myQuerystring = Request.QueryString

        ' A single query key of any name passes this check: ?State=WA alone goes ahead with City
        ' bound as an empty string, so only rows whose City is empty match.
        If (myQuerystring.Count >= 1) Then
            Dim sqlStatement As String

            sqlStatement = "SELECT * FROM NeighbourhoodInfo WHERE State = @State AND City = @City"

            myDataAdapter = New SqlDataAdapter(sqlStatement, myConn)
            myDataAdapter.SelectCommand.Parameters.AddWithValue("@State", If(myQuerystring("State"), ""))
            myDataAdapter.SelectCommand.Parameters.AddWithValue("@City", If(myQuerystring("City"), ""))
            myDataAdapter.Fill(myDataset)
        Else
            lblMessage.Text = "The request could not be processed. Please ensure that the following parameters are included in the querystring: Cat, State and City"
            myConn.Close()
            Exit Sub
        End If

        Try
            dgrInfo.DataSource = myDataset
            dgrInfo.DataBind()
            ' Zero bound items means the query returned no rows.
            If (dgrInfo.Items.Count = 0) Then
                lblMessage.Text = "No records met your criteria"
            End If
        Catch ex As Exception
            lblMessage.Text = "Next error occured: " & Err.Description
        Finally
            myConn.Close()
        End Try
    End Sub

    Private Sub dgrInfo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgrInfo.SelectedIndexChanged

    End Sub
End Class
