Option Strict On

Imports System.Configuration
Imports System.Data.OleDb

''' <summary>
''' Opens connections from the QConnectionString app setting. The caller gets an open connection
''' and must close it.
''' </summary>
Public Class DbConnection

    Const csErrorConnection As String = "Check your database connection. "

    '---------------------------------------------
    'Purpose: Builds the database connection ...
    'Inputs:  none.
    'Outputs: none.
    '---------------------------------------------
    Friend Shared Function BuildDBConn() As OleDbConnection

        Dim sConstr As String
        Dim objConn As OleDbConnection

        ' Any failure here, whether a missing setting or an open error, reaches the caller as
        ' one exception with the same message.
        Try
            sConstr = ConfigurationSettings.AppSettings("QConnectionString")
            objConn = New OleDbConnection(sConstr)
            objConn.Open()
            If objConn.State <> ConnectionState.Open Then
                ' Something went wrong so the connection wasn't opened.
                Throw New Exception(csErrorConnection & sConstr)
            End If

        Catch
            ' This catch block gets the errors thrown within the try block
            ' as well. Throw our own human readable error so that the
            ' errors generated in the try block make more sense.
            Throw New Exception(csErrorConnection & sConstr)
        End Try

        Return objConn

    End Function


End Class
