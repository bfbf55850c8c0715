Option Strict On
Option Explicit On 

''' <summary>
''' A question at a 1-based position in the group's Question table. Its answer rows are selected
''' once, when it is built.
''' </summary>
Public Class Question

	Implements System.Collections.IEnumerable


	Public Enum QuestionType
		Character = 1
		Numeric = 2
		Multiple = 3
		Bigger = 4
		Between = 5
		Smaller = 6
		DateType = 7
		BiggerDate = 8
		BetweenDate = 9
		SmallDate = 10
		MultipleBetween = 11
		MultipleSelect = 12
	End Enum

#Region " Component Designer generated code "

	Public Sub New(ByVal Index As Integer, ByRef [Group] As DataSet)
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		miIndex = Index
		moQuestionsTable = [Group].Tables("Question")
		' Id reads miIndex and moQuestionsTable, so both must be assigned before this line.
		moAnswersRows = [Group].Tables("Answer").Select("QuestionId = " & Id)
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

	Private msGroupID As String
	Private miIndex As Integer
	Private moQuestionsTable As DataTable
	Private moAnswersRows As DataRow()
	Private moAnswersArray As ArrayList

	Public Function AnswersCount() As Integer
		Return moAnswersRows.Length
	End Function

	' question properties
	Public ReadOnly Property Id() As String
		Get
			Return moQuestionsTable.Rows(miIndex - 1).Item("Id").ToString
		End Get
	End Property

	Public ReadOnly Property Type() As QuestionType
		Get
			Dim sType As String
			Dim iType As QuestionType
			' Matched on the text of TypeId; for example, a stored 3 becomes Multiple.
			sType = moQuestionsTable.Rows(miIndex - 1).Item("TypeId").ToString
			Select Case sType
				Case "1"
					iType = QuestionType.Character
				Case "2"
					iType = QuestionType.Numeric
				Case "3"
					iType = QuestionType.Multiple
				Case "4"
					iType = QuestionType.Bigger
				Case "5"
					iType = QuestionType.Between
				Case "6"
					iType = QuestionType.Smaller
				Case "7"
					iType = QuestionType.DateType
				Case "8"
					iType = QuestionType.BiggerDate
				Case "9"
					iType = QuestionType.BetweenDate
				Case "10"
					iType = QuestionType.SmallDate
				Case "11"
					iType = QuestionType.MultipleBetween
				Case "12"
					iType = QuestionType.MultipleSelect
				Case Else
			End Select
			Return iType
		End Get
	End Property

	Public ReadOnly Property Value() As String
		Get
			Return moQuestionsTable.Rows(miIndex - 1).Item("Question").ToString
		End Get
	End Property

	Public ReadOnly Property MaxLength() As Integer
		Get
			' A DBNull turns into "" through ToString, and CInt("") throws. The same holds for
			' MinValue and MaxValue.
			Return CInt(moQuestionsTable.Rows(miIndex - 1).Item("MaxLength").ToString)
		End Get
	End Property

	Public ReadOnly Property MinValue() As Long
		Get
			Return CLng(moQuestionsTable.Rows(miIndex - 1).Item("MinValue").ToString)
		End Get
	End Property

	Public ReadOnly Property MaxValue() As Long
		Get
			Return CLng(moQuestionsTable.Rows(miIndex - 1).Item("MaxValue").ToString)
		End Get
	End Property

	Public ReadOnly Property Required() As Boolean
		Get
			' CBool accepts "True" and "False" and numeric text, where "0" is False and any other
			' number is True.
			Return CBool(moQuestionsTable.Rows(miIndex - 1).Item("Required").ToString)
		End Get
	End Property

	''' <summary>
	''' Rebuilt on each call. Answers get 1-based indexes into the shared rows, so list item 0 wraps
	''' row 0.
	''' </summary>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		' create the array - add the items to it.
		moAnswersArray = New ArrayList
		Dim iAnswerIndex As Integer
		For iAnswerIndex = 1 To AnswersCount()
			moAnswersArray.Add(New Answer(iAnswerIndex, moAnswersRows))
		Next

		Return New AnswerEnumerator(Me)
	End Function

	''' <summary>
	''' Zero-based. Nothing before GetEnumerator has run.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal index As Integer) As Object
		Get
			Return moAnswersArray.Item(index)
		End Get
	End Property

	Class AnswerEnumerator
		Inherits System.ComponentModel.Component
		Implements System.Collections.IEnumerator

#Region " Component Designer generated code "

		Public Sub New(ByRef oQuestion As Question)
			MyBase.New()

			'This call is required by the Component Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call
			moQuestion = oQuestion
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
		Private moQuestion As Question

		Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			miIndex += 1
			' With 2 answers, the calls return True, True, then False.
			If (miIndex + 1) > moQuestion.AnswersCount Then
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
					Return moQuestion.moAnswersArray.Item(miIndex)
				Else
					Throw New Exception("No Question selected")
				End If
			End Get
		End Property

	End Class
End Class
