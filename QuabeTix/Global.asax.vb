Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' The event handlers below are empty, so requests, authentication and errors get the default
''' ASP.NET handling.
''' </summary>
Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.Container

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires BEFORE any page processing occurs
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires upon attempting to authenticate the use
    End Sub

    ''' <summary>
    ''' With this empty, unhandled page exceptions go to the error handling set in configuration.
    ''' </summary>
    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires when an error occurs
    End Sub

 
End Class
