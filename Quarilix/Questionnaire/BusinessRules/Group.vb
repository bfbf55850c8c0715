Option Strict On
Option Explicit On 

Imports System.IO

''' <summary>
''' Walks the questions of one group. The group's data set is loaded once per instance, on first
''' use, and reused after that.
''' </summary>
Public Class Group

	Implements System.Collections.IEnumerable

#Region " Component Designer generated code "

	''' <summary>
	''' In VB a Nothing string equals "", so both Nothing and an empty id become group "0".
	''' </summary>
	Public Sub New(ByVal GroupId As String)
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		If GroupId <> "" Then
			msGroupID = GroupId
		Else
			msGroupID = "0"
		End If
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

	Private moQuestionsArray As ArrayList
	Private msGroupID As String
	Private moQuestionsTable As DataTable
	Private moAnswersTable As DataTable
	Private moGroupDataSet As DataSet
	Private Const mcsStoreAnswerSchema As String = "answersschema.xsd"

	''' <summary>
	''' Loads only when nothing is cached yet, so changes in the data layer after the first load are
	''' not seen by this instance.
	''' </summary>
	Private Sub Retrieve()
		If moGroupDataSet Is Nothing Then
			With New Quarilix.Questionnaire.DataAccess.RetrieveData
				moGroupDataSet = .Group(msGroupID)
				moQuestionsTable = moGroupDataSet.Tables("Question")
				moAnswersTable = moGroupDataSet.Tables("Answer")
			End With
		End If
	End Sub

	Public Function GroupData() As String
		Retrieve()
		Return moGroupDataSet.GetXml()
	End Function

	Public Function GroupSchema() As String
		Retrieve()
		Return moGroupDataSet.GetXmlSchema()
	End Function

	''' <summary>
	''' Not cached: every call reads the user's answers again.
	''' </summary>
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
			Return .GroupAnswers(UserId, msGroupID).GetXml()
		End With
	End Function

	Public Function StoreAnswers(ByVal AnswersXML As String) As String
		'<Answers>
		'	<UserId></UserId>
		'	repeating data for every answer present holds the unbound index nodes
		'	<Question>
		'		<Index>
		'			<QuestionIndex/>
		'			the index here should be the index of the question
		'			<Answer>
		'				<Index>0</Index>
		'			</Answer>
		'		</Index>
		'	</Question>

		'	<Groups>
		'		<Index>0</Index>
		'	</Groups>
		'</Answers>

		'' make the selection in the database - it can take more than one selection at a time
		With New Quarilix.Questionnaire.DataAccess.StoreData
			' The answers are stored before the next group is chosen, so the choice can depend on
			' them.
			.GroupAnswers(AnswersXML)
		End With
		Return ChooseNextGroup()

	End Function

	' this one is only used in the .NET questionnaire; its better to do this in the required language
	Private Function ChooseNextGroup() As String
		' Only the first row of "Groups" counts. Any failure, such as a missing table or no rows,
		' returns "", meaning no next group.
		With New Quarilix.Questionnaire.DataAccess.RetrieveData
			Try
				Return .NextGroups(msGroupID).Tables("Groups").Rows(0).Item("Id").ToString
			Catch
				Return ""
			End Try
		End With
	End Function

	''' <summary>
	''' The schema file sits in the current directory at call time, so a changed working directory
	''' means another file. Once written, the file is never refreshed from the data layer.
	''' </summary>
	Public Function AnswersSchema() As String
		With New Quarilix.Questionnaire.DataAccess.RetrieveData
			' keeps the schema in a file so that we can load it fast 
			If File.Exists(CurDir() & "\" & mcsStoreAnswerSchema) Then
				With New StreamReader(CurDir() & "\" & mcsStoreAnswerSchema)
					Dim Schema As String = .ReadToEnd
					.Close()
					Return Schema
				End With
			Else
				' the answers schema is quite oversized
				' The empty user id is used only to get the schema; the data is discarded. The file is
				' made only once the schema is there.
				Dim Schema As String = .UserAnswers("").GetXmlSchema()
				Dim SchemaFile As New StreamWriter(CurDir() & "\" & mcsStoreAnswerSchema)
				SchemaFile.WriteLine(Schema)
				SchemaFile.Close()
				Return Schema
			End If
		End With
	End Function


	''' <summary>
	''' Any load failure, including a missing "Question" table, surfaces as this generic exception.
	''' </summary>
	Public Function QuestionsCount() As Integer
		Try
			Retrieve()
			Return moQuestionsTable.Rows.Count
		Catch
			Throw New Exception("No Questions found.")
		End Try
	End Function

	Public ReadOnly Property Id() As String
		Get
			Return msGroupID
		End Get
	End Property

	''' <summary>
	''' Read from the first question row, so a group with no questions throws here.
	''' </summary>
	Public ReadOnly Property Name() As String
		Get
			Try
				Retrieve()
				Return moQuestionsTable.Rows(0).Item("GroupName").ToString
			Catch
				Throw New Exception("No Questions found.")
			End Try
		End Get
	End Property

	Class QuestionEnumerator
		Inherits System.ComponentModel.Component
		Implements System.Collections.IEnumerator

#Region " Component Designer generated code "

		Public Sub New(ByVal QuestionsGroup As Group)
			MyBase.New()

			'This call is required by the Component Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call
			moGroup = QuestionsGroup
			miIndex = -1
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

		Private miIndex As Integer
		Private moGroup As Group

		Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			miIndex += 1
			' The index advances before the check. With 3 questions, indexes 0, 1 and 2 return
			' True and 3 returns False.
			If (miIndex + 1) > moGroup.QuestionsCount Then
				Return False
			Else
				Return True
			End If
		End Function

		Public Sub Reset() Implements System.Collections.IEnumerator.Reset
			miIndex = -1
		End Sub

		Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
			Get
				If miIndex >= 0 Then
					' Reads the list built by the last GetEnumerator call.
					Return moGroup.moQuestionsArray.Item(miIndex)
				Else
					Throw New Exception("No Question selected.")
				End If
			End Get
		End Property

	End Class

	''' <summary>
	''' Rebuilds the list on each call. Question indexes are 1-based and the list is 0-based, so
	''' item 0 holds question 1.
	''' </summary>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

		Retrieve()
		' create the array - add the items to it.
		moQuestionsArray = New ArrayList
		Dim iQuestionIndex As Integer
		For iQuestionIndex = 1 To QuestionsCount()
			moQuestionsArray.Add(New Question(iQuestionIndex, moGroupDataSet))
		Next

		Return New QuestionEnumerator(Me)

	End Function

	''' <summary>
	''' Zero-based. Only filled after GetEnumerator has run; before that the list is Nothing.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal index As Integer) As Object
		Get
			Return moQuestionsArray.Item(index)
		End Get
	End Property

End Class
