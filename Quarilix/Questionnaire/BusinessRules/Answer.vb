Option Strict On
Option Explicit On 

''' <summary>
''' Index is 1-based into the answer rows shared with its question. For example, Index 1 reads row
''' 0.
''' </summary>
Public Class Answer

#Region " Component Designer generated code "
	Public Sub New(ByVal Index As Integer, ByRef Answers As DataRow())
		MyBase.New()
		'This call is required by the Component Designer.

		'Add any initialization after the InitializeComponent() call
		InitializeComponent()

		miIndex = Index
		moSelectedAnswers = Answers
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

	Private msQuestionID As String
	Private moSelectedAnswers As DataRow()
	Private miIndex As Integer

	Public ReadOnly Property Id() As String
		Get
			Return moSelectedAnswers(miIndex - 1).Item("Id").ToString
		End Get
	End Property

	Public Function Value() As String
		Return moSelectedAnswers(miIndex - 1).Item("Answer").ToString
	End Function

End Class
