Option Strict On
Option Explicit On

Imports System.Web.Services
Imports QBusinessRules = Quarilix.Questionnaire.BusinessRules

''' <summary>
''' Exposes seven web methods that return strings about groups, questions and answers. Each call
''' builds a fresh business-rules object, either a GroupCursor from a group set name or a Group from
''' a group id. It then makes one call on that object and returns the result unchanged. If that call
''' throws, the message and stack trace are written to the event log and the exception is rethrown
''' to the caller. No state is kept between requests.
''' </summary>
<WebService(Namespace := "http://tempuri.org/")> _
Public Class Facade
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Every handler passes this as the event log source name, so changing it moves where the
    ''' entries appear.
    ''' </summary>
    Private Const csSourceObject As String = "Quarilix.Questionnaire.BusinessRules.Facade"
    ''' <summary>
    ''' Placed after a line break so each entry reads as the exception message, then "Stacktrace: "
    ''' followed by the trace.
    ''' </summary>
    Private Const csStackTrace As String = "Stacktrace: "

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
    ''' The designer container is disposed only when disposing is True; the base class is disposed
    ''' in both cases.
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

    '--- Begin WebMethods ---
    <WebMethod()> _
    Public Function GetRootId(ByVal GroupsName As String) As String
        ' The object is constructed before Try, so an exception from the constructor reaches the
        ' caller with no event log entry; every web method below follows this pattern.
        Dim group As QBusinessRules.GroupCursor = New QBusinessRules.GroupCursor(GroupsName)

        Try
            ' Only the root group's Id is returned, not its data.
            Return group.GetRoot().Id
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + vbCrLf + csStackTrace + ex.StackTrace)
            Throw ex
        End Try
    End Function

    <WebMethod()> _
    Public Function GetGroups(ByVal GroupsName As String) As String
        Dim group As QBusinessRules.GroupCursor = New QBusinessRules.GroupCursor(GroupsName)

        Try
            ' This is GroupCursor.GroupData for a whole named set, unlike Group.GroupData in
            ' GetQuestions, which works on one group id.
            Return group.GroupData()
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + vbCrLf + csStackTrace + ex.StackTrace)
            Throw ex
        End Try
    End Function

    <WebMethod()> _
    Public Function GetGroupsSchema() As String
        ' Takes no input, so only the schema is asked of the cursor.
        Dim group As QBusinessRules.GroupCursor = New QBusinessRules.GroupCursor("")

        Try
            Return group.GroupSchema()
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + vbCrLf + csStackTrace + ex.StackTrace)
            Throw ex
        End Try
    End Function

    <WebMethod()> _
    Public Function GetQuestions(ByVal GroupId As String) As String
        ' Questions come from the GroupData of the single group named by GroupId.
        Dim group As QBusinessRules.Group = New QBusinessRules.Group(GroupId)

        Try
            Return group.GroupData()
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + vbCrLf + csStackTrace + ex.StackTrace)
            Throw ex
        End Try
    End Function

    <WebMethod()> _
    Public Function GetQuestionsSchema() As String
        Dim group As QBusinessRules.Group = New QBusinessRules.Group("")

        Try
            Return group.GroupSchema()
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + vbCrLf + csStackTrace + ex.StackTrace)
            Throw ex
        End Try
    End Function

    <WebMethod()> _
    Public Function GetAnswers(ByVal GroupsName As String, ByVal UserId As String) As String
        ' Answers are looked up in the named group set, and UserId is passed straight through to
        ' RetrieveAnswers.
        Dim group As QBusinessRules.GroupCursor = New QBusinessRules.GroupCursor(GroupsName)

        Try
            Return group.RetrieveAnswers(UserId)
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + vbCrLf + csStackTrace + ex.StackTrace)
            Throw ex
        End Try
    End Function

    <WebMethod()> _
    Public Function StoreAnswers(ByVal GroupId As String, ByVal Answers As String) As String
        ' The Answers string goes to the group unchanged, and StoreAnswers' return value is passed
        ' back to the caller.
        Dim group As QBusinessRules.Group = New QBusinessRules.Group(GroupId)

        Try
            Return group.StoreAnswers(Answers)
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + vbCrLf + csStackTrace + ex.StackTrace)
            Throw ex
        End Try
    End Function

    <WebMethod()> _
    Public Function GetAnswersSchema() As String
        ' This differs from GetQuestionsSchema only in calling AnswersSchema instead of
        ' GroupSchema.
        Dim group As QBusinessRules.Group = New QBusinessRules.Group("")

        Try
            Return group.AnswersSchema()
        Catch ex As Exception
            System.Diagnostics.EventLog.WriteEntry(csSourceObject, ex.Message + vbCrLf + csStackTrace + ex.StackTrace)
            Throw ex
        End Try
    End Function
End Class
