Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text

''' <summary>
''' Holds the client and display lists shared by the socket callbacks. Those callbacks run on
''' thread-pool threads.
''' </summary>
Public Class Common

    Friend ConnectedClients As New List(Of DriverClient)
    Friend ConnectedDisplays As New List(Of CrystalFontz634)
    Friend _PortListener As Socket

    ' ManualResetEvent instances signal completion.
    Friend Shared allDone As New ManualResetEvent(False)

#Region "Send Data Methods"

    ''' <summary>
    ''' Send also appends CRLF, so "" reaches the client as one blank line.
    ''' </summary>
    Public Sub SendClientText(ByVal Client As DriverClient, ByVal Text As String)
        If Not Text.EndsWith(vbCrLf) Then
            Text = Text & vbCrLf
        End If
        Send(Client.SourceSocket, Text)
    End Sub

    Public Sub Send(ByVal handler As Socket, ByVal data As String)
        If Not handler.Connected Then
            ' The text is dropped silently when the socket is no longer connected.
            Return
        End If
        If Not data.EndsWith(vbCrLf) Then
            data = data & vbCrLf
        End If
        ' Convert the string data to byte data using ASCII encoding.
        ' ASCII encoding turns any character above 127 into '?'.
        Dim byteData() As Byte = Encoding.ASCII.GetBytes(data)

        ' Begin sending the data to the remote device.
        handler.BeginSend(byteData, 0, byteData.Length, SocketFlags.None, New AsyncCallback(AddressOf SendCallback), handler)
    End Sub 'Send

    ''' <summary>
    ''' Runs on a pool thread once the write completes. The socket is checked before EndSend.
    ''' </summary>
    Private Sub SendCallback(ByVal ar As IAsyncResult)
        ' Retrieve the socket from the state object.
        Dim handler As Socket = CType(ar.AsyncState, Socket)

        If Not handler.Connected Then
            Return
        End If
        ' Complete sending the data to the remote device.
        Try
            Dim bytesSent As Integer = handler.EndSend(ar)
            Console.WriteLine("Sent {0} bytes to client.", bytesSent)
        Catch ex As Exception
        End Try
    End Sub 'SendCallback

#End Region

    ''' <summary>
    ''' Returns the first display whose Port matches, or Nothing if none does. A client with the
    ''' default DisplayPort of -1 gets Nothing unless a display has Port -1.
    ''' </summary>
    Public Function GetCrystalDisplayFromPort(ByVal Client As DriverClient) As CrystalFontz634
        ' Returns the CrystalFontz LCD display by Port

        Dim ReturnDisplay As CrystalFontz634 = Nothing
        For Each MyDisplay As CrystalFontz634 In ConnectedDisplays
            If MyDisplay.Port = Client.DisplayPort Then
                ReturnDisplay = MyDisplay
                Exit For
            End If
        Next
        Return ReturnDisplay
    End Function 'GetCrystalDisplayFromPort


    Public Function GetKeyText(ByVal SourceText As String) As String
        Dim ReturnedString As String = SourceText

        ' The tokens are matched case-sensitively. GetSpecialChars skips any token containing date
        ' or time in any case, so these are left for this method.
        ReturnedString = ReturnedString.Replace("{date}", Now.ToShortDateString)
        ReturnedString = ReturnedString.Replace("{time}", Now.ToLongTimeString)
        Return ReturnedString
    End Function

    ''' <summary>
    ''' The notice is queued before Shutdown and Close, because Send does nothing once the socket is
    ''' disconnected.
    ''' </summary>
    Public Sub ShutDownClient(ByVal sourceClient As DriverClient)

        ' Send call back message
        SendClientText(sourceClient, "Disconnection requested.  Shutting you down.")

        ' Shut it down
        sourceClient.SourceSocket.Shutdown(SocketShutdown.Both)
        sourceClient.SourceSocket.Close()

        ' Drop it from the list
        ConnectedClients.Remove(sourceClient)

        ' Bye-bye
        sourceClient = Nothing

    End Sub

    '=========================================
    Public Sub StartListener()

        Dim ipAddress As IPAddress    'Determine the IP address of your computer

        'Use the servers name and address

        Dim ipHostInfo As IPHostEntry = Dns.GetHostEntry("localhost")
        ' The listener is an InterNetwork socket, so it takes the first IPv4 address resolved for
        ' localhost.
        ipAddress = Array.Find(ipHostInfo.AddressList, Function(Address) Address.AddressFamily = AddressFamily.InterNetwork)
        ' The port is fixed and only a loopback address is bound, so only local programs can
        ' connect.
        Dim localEndPoint As New IPEndPoint(ipAddress, 6456)


        '===
        'Tell the socket which IP and which port to listen on

        ' For a single incoming connection use
        _PortListener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

        ' Bind the listening socket to the end point
        _PortListener.Bind(localEndPoint)


        ' Start listening on this socket.
        _PortListener.Listen(100)

        Console.WriteLine("Waiting for a connection...")

        ' Callback to monitor for new connections
        _PortListener.BeginAccept(New AsyncCallback(AddressOf AcceptCallback), _PortListener)

    End Sub 'StartListener

    ' Responsible for handling client connections
    Private Sub AcceptCallback(ByVal ar As IAsyncResult)

        ' Get the socket that handles the client request.
        Dim listener As Socket = CType(ar.AsyncState, Socket)
        Dim handler As Socket = listener.EndAccept(ar)

        ' Create the state object.
        Dim state As New AsynchronousSocketState
        state.workSocket = handler
        ' The client object shares this state, so its Buffer and SourceSocket read from the same
        ' socket and StringBuilder.
        Dim sourceClient As New DriverClient(state)

        Dim Client As New AsynchronousSocketClient(sourceClient)
        Client.CommonFunctions = Me

        ' Add the client to the list of connected clients
        ConnectedClients.Add(sourceClient)

        ' Reading starts before the greeting is sent, so client commands are never missed. Data is
        ' handled by the client wrapper's ReadCallback.
        handler.BeginReceive(state.buffer, 0, AsynchronousSocketState.BufferSize, SocketFlags.None, New AsyncCallback(AddressOf Client.ReadCallback), state)

        ' Announce to the client that we connected
        Me.ClientConnected(sourceClient)

        ' Console
        Console.WriteLine("Waiting for a connection...")
        ' Each BeginAccept takes exactly one connection. Re-arming here is what lets further
        ' clients connect.
        _PortListener.BeginAccept(New AsyncCallback(AddressOf AcceptCallback), _PortListener)

    End Sub 'AcceptCallback

    Private Sub ClientConnected(ByVal sourceClient As DriverClient)
        SendClientText(sourceClient, "FenmeVan CrystalFontz 634 LCD Driver")
        SendClientText(sourceClient, "Running version: " & My.Application.Info.Version.ToString)
        SendClientText(sourceClient, "")
        SendClientText(sourceClient, "Waiting for commands (type /HELP for help)")
    End Sub 'ClientConnected

    ''' <summary>
    ''' ReturnedString is ByRef and must already hold the text. Each found token is removed from it.
    ''' Example: "Hi {65}{66}" gives ["65","66"] and ReturnedString "Hi ".
    ''' </summary>
    Public Function GetSpecialChars(ByVal SourceString As String, ByRef ReturnedString As String) As List(Of String)
        ' Returns a list of special characters in text.
        ' This function also removes these strings
        Dim ReturnList As New List(Of String)

        ' Find out if the string contains variables
        Dim aSplit() As String = Split(SourceString, "{")
        Dim SpecialChar As String
        For Each SpecialChar In aSplit
            ' A token counts only when "}" ends its split piece. In "{65}x" the piece is "65}x",
            ' so that token is not found.
            If SpecialChar.Trim.EndsWith("}") Then
                ' Special character found
                If Not SpecialChar.ToLower.Contains("date") And _
                        Not SpecialChar.ToLower.Contains("time") Then
                    ' Must be a valid special character number
                    ReturnedString = Replace(ReturnedString, "{" & SpecialChar.Trim, "")
                    ' This removes every "}" in the piece, so the list holds the bare contents,
                    ' e.g. "65".
                    ReturnList.Add(SpecialChar.Trim.Replace("}", ""))
                End If
            End If
        Next
        Return ReturnList
    End Function 'GetSpecialChars

End Class 'Common
