' Stand-in for the SQL Server providers that QuabeTix (System.Data.SqlClient) and the Questionnaire
' data access (System.Data.OleDb) call: SQL Server and its OLE DB provider can't be had here, so
' these classes run the same statements on SQLite files through Mono.Data.Sqlite. Mono.Data.Sqlite's
' classes are sealed, so each class here is a thin wrapper over one of them, with only the members
' that the callers use. It is compiled from source into both parts, so its types are taken before
' those of System.Data.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection
        Friend ReadOnly Inner As New SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Inner.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class SqlCommand
        Friend ReadOnly Inner As New SqliteCommand

        Public WriteOnly Property Connection() As SqlConnection
            Set(ByVal value As SqlConnection)
                Inner.Connection = value.Inner
            End Set
        End Property

        Public WriteOnly Property CommandText() As String
            Set(ByVal value As String)
                Inner.CommandText = value
            End Set
        End Property

        ' Mono.Data.Sqlite binds "?" marks by position when the parameters are named "@...".
        Public ReadOnly Property Parameters() As SqliteParameterCollection
            Get
                Return Inner.Parameters
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function
    End Class

    Public Class SqlDataAdapter
        Public SelectCommand As SqlCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As SqlConnection)
            SelectCommand = New SqlCommand
            SelectCommand.CommandText = selectCommandText
            SelectCommand.Connection = selectConnection
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Using Adapter As New SqliteDataAdapter(SelectCommand.Inner)
                Return Adapter.Fill(dataSet)
            End Using
        End Function

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Using Adapter As New SqliteDataAdapter(SelectCommand.Inner)
                Return Adapter.Fill(dataSet, srcTable)
            End Using
        End Function
    End Class

End Namespace

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Inherits SqlClient.SqlConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub
    End Class

    Public Class OleDbCommand
        Inherits SqlClient.SqlCommand
    End Class

    Public Class OleDbDataAdapter
        Inherits SqlClient.SqlDataAdapter
    End Class

End Namespace
