Imports System
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class AddressScraper

    <Serializable()> _
    Public Class Hits
        Public Addresses As Address()
        Public Category As String

        Public Sub New(ByVal pMatchCol As MatchCollection, ByVal pCategory As String)
            Category = pCategory
            ' With no matches this gives an empty array, not Nothing.
            ReDim Addresses(pMatchCol.Count - 1)
            Dim i As Integer
            For i = 0 To pMatchCol.Count - 1
                Addresses(i) = New Address(pMatchCol(i))
            Next
        End Sub

        <Serializable()> _
        Public Class Address
            Public Name As String
            Public Street As String
            Public City As String
            Public Zip As String
            Public State As String
            Public Phone As String

            Public Sub New(ByVal pMatch As Match)
                Name = pMatch.Groups("name").ToString
                Street = pMatch.Groups("address").ToString
                City = pMatch.Groups("city").ToString
                Zip = pMatch.Groups("zip").ToString
                State = pMatch.Groups("state").ToString
                Phone = pMatch.Groups("phone").ToString
            End Sub
        End Class
    End Class

    ' so we can wait for the asynchronous callback to finish
    Public Shared AllDone As ManualResetEvent
    Public Const NUMBEROFSITES As Integer = 3
    ''' <summary>
    ''' These arrays are shared, so each new instance overwrites the requests of the one before.
    ''' </summary>
    Public Shared WebReqs(NUMBEROFSITES - 1) As WebRequest
    Public Shared ReqStates(NUMBEROFSITES - 1) As RequestState

    ' so we can wait for all 3 asynchronous callbacks to finish
    Public Shared GlobalVisitedCounter As Integer

    Public Shared ShoppingHits() As Hits

    Public Sub New(ByVal pState As String, ByVal pCity As String)

        ' Create the Async requests and states
        Dim expBase As String = "</font></td><td><font color=" _
            & Chr(34) & "#8C4510" & Chr(34) & ">(?<name>.+)</font></td><td>" _
            & "<font color=" & Chr(34) & "#8C4510" & Chr(34) & ">(?<address>.+)</font></td><td>" _
            & "<font color=" & Chr(34) & "#8C4510" & Chr(34) & ">(?<zip>.+)</font></td><td>" _
            & "<font color=" & Chr(34) & "#8C4510" & Chr(34) & ">(?<city>.+)</font></td><td>" _
            & "<font color=" & Chr(34) & "#8C4510" & Chr(34) & ">(?<state>.+)</font></td><td>" _
            & "<font color=" & Chr(34) & "#8C4510" & Chr(34) & ">(?<phone>.+)</font></td>"

        Dim externalURL As String = ConfigurationSettings.AppSettings.Get("ExternalURL")

        Dim expression As String
        Dim tempURI As String

        'Pizzerias
        tempURI = externalURL & "?Cat=Pizzeria&State=" & Uri.EscapeDataString(pState) & "&City=" & Uri.EscapeDataString(pCity)
        ' A match must begin with the category label. Each .+ stops at a line break, so each
        ' row has to sit on one line.
        expression = "Pizzeria" & expBase
        WebReqs(0) = WebRequest.Create(tempURI)
        ReqStates(0) = New RequestState("Pizzerias", expression)

        'Groceries
        tempURI = externalURL & "?Cat=Groceries&State=" & Uri.EscapeDataString(pState) & "&City=" & Uri.EscapeDataString(pCity)
        expression = "Groceries" & expBase
        WebReqs(1) = WebRequest.Create(tempURI)
        ReqStates(1) = New RequestState("Groceries", expression)

        'HardwareStores
        tempURI = externalURL & "?Cat=Hardware+Stores&State=" & Uri.EscapeDataString(pState) & "&City=" & Uri.EscapeDataString(pCity)
        ' The page label has a real space, while the query string above encodes it as '+'.
        expression = "Hardware Stores" & expBase
        WebReqs(2) = WebRequest.Create(tempURI)
        ' This name, not the page label, becomes Hits.Category.
        ReqStates(2) = New RequestState("HardwareStores", expression)
    End Sub


    ''' <summary>
    ''' Blocks until all three requests have called Done. The result is ordered by completion.
    ''' </summary>
    Public Function ScrapeShoppingAddresses() As Hits()
        ' Call the BeginGetResponse to enable Async retrieval of the web pages
        AllDone = New ManualResetEvent(False)
        ' Done uses this counter to detect the last finisher, so it must be zero before any
        ' request starts. The hits of an earlier scrape are dropped, so only this one's are returned.
        GlobalVisitedCounter = 0
        ShoppingHits = Nothing
        ' Start the process of retrieval of the web pages
        GetPages()

        ' Since there are multiple web requests we have to wait until every request is complete 
        AllDone.WaitOne()

        'Return the array of match arrays
        Return ShoppingHits
    End Function

    Private Sub GetPages()
        Dim i As Integer
        For i = 0 To NUMBEROFSITES - 1
            Try
                'Initialise the state of the web request
                ReqStates(i).AsyncObject = WebReqs(i)
                ' Make an Asyn request
                WebReqs(i).BeginGetResponse(AddressOf RespCallback, ReqStates(i))
            Catch ex As Exception
                ' A request that fails to start still counts as finished, so the count can
                ' reach NUMBEROFSITES.
                ReqStates(i).Done(Nothing, ex)
            End Try
        Next
    End Sub

    Private Sub RespCallback(ByVal pResult As IAsyncResult)
        ' Get the state of the request
        Dim r As RequestState = CType(pResult.AsyncState, RequestState)

        Dim s As Stream = Nothing
        ' AsyncObject holds the request here. It is then replaced by the response stream that
        ' ReadCallBack reads from.
        Dim req As WebRequest = CType(r.AsyncObject, WebRequest)
        Try
            ' Get the Response
            Dim Resp As WebResponse = req.EndGetResponse(pResult)
            'Get Response stream
            s = Resp.GetResponseStream()
            'Reinitialise async object to response stream
            r.AsyncObject = s

            'It is important to call the EndGetResponse before calling
            ' begin read since BeginRead requires the stream and is encapsulated
            ' inside EndGetResponse
            s.BeginRead(r.BufferRead, 0, 1024, AddressOf ReadCallBack, r)
        Catch ex As Exception
            ' An HTTP error can still carry a response body. Its stream is handed to Done so
            ' it gets closed.
            If TypeOf (ex) Is WebException Then
                Dim we As WebException = CType(ex, WebException)
                If Not we.Response Is Nothing Then
                    s = we.Response.GetResponseStream
                End If
                r.Done(s, ex)
            Else
                r.Done(Nothing, ex)
            End If
        End Try
    End Sub

    Private Sub ReadCallBack(ByVal pResult As IAsyncResult)
        ' Get the RequestState object from the async result
        Dim r As RequestState = CType(pResult.AsyncState, RequestState)
        ' Retrieve the ResponseStream that was set in RespCallback 
        Dim s As Stream = CType(r.AsyncObject, Stream)

        ' Read r.BufferRead to verify if we have any more result from the webpage
        Dim read As Integer
        Try
            'Get the number of bytes read
            read = s.EndRead(pResult)
        Catch ex As Exception
            ' A failed read is handled as end of data, so Done still runs with whatever was
            ' collected.
            read = -1
        End Try

        ' Read the html
        If read > 0 Then
            ' Each chunk is decoded as ASCII on its own, so any non-ASCII byte becomes '?'.
            Try
                'Save the retrieved bytes to the string builder which 
                'RequestState contains
                r.RequestData.Append(System.Text.Encoding.ASCII.GetString(r.BufferRead, 0, read))

                'Ask for the next block of html which would invoke 
                'this method again
                s.BeginRead(r.BufferRead, 0, 1024, AddressOf ReadCallBack, r)
            Catch ex As Exception
                r.Done(s, ex)
            End Try
        Else
            ' A read of zero bytes marks the end of the stream.
            r.Done(s, Nothing)
        End If
    End Sub


End Class

Public Class RequestState
    Private shoppingCategory As String
    Private regularExpression As String
    Public RequestData As StringBuilder
    Public BufferRead As Byte()
    Public AsyncObject As Object

    Public Sub New(ByVal pCategory As String, ByVal pExpression As String)
        ' This allocates 1025 bytes, but reads only ever ask for 1024.
        BufferRead = New [Byte](1024) {}
        shoppingCategory = pCategory
        regularExpression = pExpression
        RequestData = New StringBuilder(String.Empty)
        AsyncObject = Nothing
    End Sub

    Public Sub Done(ByVal pResponseStream As Stream, ByVal pException As Exception)
        If Not pResponseStream Is Nothing Then
            Try
                ' Close errors are ignored so the request is still counted.
                pResponseStream.Close()
            Catch ex As Exception
            End Try
        End If

        ' The callbacks of the three requests run at once, so one at a time counts, stores its hits
        ' and, last, ends the wait.
        SyncLock GetType(AddressScraper)
            'Increment the counter and extract the addresses
            Dim visitedCount As Integer = Interlocked.Increment(AddressScraper.GlobalVisitedCounter)

            ' Slots follow finish order, not request order. A body of one character or less adds
            ' no entry, so earlier slots can stay Nothing.
            If Not RequestData Is Nothing And RequestData.Length > 1 Then
                'resize the array to take in this result
                ReDim Preserve AddressScraper.ShoppingHits(visitedCount - 1)
                'extract the addresses from the scraped html
                Dim r As Regex = New Regex(Me.regularExpression)
                Dim matchCol As MatchCollection = r.Matches(RequestData.ToString)
                'Add the hits to the array
                AddressScraper.ShoppingHits(visitedCount - 1) = New AddressScraper.Hits(matchCol, shoppingCategory)
            End If

            'if this is the last request to finish
            If visitedCount = AddressScraper.NUMBEROFSITES Then
                ' The wait ends only on the third Done call, so every request must reach Done
                ' exactly once or ScrapeShoppingAddresses blocks forever.
                AddressScraper.AllDone.Set()
            End If
        End SyncLock
    End Sub
End Class
