''' <summary>
''' A cursor over the group tree named by GroupsName. Selects, Root and Child move the current group
''' id and return Me so calls can be chained.
''' </summary>
Public Class GroupCursor

#Region " Component Designer generated code "
	Public Sub New(ByVal GroupsName As String)
		MyBase.New()
		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		msGroupsName = GroupsName
	End Sub

	' required for enumerations later (webservices)
	Public Sub New()
		MyBase.New()
	End Sub

	'Required by the Component Designer
	Private components As System.ComponentModel.Container

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	Private moGroupsTable As DataTable
	Private moGroupCursorDataSet As DataSet
	Private msGroupIDCursor As String
	Private msGroupsName As String

	Private Sub Retrieve()
		If moGroupCursorDataSet Is Nothing Then
			With New Quarilix.Questionnaire.DataAccess.RetrieveData()
				' Loaded once and reused, like Group.Retrieve.
				moGroupCursorDataSet = .GroupSet(msGroupsName)
				moGroupsTable = moGroupCursorDataSet.Tables("Group")
			End With
		End If
	End Sub

	Public Function GroupData() As String
		Retrieve()
		Return moGroupCursorDataSet.GetXml()
	End Function

	Public Function GroupSchema() As String
		Retrieve()
		Return moGroupCursorDataSet.GetXmlSchema()
	End Function

	'selection cursor methods
	Public Function Selects(ByVal GroupId As String) As GroupCursor
		' Not checked against the loaded groups.
		msGroupIDCursor = GroupId
		Return Me
	End Function

	''' <summary>
	''' Uses the argument, not the cursor position.
	''' </summary>
	Public Function GetSelection(ByVal GroupId As String) As Group
		Return New Group(GroupId)
	End Function

	Public Function Root() As GroupCursor
		Retrieve()
		Dim Rows() As DataRow
		' If several groups have no parent, only the first in table order becomes the root. When
		' none is found, the cursor is left unchanged and Nothing is returned.
		Rows = moGroupsTable.Select("ParentId is NULL")
		If Rows.Length > 0 Then
			msGroupIDCursor = Rows(0).Item("Id").ToString
			Return Me
		Else
			Return Nothing
		End If
	End Function

	Public Function GetRoot() As Group
		Try
			Retrieve()
			' If Root returns Nothing, the call on it throws, and the Catch turns that into
			' Nothing.
			Return Root().GetSelection(msGroupIDCursor)
		Catch
			Return Nothing
		End Try
	End Function

	Public Function Child() As GroupCursor
		Retrieve()
		Dim Rows() As DataRow
		' The cursor must be set first by Root or Selects. Only the first child is reached; its
		' siblings are not.
		Rows = moGroupsTable.Select("ParentId = " & msGroupIDCursor)
		If Rows.Length > 0 Then
			msGroupIDCursor = Rows(0).Item("Id").ToString
			Return Me
		Else
			Return Nothing
		End If
	End Function

	Public Function GetChild() As Group
		Try
			Return Child().GetSelection(msGroupIDCursor)
		Catch
			Return Nothing
		End Try
	End Function

	Public Function RetrieveAnswers(ByVal UserId As String) As String
		'<UserAnswers>
		'	<User>
		'		<text/>
		'		<UserId></UserId>
		'		repeating data for every answer present holds the unbound index nodes
		'		<Answers>
		'			<Index>NONE</Index>
		'		</Answers>
		'	</User>
		'</UserAnswers>

		With New Quarilix.Questionnaire.DataAccess.RetrieveData
			Return .GroupSetAnswers(UserId, msGroupsName).GetXml
		End With

	End Function

End Class
