' Parses an XML request, reads its TYPE element to pick a list query or a detail query, builds SQL
' against the table named in the product's LocalStore column, and returns the result as DataSet
' XML or as its XML schema. RetrieveInfo and RetrieveSchema both load the request into the shared
' moInfoRequest field, so each call replaces the previous request. Both query paths fill
' mstrTypeOfProduct from REQUESTTYPE before anything reads its first entry. That entry is the key
' for the application setting that names the code column. List queries embed quoted values and a
' filtered ORDER BY, while detail queries bind the product id and codes as parameters.
Imports Quarilix.InfoRetrieval.DataAccess
Imports System.Xml
Imports System.Configuration
#Region " brInfoRetrieval "
Partial Public Class brInfoRetrieval
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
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


    Private moInfoRequest As New XmlDocument
    Private mdcInfoRetrieval As New daSQLInfoRetrieval
    Private mstrTypeOfRequest As String
    Private mstrTypeOfProduct() As String

    ''' <summary>
    ''' The TYPE match is case-sensitive, and any value other than List or Detail falls through and
    ''' returns Nothing.
    ''' </summary>
    Function RetrieveInfo(ByVal InfoRequestXML As String) As String
        moInfoRequest.LoadXml(InfoRequestXML)

        mstrTypeOfRequest = GetInfoRequestType()

        Select Case mstrTypeOfRequest
            Case "List"
                Return GetSelectionData()
            Case "Detail"
                Return GetDetailData()
        End Select
    End Function

    Function RetrieveSchema(ByVal InfoRequestXML As String) As String
        moInfoRequest.LoadXml(InfoRequestXML)

        mstrTypeOfRequest = GetInfoRequestType()

        Select Case mstrTypeOfRequest
            Case "List"
                Return GetSelectionData(True)
            Case "Detail"
                Return GetDetailData(True)
        End Select
    End Function


    ''' <summary>
    ''' If the root has no TYPE child, SelectSingleNode returns Nothing and reading InnerText raises
    ''' a NullReferenceException.
    ''' </summary>
    Private Function GetInfoRequestType() As String
        Dim RootNode As XmlNode

        RootNode = moInfoRequest.DocumentElement

        Return RootNode.SelectSingleNode("TYPE").InnerText
    End Function

    Private Function GetNodeArray(ByVal Root As XmlNode, ByVal Node As String) As String()
        ' With Resume Next, a child lacking the named node leaves its entry as Nothing instead of
        ' stopping the loop.
        On Error Resume Next
        Dim X As Int16
        Dim Y As Int16
        ' Called with the XmlDocument itself, the only child element is the root, so the array
        ' holds a single entry.
        Dim Children As XmlNodeList = Root.SelectNodes("*")

        Y = Convert.ToInt16(Children.Count)

        ' The array has one entry per child element, in document order, so an XML declaration or a
        ' comment takes none. Int16 limits the count to 32767.
        Dim arrNodeArray(Y - 1) As String

        For X = 0 To Y - 1
            arrNodeArray(X) = Children(X).SelectSingleNode(Node).InnerText
        Next
        Return arrNodeArray

        On Error GoTo 0
    End Function

    Private Function GetCodes() As String
        Dim ReturnCodes As String
        Dim ItemsNode As XmlNode
        Dim ItemNode As XmlNode
        Dim X As Int16
        Dim Y As Int16


        ' ChildNodes counts every child node of ITEMS, and each one must have a CODE child or the
        ' loop raises.
        ItemsNode = moInfoRequest.DocumentElement.SelectSingleNode("ITEMS")
        Y = Convert.ToInt16(ItemsNode.ChildNodes.Count)


        Dim strCodeField As String
        'sets the string equal to the first column under COLUMNS in the *ProductList
        strCodeField = ConfigurationSettings.AppSettings.Get(mstrTypeOfProduct(0))
        ReturnCodes = ""
        For X = 1 To Y
            ItemNode = ItemsNode.ChildNodes.Item(X - 1)
            ' For codes A1 and O'B with code field ProdCode, this builds " ProdCode='A1' OR
            ' ProdCode='O''B' OR ".
            ReturnCodes = ReturnCodes & " " & strCodeField & "='" & SqlText(ItemNode.SelectSingleNode("CODE").InnerText) & "' OR "
        Next
        ' This trims the final " OR ". With no items the length passed to Left is negative and it
        ' raises.
        ReturnCodes = Left(ReturnCodes, Len(ReturnCodes) - 4)
        Return ReturnCodes
    End Function

    Private Function GetSelectionData(Optional ByVal Schema As Boolean = False) As String
        Dim SelectionDataSet As DataSet
        Dim CodeDataSet As DataSet
        Dim ValuesDS As DataSet
        Dim drValues As DataRow
        Dim strTable As String
        Dim strSQL As String
        Dim strOrder As String
        Dim strReturnXML As String

        ' GetCodes later reads entry 0 of this array, so this assignment has to come before the
        ' WHERE clause is built.
        mstrTypeOfProduct = GetNodeArray(moInfoRequest, "REQUESTTYPE")

        strSQL = "SELECT * FROM Product WHERE Product.PID='" & SqlText(mstrTypeOfProduct(0)) & "'"
        CodeDataSet = mdcInfoRetrieval.GetDataSet(strSQL, "ProductData")
        If CodeDataSet.Tables("ProductData").Rows.Count > 0 Then

            strTable = CodeDataSet.Tables("ProductData").Rows(0).Item("LocalStore").ToString
        End If


        ' Only Values rows with a null AID supply the selected columns; each row's Data text
        ' becomes one item in the select list.
        strSQL = "SELECT [Values].* FROM Product INNER JOIN [Values] ON Product.PID=[Values].PID " & _
         "WHERE [Values].AID IS NULL AND Product.PID='" & SqlText(mstrTypeOfProduct(0)) & "'"
        ValuesDS = mdcInfoRetrieval.GetDataSet(strSQL, "ValuesData")

        strSQL = "SELECT "
        For Each drValues In ValuesDS.Tables("ValuesData").Rows
            strSQL = strSQL & drValues.Item("Data").ToString & ","
        Next

        ' This drops the trailing comma from the select list before the FROM clause is added.
        strSQL = Left(strSQL, Len(strSQL) - 1) & " FROM " & strTable
        strSQL = strSQL & " WHERE " & GetCodes()
        strOrder = GetAttribute(moInfoRequest.DocumentElement, "OrderBy")
        ' OrderBy is appended only if every item is a column name, optionally followed by ASC or
        ' DESC. SortOrder is read only after OrderBy is accepted, and only ASC or DESC passes.
        If strOrder <> "null" AndAlso IsSafeOrderBy(strOrder) Then
            strSQL = strSQL & " ORDER BY " & strOrder
            strOrder = GetAttribute(moInfoRequest.DocumentElement, "SortOrder")
            If strOrder <> "null" AndAlso IsSortDirection(strOrder) Then
                strSQL = strSQL & " " & strOrder
            End If
        End If

        SelectionDataSet = mdcInfoRetrieval.GetDataSet(strSQL, "SelectionData")

        If Schema Then
            strReturnXML = SelectionDataSet.GetXmlSchema
        Else
            strReturnXML = SelectionDataSet.GetXml
        End If

        Return strReturnXML

    End Function

    ''' <summary>
    ''' Returns every column of the product's LocalStore rows whose code column holds one of the
    ''' request's codes, in a table named DetailData, or "" when no row has them. The product id and
    ''' the codes are bound as parameters.
    ''' </summary>
    Private Function GetDetailData(Optional ByVal Schema As Boolean = False) As String
        Dim DetailDataSet As DataSet
        Dim CodeDataSet As DataSet
        Dim CodeNodes As XmlNodeList
        Dim strTable As String
        Dim strSQL As String
        Dim strCodeField As String
        Dim X As Integer

        mstrTypeOfProduct = GetNodeArray(moInfoRequest, "REQUESTTYPE")

        strSQL = "SELECT * FROM Product WHERE Product.PID=@PID"
        ' The product id is bound as @PID here, where the list path quotes it inline instead.
        CodeDataSet = mdcInfoRetrieval.GetDataSet(strSQL, "ProductData", New String() {"@PID"}, New Object() {mstrTypeOfProduct(0)})
        If CodeDataSet.Tables("ProductData").Rows.Count > 0 Then
            strTable = CodeDataSet.Tables("ProductData").Rows(0).Item("LocalStore").ToString
        End If

        strCodeField = ConfigurationSettings.AppSettings.Get(mstrTypeOfProduct(0))
        CodeNodes = moInfoRequest.DocumentElement.SelectNodes("ITEMS/ITEM/CODE")
        ' For two codes the names are @Code0 and @Code1, and the WHERE clause becomes "F=@Code0 OR
        ' F=@Code1".
        Dim arrNames(CodeNodes.Count - 1) As String
        Dim arrValues(CodeNodes.Count - 1) As Object
        strSQL = "SELECT * FROM " & strTable & " WHERE "
        For X = 0 To CodeNodes.Count - 1
            arrNames(X) = "@Code" & X
            arrValues(X) = CodeNodes(X).InnerText
            strSQL = strSQL & strCodeField & "=" & arrNames(X) & " OR "
        Next
        ' This drops the trailing " OR ".
        strSQL = Left(strSQL, Len(strSQL) - 4)

        DetailDataSet = mdcInfoRetrieval.GetDataSet(strSQL, "DetailData", arrNames, arrValues)

        ' A schema is returned even when no rows match; only the data path maps an empty result to
        ' "".
        If Schema Then
            Return DetailDataSet.GetXmlSchema
        ElseIf DetailDataSet.Tables("DetailData").Rows.Count = 0 Then
            Return ""
        End If
        Return DetailDataSet.GetXml
    End Function

    ''' <summary>
    ''' Returns the literal text "null" when the attribute is missing or empty, and GetSelectionData
    ''' compares against that text.
    ''' </summary>
    Private Function GetAttribute(ByRef RequestElement As XmlElement, ByRef Name As String) As String
        Dim strAttribute As String

        strAttribute = RequestElement.GetAttribute(Name)

        If strAttribute <> "" Then
            Return strAttribute
        End If
        Return "null"
    End Function

    'Doubles single quotes so a value stays inside its SQL string literal
    Private Function SqlText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

    'Allows only column names, separated by commas
    Private Function IsSafeOrderBy(ByVal Value As String) As Boolean
        Dim C As Char
        ' The first pass allows only letters, digits, underscore, space, comma, dot and square
        ' brackets.
        For Each C In Value
            If Not (Char.IsLetterOrDigit(C) OrElse "_ ,.[]".IndexOf(C) >= 0) Then
                Return False
            End If
        Next
        Dim strItem As String
        For Each strItem In Split(Value, ",")
            Dim strColumn As String = Trim(strItem)
            ' A trailing ASC or DESC is removed before the name check. An item ending in "]" keeps
            ' its text because a bracketed name may contain spaces. For example, "Price desc"
            ' becomes "Price".
            If Not strColumn.EndsWith("]") Then
                Dim intSpace As Integer = strColumn.LastIndexOf(" "c)
                ' Requiring intSpace > 0 keeps a bare word such as "desc" whole, so it is then
                ' checked as a column name.
                If intSpace > 0 AndAlso IsSortDirection(strColumn.Substring(intSpace + 1)) Then
                    strColumn = strColumn.Substring(0, intSpace).TrimEnd()
                End If
            End If
            ' An empty item, such as the one between the commas in "a,,b", fails here.
            If Not IsColumnName(strColumn) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Accepts dot-separated parts, each either a bracketed name or a run of letters, digits and
    ''' underscores, so "dbo.[Order Date]" passes while "a." and "[]" fail.
    ''' </summary>
    Private Function IsColumnName(ByVal Value As String) As Boolean
        Dim intPos As Integer = 0
        If Value.Length = 0 Then Return False
        Do
            If Value(intPos) = "["c Then
                ' An unclosed bracket gives -1 and an empty pair gives intPos + 1, and both fail
                ' the next test.
                Dim intEnd As Integer = Value.IndexOf("]"c, intPos + 1)
                If intEnd <= intPos + 1 Then Return False
                intPos = intEnd + 1
            Else
                Dim intStart As Integer = intPos
                While intPos < Value.Length AndAlso (Char.IsLetterOrDigit(Value(intPos)) OrElse Value(intPos) = "_"c)
                    intPos += 1
                End While
                If intPos = intStart Then Return False
            End If
            If intPos = Value.Length Then Return True
            ' After a part ends, only a dot may follow, and a trailing dot with nothing after it
            ' is rejected.
            If Value(intPos) <> "."c Then Return False
            intPos += 1
            If intPos = Value.Length Then Return False
        Loop
    End Function

    Private Function IsSortDirection(ByVal Value As String) As Boolean
        ' The match ignores case and surrounding spaces, so " desc " counts as DESC.
        Dim strDirection As String = UCase(Trim(Value))
        Return strDirection = "ASC" OrElse strDirection = "DESC"
    End Function


End Class
#End Region
