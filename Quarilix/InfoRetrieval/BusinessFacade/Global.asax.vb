' ASP.NET application class for the site; the constructor only creates an empty component
' container, and the request and error handlers below are empty, adding no per-request behaviour.
Option Strict On 
Option Explicit On 

Imports System 
Imports System.ComponentModel 
Imports System.Web 
Imports System.Web.SessionState 

Public Class [Global]
    Inherits System.Web.HttpApplication
    Private components As System.ComponentModel.Container

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

#Region " Component Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Without a Server.ClearError call here, unhandled errors keep ASP.NET's default error
    ''' handling.
    ''' </summary>
    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

End Class
