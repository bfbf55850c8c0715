
''' <summary>
''' Every function opens its own connection and closes it before returning, so the DataSet it
''' returns is disconnected. The table and DataSet names set below become element names when the
''' DataSet is written as XML.
''' </summary>
Public Class RetrieveData

    Public Function GroupSet(ByVal GroupsName As String) As DataSet

        ' P&P-Best Practices Documentation
        ' http://www.gotdotnet.com/team/library/Default.aspx?objectid=653DFC99-9E79-45B7-8504-428D25D9CE8B

        ' Declare a variable to hold the return values
        Dim dsReturn As DataSet = New DataSet

        ' Declare ADO.NET objects.
        Dim objCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim objDataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        Dim objCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim col As DataColumn

        ' Create a Database Connection.
        objCon = DbConnection.BuildDBConn()

        ' Include the connection in the command object.
        objCommand.Connection = objCon

        ' VB string comparison treats Nothing as "", so both Nothing and "" select every
        ' group.
        If GroupsName <> "" Then
            objCommand.CommandText = "SELECT * FROM Groups WHERE Name = ?"
            ' OLE DB binds parameters by position, not by name, so they must be added in the
            ' order of the ? marks.
            objCommand.Parameters.AddWithValue("@Name", GroupsName)
        Else
            objCommand.CommandText = "SELECT * FROM Groups "
        End If

        objDataAdapter.SelectCommand = objCommand
        ' With DataSetName "Groups" this writes one Group element per row under a Groups root.
        Try
            objDataAdapter.Fill(dsReturn, "Group")
        Finally
            objCon.Close()
        End Try

        ' Set The DataSet Name To The Parent NodeName In The XML
        dsReturn.DataSetName = "Groups"

        ' Only one table is filled here. Mapping columns to attributes gives, for example,
        ' <Group Id="3" Name="x"/> instead of one child element per column.
        For Each col In dsReturn.Tables(0).Columns
            col.ColumnMapping = MappingType.Attribute
        Next

        Return dsReturn

    End Function

    Public Function GroupSetAnswers(ByVal UserId As String, ByVal GroupsName As String) As DataSet

        ' P&P-Best Practices Documentation
        ' http://www.gotdotnet.com/team/library/Default.aspx?objectid=653DFC99-9E79-45B7-8504-428D25D9CE8B

        ' Declare a variable to hold the return values
        Dim dsReturn As DataSet = New DataSet

        ' Declare ADO.NET objects.
        Dim objCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim objDataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        Dim objCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim col As DataColumn

        ' Create a Database Connection.
        objCon = DbConnection.BuildDBConn()

        ' Include the connection in the command object.
        objCommand.Connection = objCon

        ' Only UserAnswer columns are returned. Groups and Question are joined just to filter
        ' by group name.
        Dim strSQL As String = "SELECT UserAnswer.* "
        strSQL &= "FROM Groups "
        strSQL &= "INNER JOIN Question ON Groups.Id = Question.GroupId "
        strSQL &= "INNER JOIN UserAnswer On Question.Id = UserAnswer.QuestionId "
        strSQL &= "WHERE Groups.Name = ? "
        strSQL &= "AND UserAnswer.UserId = ?"

        objCommand.CommandText = strSQL
        ' Nothing is replaced by "" so each parameter has a value. The order must stay Name,
        ' then UserId.
        objCommand.Parameters.AddWithValue("@Name", If(GroupsName, ""))
        objCommand.Parameters.AddWithValue("@UserId", If(UserId, ""))

        objDataAdapter.SelectCommand = objCommand
        Try
            objDataAdapter.Fill(dsReturn, "UserAnswer")
        Finally
            objCon.Close()
        End Try

        ' Set The DataSet Name To The Parent NodeName In The XML
        dsReturn.DataSetName = "UserAnswers"

        For Each col In dsReturn.Tables(0).Columns
            col.ColumnMapping = MappingType.Attribute
        Next

        Return dsReturn

    End Function

    ''' <summary>
    ''' Loads one group, its questions and their answer options into three tables. The tables
    ''' are related so the XML nests answers inside questions inside the group.
    ''' </summary>
    Public Function Group(ByVal GroupId As String) As DataSet

        ' P&P-Best Practices Documentation
        ' http://www.gotdotnet.com/team/library/Default.aspx?objectid=653DFC99-9E79-45B7-8504-428D25D9CE8B

        ' Declare a variable to hold the return values
        Dim dsReturn As DataSet = New DataSet

        ' Declare ADO.NET objects.
        Dim objCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim objDataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        Dim objCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim col As DataColumn

        Dim objRelation As DataRelation
        Dim objRelation2 As DataRelation
        Dim objTable As DataTable

        ' Create a Database Connection.
        objCon = DbConnection.BuildDBConn()

        ' Include the connection in the command object.
        objCommand.Connection = objCon

        ' Each query below takes the group id as its only parameter.
        objCommand.Parameters.AddWithValue("@GroupId", GroupId)

        Dim strSQL As String = "SELECT Id, GroupName FROM Groups "
        strSQL &= "WHERE Id = ?"
        objCommand.CommandText = strSQL

        objDataAdapter.SelectCommand = objCommand
        ' The names Groups, Question and Answer are looked up again when the relations are
        ' built, so rename them together.
        Try
            objDataAdapter.Fill(dsReturn, "Groups")

            strSQL = "SELECT * FROM Question "
            strSQL &= "WHERE Question.GroupId = ?"
            ' Rows keep the order they were filled in, so this sets the question order in the XML.
            strSQL &= " ORDER BY Question.SequenceNr"

            objCommand.CommandText = strSQL

            objDataAdapter.SelectCommand = objCommand
            objDataAdapter.Fill(dsReturn, "Question")

            ' One query fetches the options of all questions in the group. Nesting later splits
            ' them per question and keeps the SequenceNr order within each question.
            strSQL = "SELECT Answer.* FROM Question "
            strSQL &= "INNER JOIN Answer ON Question.Id = Answer.QuestionId "
            strSQL &= "WHERE Question.GroupId = ?"
            strSQL &= " ORDER BY Answer.SequenceNr"
            objCommand.CommandText = strSQL

            objDataAdapter.SelectCommand = objCommand
            objDataAdapter.Fill(dsReturn, "Answer")
        Finally
            objCon.Close()
        End Try

        ' Set The DataSet Name To The Parent NodeName In The XML
        dsReturn.DataSetName = "Group"

        ' Every table's columns become attributes, since all three tables are written as XML.
        For Each objTable In dsReturn.Tables
            For Each col In objTable.Columns
                col.ColumnMapping = MappingType.Attribute
            Next
        Next

        ' Set datarelationship for dataset
        objRelation = dsReturn.Relations.Add("GQRelation", dsReturn.Tables("Groups").Columns("Id"), dsReturn.Tables("Question").Columns("GroupId"))
        ' Adding a relation also adds a unique constraint on the parent Id and a foreign key
        ' on the child column, so every child row needs a matching parent. Nested writes each
        ' Question element inside its Groups element rather than as a sibling.
        objRelation.Nested = True

        objRelation2 = dsReturn.Relations.Add("QARelation", dsReturn.Tables("Question").Columns("Id"), dsReturn.Tables("Answer").Columns("QuestionId"))
        ' Nests each Answer element inside its Question element.
        objRelation2.Nested = True

        Return dsReturn

    End Function


    ''' <summary>
    ''' Returns a user's answers within one group. Each row carries the columns of both Question
    ''' and UserAnswer.
    ''' </summary>
    Public Function GroupAnswers(ByVal UserId As String, ByVal GroupId As String) As DataSet

        ' P&P-Best Practices Documentation
        ' http://www.gotdotnet.com/team/library/Default.aspx?objectid=653DFC99-9E79-45B7-8504-428D25D9CE8B

        ' Declare a variable to hold the return values
        Dim dsReturn As DataSet = New DataSet

        ' Declare ADO.NET objects.
        Dim objCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim objDataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        Dim objCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim col As DataColumn

        ' Create a Database Connection.
        objCon = DbConnection.BuildDBConn()

        ' Include the connection in the command object.
        objCommand.Connection = objCon

        Dim strSQL As String = "SELECT * FROM Question "
        strSQL &= "INNER JOIN UserAnswer On Question.Id = UserAnswer.QuestionId "
        strSQL &= "WHERE Question.GroupId = ?"
        strSQL &= " AND UserAnswer.UserId = ?"

        objCommand.CommandText = strSQL
        ' The order must match the ? marks: GroupId, then UserId.
        objCommand.Parameters.AddWithValue("@GroupId", GroupId)
        objCommand.Parameters.AddWithValue("@UserId", UserId)

        objDataAdapter.SelectCommand = objCommand
        Try
            objDataAdapter.Fill(dsReturn, "UserAnswer")
        Finally
            objCon.Close()
        End Try

        ' Set The DataSet Name To The Parent NodeName In The XML
        dsReturn.DataSetName = "UserAnswers"

        For Each col In dsReturn.Tables(0).Columns
            col.ColumnMapping = MappingType.Attribute
        Next

        Return dsReturn

    End Function


    Public Function UserAnswers(ByVal UserId As String) As DataSet

        'Purpose : Retrieves the user's answers
        'Inouts  : String containing the user's id
        'Outputs : Answer dataset

        ' P&P-Best Practices Documentation
        ' http://www.gotdotnet.com/team/library/Default.aspx?objectid=653DFC99-9E79-45B7-8504-428D25D9CE8B

        ' Declare a variable to hold the return values
        Dim dsReturn As DataSet = New DataSet

        ' Declare ADO.NET objects.
        Dim objCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim objDataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        Dim objCon As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim col As DataColumn

        ' Create a Database Connection.
        objCon = DbConnection.BuildDBConn()

        ' Include the connection in the command object.
        objCommand.Connection = objCon

        objCommand.CommandText = "select * from UserAnswer where UserId = ?"
        ' A Nothing user id is sent as "".
        objCommand.Parameters.AddWithValue("@UserId", If(UserId, ""))

        objDataAdapter.SelectCommand = objCommand
        Try
            objDataAdapter.Fill(dsReturn, "UserAnswer")
        Finally
            objCon.Close()
        End Try

        ' Set The DataSet Name To The Parent NodeName In The XML
        dsReturn.DataSetName = "UserAnswers"

        For Each col In dsReturn.Tables(0).Columns
            col.ColumnMapping = MappingType.Attribute
        Next

        Return dsReturn

    End Function

    ''' <summary>
    ''' Returns only the Id column of the child groups. With no children the table is empty.
    ''' Nothing comes back only when an error occurs, so callers must handle both cases.
    ''' </summary>
    Public Function NextGroups(ByVal GroupId As String) As DataSet

        'Returns the child groups of the selected group

        ' P&P-Best Practices Documentation
        ' http://www.gotdotnet.com/team/library/Default.aspx?objectid=653DFC99-9E79-45B7-8504-428D25D9CE8B

        ' Declare a variable to hold the return values
        Dim dsReturn As DataSet = New DataSet

        ' Declare ADO.NET objects.
        Dim objCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim objDataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        Dim objCon As OleDb.OleDbConnection = New OleDb.OleDbConnection

        Try

            ' Create a Database Connection.
            objCon = DbConnection.BuildDBConn()

            ' Include the connection in the command object.
            objCommand.Connection = objCon

            objCommand.CommandText = "select Id from Groups where ParentId = ?"
            objCommand.Parameters.AddWithValue("@ParentId", GroupId)

            objDataAdapter.SelectCommand = objCommand
            objDataAdapter.Fill(dsReturn, "Groups")

            Return dsReturn

        Catch
            ' Do nothing. Should be no child groups.
            Return Nothing
        Finally
            objCon.Close()
        End Try


    End Function

End Class
