''' <summary>
''' Stores one group's answers: GroupAnswers parses an XML string and inserts one UserAnswer row per
''' child of its root element, reusing one command on one connection from DbConnection.BuildDBConn
''' and closing it in Finally. GetAttribute turns a missing or empty attribute into the text "null",
''' which GroupAnswers maps to DBNull only for QuestionId and AnswerId.
''' </summary>
Public Class StoreData

    Public Sub GroupAnswers(ByVal AnswersXML As String)
        ' P&P-Best Practices Documentation
        ' http://www.gotdotnet.com/team/library/Default.aspx?objectid=653DFC99-9E79-45B7-8504-428D25D9CE8B
        Dim strSQL As String

        Dim AnswerElement As Xml.XmlElement
        Dim xmlDataDoc As System.Xml.XmlDataDocument = New Xml.XmlDataDocument
        Dim oCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim oConnection As System.Data.OleDb.OleDbConnection = New System.Data.OleDb.OleDbConnection

        ' External resources are left unresolved, and malformed XML throws in LoadXml before any
        ' connection is opened.
        xmlDataDoc.XmlResolver = Nothing
        xmlDataDoc.LoadXml(AnswersXML)
        oConnection = DbConnection.BuildDBConn()

        ' Insert every answer of the selected group
        Try
            ' Every child of the root must be an element, since each one is cast to XmlElement.
            For Each AnswerElement In xmlDataDoc.DocumentElement.ChildNodes
                strSQL = "INSERT INTO UserAnswer (UserId, QuestionId, AnswerId, Answer)"
                strSQL &= " VALUES(?, ?, ?, ?) "

                Dim UserIdValue As String = Me.GetAttribute(AnswerElement, "UserId")
                Dim QuestionIdValue As String = Me.GetAttribute(AnswerElement, "QuestionId")
                Dim AnswerIdValue As String = Me.GetAttribute(AnswerElement, "AnswerId")
                Dim AnswerValue As String = Me.GetAttribute(AnswerElement, "Answer")

                oCommand.Connection = oConnection
                oCommand.CommandText = strSQL
                ' The command is reused on every pass, and OleDb binds ? markers by position, so
                ' leftover parameters would bind the wrong values.
                oCommand.Parameters.Clear()
                oCommand.Parameters.AddWithValue("@UserId", UserIdValue)
                oCommand.Parameters.AddWithValue("@QuestionId", If(QuestionIdValue = "null", CObj(DBNull.Value), QuestionIdValue))
                oCommand.Parameters.AddWithValue("@AnswerId", If(AnswerIdValue = "null", CObj(DBNull.Value), AnswerIdValue))
                oCommand.Parameters.AddWithValue("@Answer", AnswerValue)

                ' Each insert must affect exactly one row; no transaction wraps the loop, so rows
                ' inserted before a failing one stay stored.
                If oCommand.ExecuteNonQuery() <> 1 Then
                    Throw New System.Exception("Problems occured inserting answers into the database.")
                End If
            Next
        Finally
            ' Close database connection
            oConnection.Close()
        End Try
    End Sub

    Private Function GetAttribute(ByRef AnswerElement As Xml.XmlElement, ByRef Name As String) As String
        Dim strAttribute As String

        strAttribute = AnswerElement.GetAttribute(Name)
        ' XmlElement.GetAttribute returns an empty string for a missing attribute, so missing,
        ' empty and literal "null" values all come back as "null".
        If strAttribute <> "" Then
            GetAttribute = strAttribute
        Else
            GetAttribute = "null"
        End If


    End Function

End Class
