Option Strict On
Imports System.Web.Services
Imports Quarilix.InfoRetrieval.BusinessRules


''' <summary>
''' Each method hands the request to the rules layer; failures are logged, then raised again so
''' the caller gets a SOAP fault.
''' </summary>
<WebService(Namespace:="http://tempuri.org/")> _
Public Class InfoRetrievalFacade
    Inherits System.Web.Services.WebService

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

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

    <WebMethod()> Public Function RetrieveInfo(ByVal InfoRequestXML As String) As String
        Try
            ' A new rules object is made on every call, none shared between requests.
            Dim objInfoRetrieval As New brInfoRetrieval
            Return objInfoRetrieval.RetrieveInfo(InfoRequestXML)
        Catch ex As Exception
            ' If the event source is not registered, writing tries to create it; lacking the
            ' rights, that throws and hides the original error.
            System.Diagnostics.EventLog.WriteEntry("InfoRetrievalFacade", ex.Message + vbCrLf + "Stacktrace: " + ex.StackTrace)
            ' Catch fills Err from ex; the new error carries the message and stack trace to
            ' the caller, but not the exception type.
            Err.Raise(Err.Number, ex.Source, ex.Message & vbCrLf & "Stacktrace: " & ex.StackTrace)
            Exit Function
        End Try


    End Function

    <WebMethod()> Public Function RetrieveSchema(ByVal InfoRequestXML As String) As String
        Try
            Dim objInfoRetrieval As New brInfoRetrieval
            Return objInfoRetrieval.RetrieveSchema(InfoRequestXML)
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry("InfoRetrievalFacade", ex.Message + vbCrLf + "Stacktrace: " + ex.StackTrace)
            Err.Raise(Err.Number, ex.Source, ex.Message & vbCrLf & "Stacktrace: " & ex.StackTrace)
            Exit Function
        End Try

    End Function

End Class
