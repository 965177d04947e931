Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.Timers
Imports System.ServiceProcess


Public Class AsynchronousSocketClient
    Inherits Socket

    Private _sourceClient As DriverClient = Nothing
    ' The Common whose listener accepted this client, set by AcceptCallback.
    Friend CommonFunctions As Common

    Public Sub New(ByVal SourceClient As DriverClient)
        MyBase.New(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        _sourceClient = SourceClient
    End Sub

    '-- Async Socket callback methods for connections:
    '   Start of Read Callback
    '   End of Read Callback
    '   Start of Send Callback
    '   End of Send Callback
    ' Read Callback - Handles the bytes sent by the remote Client to this connected driver service
    Public Sub ReadCallback(ByVal ar As IAsyncResult)
        Dim content As String = String.Empty
        Dim handler As Socket
        Dim state As AsynchronousSocketState = DirectCast(ar.AsyncState, AsynchronousSocketState)
        handler = state.workSocket

        ' If the handler is still connected, process
        If handler.Connected Then
            Try
                ' Read data from the client socket.   
                Dim bytesRead As Integer = handler.EndReceive(ar)

                ' The next receive's callback waits here until this one has parsed its commands.
                SyncLock state
                    ' Data was read from the client socket.
                    If bytesRead > 0 Then
                        ' There  might be more data, so store the data received so far.
                        state.sb.Append(Encoding.ASCII.GetString(state.buffer, 0, bytesRead))

                        'Read more data.
                        handler.BeginReceive(state.buffer, 0, AsynchronousSocketState.BufferSize, SocketFlags.None, New AsyncCallback(AddressOf ReadCallback), state)
                    Else
                        ' The client has closed the connection.
                        CommonFunctions.ShutDownClient(_sourceClient)
                    End If

                    'Check for End-of-Command flag (CrLf or \r\n)
                    If state.sb.Length > 0 Then
                        'We have a new commmand from the client
                        ParseCommands(state)
                    End If
                End SyncLock

            Catch ex As Exception
            End Try
        End If
    End Sub

    ' Send Callback - Small method to simply send a string over a socket connection
    Public Overloads Sub Send(ByVal handler As Socket, ByVal data As String)
        If Not data.EndsWith(vbCrLf) Then data &= vbCrLf
        ' Convert the string data to byte data using ASCII encoding.
        Dim byteData As Byte() = Encoding.ASCII.GetBytes(data)

        ' Begin sending the data to the remote device.
        handler.BeginSend(byteData, 0, byteData.Length, SocketFlags.None, New AsyncCallback(AddressOf SendCallback), handler)
    End Sub

    ' Start of Send Callback
    Private Sub SendCallback(ByVal ar As IAsyncResult)
        Dim handler As Socket = DirectCast(ar.AsyncState, Socket)

        Try
            Dim bytesSent As Integer = handler.EndSend(ar)
        Catch ex As Exception
        End Try
    End Sub
    ' End of Send Callback

    Private Sub SendClientHelp(ByVal sourceclient As DriverClient)
        CommonFunctions.SendClientText(sourceclient, "")
        CommonFunctions.SendClientText(sourceclient, "FenmeVan CrystalFontz 634 LCD Driver")
        CommonFunctions.SendClientText(sourceclient, "Version: " & My.Application.Info.Version.ToString & " - HELP")
        CommonFunctions.SendClientText(sourceclient, "")
        CommonFunctions.SendClientText(sourceclient, "Syntax: COMMAND [/PARAM] [VALUE]")
        CommonFunctions.SendClientText(sourceclient, "")
        CommonFunctions.SendClientText(sourceclient, "Available Commands:")
        CommonFunctions.SendClientText(sourceclient, "")
        CommonFunctions.SendClientText(sourceclient, "START /port <x> = Start the display on the specified port.")
        CommonFunctions.SendClientText(sourceclient, "CLEAR = Clear LCD Display.")
        CommonFunctions.SendClientText(sourceclient, "CLEARLINE /line <x> = Clears the content buffer for line [x]")
        CommonFunctions.SendClientText(sourceclient, "CONTENT /line <x> = Clears the content buffer for line [x]")
        CommonFunctions.SendClientText(sourceclient, "DISCONNECT = Disconnect the connected LCD Display.")
        CommonFunctions.SendClientText(sourceclient, "FLASH /line <x> = Update the flash inidicator for line [x]")
        CommonFunctions.SendClientText(sourceclient, "SCROLL /line <x> = Update the scroll positions for line [x]")
        CommonFunctions.SendClientText(sourceclient, "UPDATE = Updates the display with all contents of the content buffer")
        CommonFunctions.SendClientText(sourceclient, "")
        CommonFunctions.SendClientText(sourceclient, "QUIT = Disconnect from this service.")
        CommonFunctions.SendClientText(sourceclient, "")
        CommonFunctions.SendClientText(sourceclient, "")
        CommonFunctions.SendClientText(sourceclient, "Waiting for commands (type HELP if using a terminal)")
    End Sub

    ' Parse commands from the passed buffer
    Private Sub ParseCommands(ByVal state As AsynchronousSocketState)
        'Find the last \r\n in the buffer and that is the load from here
        Dim CurrentBuffer As String = state.sb.ToString
        Dim LastCrLf As Integer = ValidateBuffer(CurrentBuffer)

        If LastCrLf > -1 Then
            'We have a valid buffer, so let's get the data to parse
            Dim CommandBuffer As String = CurrentBuffer.Substring(0, LastCrLf)
            'Now remove this from the global input buffer
            state.sb.Remove(0, LastCrLf + 2)
            Dim BufferSplit() As String = CommandBuffer.Split(vbCr)
            For Each NextBuffer As String In BufferSplit
                'Support for multiple parameters with underlying values.
                Dim CommandSplit() As String = NextBuffer.Split("/")

                'This new version of the interface is much more structured and makes for a cleaner OO implementation.
                'Clients embedding this service only need to pass a client instance and the command terminated with
                '\r\n (CrLf) per command.
                If CommandSplit.Length > 0 Then
                    'The Command is the first item and the remaining items are commandParams/Values()
                    Select Case CommandSplit(0).ToUpper.Trim
                        Case "HELP" 'Will send help to the client for Driver commands
                            SendClientHelp(_sourceClient)
                        Case "QUIT"
                            'In this case we shouldn't send Quit
                            CommonFunctions.ShutDownClient(_sourceClient)
                        Case "START"
                            'The start command initializes the display on the first line.  All future displays use the same port
                            StartDisplay(_sourceClient, CommandSplit)
                        Case "CLEAR"
                            'This command sends a clear screen command to the display.
                            ClearDisplay(_sourceClient)
                        Case "CLEARLINE"
                            'This method removes all of the text from the screen for the current line
                            ClearLine(_sourceClient, CommandSplit)
                        Case "CONTENT"
                            'This method will modify the content for a specific line
                            UpdateStyleContent(_sourceClient, CommandSplit)
                        Case "DISCONNECT"
                            'This will close the connection to the display and stop any pending commands
                            DisconnectDisplay(_sourceClient)
                        Case "RESET"
                            'This will reset the client's content buffer
                            ResetContent(_sourceClient)
                        Case "SCROLL"
                            'This command will update the current scroll position for an active scroll
                            ModifyScrollIndex(_sourceClient, CommandSplit)
                        Case "FLASH"
                            'This command modifies the current flash position for an active flasher
                            ModifyFlashIndicator(_sourceClient, CommandSplit)
                        Case "UPDATE"
                            'This command updates the display with the contents of the content line buffer
                            Update(_sourceClient)
                    End Select
                End If
            Next
        End If
    End Sub

    ' Disconnects the current Display Connection from the calling client
    Public Sub DisconnectDisplay(ByVal sourceClient As DriverClient)
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(sourceClient)
        Dim IsUsed As Boolean = False
        If sourceDisplay IsNot Nothing Then
            For Each NextClient As DriverClient In CommonFunctions.ConnectedClients
                If NextClient.DisplayPort = sourceDisplay.Port And NextClient IsNot sourceClient Then
                    IsUsed = True
                    Exit For
                End If
            Next

            'If we are the only one connected to the display then remove it from the list.
            'The currently connected display
            If Not IsUsed Then
                sourceDisplay.Close()
                CommonFunctions.ConnectedDisplays.Remove(sourceDisplay)
            End If

            'Disconnect the client too
            CommonFunctions.ShutDownClient(sourceClient)
        End If
        'This should allow the current closing thread to actually cleanup
        Thread.Sleep(1000)
    End Sub

    ' Clears the Content Line Buffers
    Private Sub ResetContent(ByVal SourceClient As DriverClient)
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(SourceClient)

        If sourceDisplay IsNot Nothing Then
            sourceDisplay.Reset()
        End If
    End Sub

    ' Will update the entire screen
    Private Sub Update(ByVal SourceClient As DriverClient)
        Try
            Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(SourceClient)
            If sourceDisplay IsNot Nothing Then
                For Each NextStyle As MultiStyleLine In sourceDisplay.MultiStyles
                    NextStyle.DisplayStyle()
                    Dim CurrentBuffer() As Byte = NextStyle.GetBytes
                    If CurrentBuffer IsNot Nothing Then
                        If Not sourceDisplay.DirectWrite(CurrentBuffer) Then
                            CommonFunctions.SendClientText(SourceClient, "FAILED: Line " & NextStyle.DisplayLine & " could not be written to the display.")
                        End If
                    End If
                    NextStyle.SetBytes(Nothing)
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' Returns the position of the last CrLf in the buffer, or -1 if there is none
    Private Function ValidateBuffer(ByVal CurrentBuffer As String) As Integer
        'Valid buffer is a complete command that has been pushed into the driver.
        Return CurrentBuffer.LastIndexOf(vbCrLf)
    End Function

    ' Starts communications with a display attached to a COM port
    Private Sub StartDisplay(ByVal sourceClient As DriverClient, ByVal DisplayParams() As String)
        Dim DisplayPort As Integer = -1
        Dim Baud As Integer = -1
        Dim Parity As Integer = -1
        Dim DataBits As Integer = -1
        Dim StopBits As Integer = -1
        Dim DTRON As Integer = 0
        Dim RTSON As Integer = 0

        For Each Param As String In DisplayParams
            Dim ParamSplit() As String = Param.Split(" ")
            Dim Cmd As String = ParamSplit(0)
            Dim Value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

            Select Case Cmd.ToUpper
                Case "PORT"
                    Integer.TryParse(Value, DisplayPort)
                Case "BAUD"
                    Integer.TryParse(Value, Baud)
                Case "PARITY"
                    Integer.TryParse(Value, Parity)
                Case "DATABITS"
                    Integer.TryParse(Value, DataBits)
                Case "STOPBITS"
                    Integer.TryParse(Value, StopBits)
                Case "DTRON"
                    Integer.TryParse(Value, DTRON)
                Case "RTSON"
                    Integer.TryParse(Value, RTSON)
            End Select
        Next

        If DisplayPort <> -1 Then
            'A Display port has been defined
            Dim ActiveDisplay As Boolean = False
            For Each NextDisplay As CrystalFontz634 In CommonFunctions.ConnectedDisplays
                If NextDisplay.Port = DisplayPort Then
                    'We have already got an active display.  Let's use it instead of trying to create a unique one.
                    'Alternatively this is a good way to have two connected clients both watching the same client but
                    'unable to control it.
                    ActiveDisplay = True
                    Exit For
                End If
            Next

            If Not ActiveDisplay Then
                'Before we can communicate with a display, we need to define the connectivity details
                'that will be required
                Dim NewDisplay As New CrystalFontz634(Baud, CType(Parity, System.IO.Ports.Parity), DataBits, CType(StopBits, System.IO.Ports.StopBits), DTRON <> 0, RTSON <> 0)
                NewDisplay.Port = DisplayPort
                If NewDisplay.Connect Then
                    CommonFunctions.SendClientText(sourceClient, "OK: Successfully connected to display on COM" & DisplayPort & ":")
                    CommonFunctions.ConnectedDisplays.Add(NewDisplay)
                    'Wait for the display to initialize
                    Thread.Sleep(1000)
                Else
                    CommonFunctions.SendClientText(sourceClient, "FAIL: Failed to connect to display on COM" & DisplayPort & ":")
                End If
            Else
                'We have found a display already running on this port
                CommonFunctions.SendClientText(sourceClient, "OK: Successfully connected to display already running on COM" & DisplayPort & ":")
            End If

            'Assign the display port to the current client at this point
            sourceClient.DisplayPort = DisplayPort
        Else
            CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to START command.")
        End If
    End Sub

    ' Clears the current screen
    Private Sub ClearDisplay(ByVal SourceClient As DriverClient)
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(SourceClient)

        If sourceDisplay IsNot Nothing Then
            sourceDisplay.ClearScreen()
        End If
    End Sub

    ' Clears the screen from the specified line
    Private Sub ClearLine(ByVal SourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(SourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Now process the parameter
            If ParamText > "" Then
                'We have parameters
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid parameter, so let's continue
                If DestinationLine <> -1 Then

                    'Actually attempt to clear the line.
                    If sourceDisplay.ClearLine(DestinationLine) Then
                        CommonFunctions.SendClientText(SourceClient, "OK: Cleared line " & DestinationLine & ".")
                    Else
                        CommonFunctions.SendClientText(SourceClient, "FAILED: Insufficient parameters sent to CLEARLINE command.")
                    End If
                Else
                    CommonFunctions.SendClientText(SourceClient, "FAILED: Insufficient parameters sent to CLEARLINE command.")
                End If
            Else
                CommonFunctions.SendClientText(SourceClient, "FAILED: Insufficient parameters sent to CLEARLINE command.")
            End If
        Else
            CommonFunctions.SendClientText(SourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub

    ' CONTENT
    ' FORMAT:
    '   CONTENT /LINE 0 /STYLE #####
    '   CONTENT /LINE 0 /STATIC #
    '   CONTENT /LINE 0 /SCROLL #
    '   CONTENT /LINE 0 /FLASH #
    '   CONTENT /LINE 0 /VALUE ########################################
    Public Sub UpdateStyleContent(ByVal SourceClient As DriverClient, ByVal DisplayParams() As String)
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(SourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            Dim StyleName As String = ""
            Dim DisplaySpeed As Integer = -1
            Dim StyleValue As Integer = -1
            Dim DisplayType As MultiStyleLine.StyleType = MultiStyleLine.StyleType.Style_None
            Dim DisplayValue As String = ""

            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Now process the parameter
            If ParamText > "" Then
                'We have parameters

                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim CommandParam As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case CommandParam.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                                Case "STYLE"
                                    'The name of the style to be added to the display
                                    StyleName = value
                                Case "SPEED"
                                    'The value for the speed of the current display type
                                    Integer.TryParse(value, DisplaySpeed)
                                Case "STATIC"
                                    Integer.TryParse(value, StyleValue)
                                    DisplayType = MultiStyleLine.StyleType.Style_Static
                                Case "SCROLL"
                                    Integer.TryParse(value, StyleValue)
                                    DisplayType = MultiStyleLine.StyleType.Style_Scrolling
                                Case "FLASH"
                                    Integer.TryParse(value, StyleValue)
                                    DisplayType = MultiStyleLine.StyleType.Style_Flashing
                                Case "VALUE"
                                    'We explicityly want to update the internal display value.
                                    DisplayValue = value
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid parameter, so let's continue
                If StyleName > "" And DestinationLine > -1 And DestinationLine < sourceDisplay.MultiStyles.Count Then
                    Dim TempStyle As MultiStyleLine = sourceDisplay.MultiStyles(DestinationLine)
                    TempStyle.DisplayLine = DestinationLine
                    TempStyle.SourceDisplay = sourceDisplay
                    TempStyle.SourceStyle = StyleName
                ElseIf StyleName = "" And DestinationLine > -1 And DestinationLine < sourceDisplay.MultiStyles.Count Then
                    'We only want to update the value property for the display.
                    Dim TempStyle As MultiStyleLine = sourceDisplay.MultiStyles(DestinationLine)
                    TempStyle.UpdateLineValue(DisplayType, StyleValue, DisplayValue)
                Else
                    CommonFunctions.SendClientText(SourceClient, "FAILED: Insufficient parameters sent to MULTISTYLE command.")
                End If
            Else
                CommonFunctions.SendClientText(SourceClient, "FAILED: Insufficient parameters sent to MULTISTYLE command.")
            End If
        Else
            CommonFunctions.SendClientText(SourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub

    ' Updates the scroll index position for the specified line
    Public Sub ModifyScrollIndex(ByVal SourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(SourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Now process the parameter
            If ParamText > "" Then
                'We have parameters
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid parameter, so let's continue
                If DestinationLine > -1 And DestinationLine < sourceDisplay.MultiStyles.Count Then
                    Dim CurrentStyle As MultiStyleLine = sourceDisplay.MultiStyles(DestinationLine)
                    CurrentStyle.UpdateScrollIndex()
                End If
            End If
        End If
    End Sub

    ' Updates the flash index position for the specified line
    Public Sub ModifyFlashIndicator(ByVal SourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(SourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Now process the parameter
            If ParamText > "" Then
                'We have parameters
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid parameter, so let's continue
                If DestinationLine > -1 And DestinationLine < sourceDisplay.MultiStyles.Count Then
                    Dim CurrentStyle As MultiStyleLine = sourceDisplay.MultiStyles(DestinationLine)
                    CurrentStyle.SetFlash()
                End If
            End If
        End If
    End Sub

    'Displays the specified text
    <Obsolete>
    Private Sub DisplayText(ByVal sourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(sourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            Dim DestinationColumn As Integer = -1
            Dim TextToDisplay As String = ""
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Need to define a reserved word for the /TEXT parameter so that we don't trip0 on spaces and slash characters
            Dim Pos As Integer = ParamText.ToLower.IndexOf("/text") + 5
            If ParamText > "" Then
                '+5 to skip over the initial /TEXT parameter and use the value ahead
                'The text must be passed completely from this point onwards - even spaces.
                TextToDisplay = ParamText.Substring(Pos, ParamText.Length - Pos).Trim
                'Some text can utilize system specific values that we would like to substitute
                TextToDisplay = CommonFunctions.GetKeyText(TextToDisplay)

                'Now process the struct of the parameter
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1).Trim

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                                Case "COL"
                                    'We got a specified col param
                                    Integer.TryParse(value, DestinationColumn)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid text parameter, we should have Text, Line, Col
                If DestinationLine <> -1 And DestinationColumn <> -1 And TextToDisplay <> "" Then
                    'Let's try and actually display the text now that we have all of the parameters!
                    If sourceDisplay.SendText(DestinationLine, DestinationColumn, TextToDisplay) Then
                        CommonFunctions.SendClientText(sourceClient, "OK: Text '" & TextToDisplay & "' displayed on line " & DestinationLine & " at column " & DestinationColumn)
                    Else
                        CommonFunctions.SendClientText(sourceClient, "FAILED: Text '" & TextToDisplay & "' could not be displayed on line " & DestinationLine & " at column " & DestinationColumn)
                    End If
                Else
                    CommonFunctions.SendClientText(sourceClient, "FAILED: Text '" & TextToDisplay & "' could not be displayed on line " & DestinationLine & " at column " & DestinationColumn)
                End If
            Else
                CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to TEXT command.")
            End If
        Else
            CommonFunctions.SendClientText(sourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub

    <Obsolete>
    Private Sub ScrollText(ByVal sourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(sourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            Dim ScrollDelay As Integer = 0
            Dim TextToScroll As String = ""
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            If ParamText > "" Then
                'The /SPEED parameter can be specified with values in milliseconds.
                'This value indicates how long to display each scrolled text in milliseconds.

                'Now process the struct of the parameter
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                                Case "SPEED"
                                    'We got a specified speed delay
                                    Integer.TryParse(value, ScrollDelay)
                                Case "TEXT"
                                    'We got a specified text value
                                    TextToScroll = CommonFunctions.GetKeyText(value)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid text parameter, we should have Text, Line, Speed
                If DestinationLine <> -1 And ScrollDelay <> -1 And TextToScroll <> "" Then
                    'Let's try and actually display the text now that we have all of the parameters!
                    Dim TempScroll As TextScroller = sourceDisplay.Scrollers(DestinationLine)
                    TempScroll.ScrollDelay = ScrollDelay
                    TempScroll.DestinationLine = DestinationLine
                    TempScroll.ScrollText = TextToScroll
                    TempScroll.SourceDisplay = sourceDisplay
                    TempScroll.Start()
                    CommonFunctions.SendClientText(sourceClient, "OK: Scrolling text '" & TextToScroll & "' on line " & DestinationLine & " every " & ScrollDelay & " milliseconds.")
                Else
                    CommonFunctions.SendClientText(sourceClient, "FAILED: Text '" & TextToScroll & "' could not be scrolled on line " & DestinationLine & " every " & ScrollDelay & " milliseconds.")
                End If
            Else
                CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to TEXT command.")
            End If
        Else
            CommonFunctions.SendClientText(sourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub

    <Obsolete>
    Private Sub StopScroll(ByVal sourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(sourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Now process the parameter
            If ParamText > "" Then
                'We have parameters
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid line parameter
                If DestinationLine <> -1 Then
                    'Let's try and actually stop scrolling the text now that we have all of the parameters!
                    Dim TempScroll As TextScroller = sourceDisplay.Scrollers(DestinationLine)
                    TempScroll.StopScroll()
                    CommonFunctions.SendClientText(sourceClient, "OK: Stopped scrolling text on line " & DestinationLine & ".")
                Else
                    CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to STOPSCROLL command.")
                End If
            Else
                CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to STOPSCROLL command.")
            End If
        Else
            CommonFunctions.SendClientText(sourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub

    <Obsolete>
    Private Sub FlashText(ByVal sourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(sourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            Dim DestinationColumn As Integer = -1
            Dim FlashSpeed As Integer = 0
            Dim TextToFlash As String = ""
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            If ParamText > "" Then
                'The /SPEED parameter can be specified with values in milliseconds.
                'This value indicates how long to display the flash period in milliseconds.

                'Now process the struct of the parameter
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                                Case "COL"
                                    'We got a specific column
                                    Integer.TryParse(value, DestinationColumn)
                                Case "SPEED"
                                    'We got a specified speed delay
                                    Integer.TryParse(value, FlashSpeed)
                                Case "TEXT"
                                    'We got a specified text value
                                    TextToFlash = CommonFunctions.GetKeyText(value)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid text parameter, we should have Text, Line, Col, Speed
                If DestinationLine <> -1 And DestinationColumn <> -1 And FlashSpeed > 0 And TextToFlash <> "" Then
                    'Let's try and actually display the text now that we have all of the parameters!
                    Dim TempFlash As Flasher = sourceDisplay.Flashers(DestinationLine)
                    TempFlash.DestinationLine = DestinationLine
                    TempFlash.DestinationColumn = DestinationColumn
                    TempFlash.FlashingText = TextToFlash
                    TempFlash.FlashDelay = FlashSpeed
                    TempFlash.SourceDisplay = sourceDisplay
                    TempFlash.Start()
                Else
                    CommonFunctions.SendClientText(sourceClient, "FAILED: Text '" & TextToFlash & "' could not be displayed on line " & DestinationLine & " at column " & DestinationColumn)
                End If
            Else
                CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to TEXT command.")
            End If
        Else
            CommonFunctions.SendClientText(sourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub

    <Obsolete>
    Private Sub StopFlash(ByVal sourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(sourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Now process the parameter
            If ParamText > "" Then
                'We have parameters
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid line parameter
                If DestinationLine <> -1 Then
                    'Let's try and actually stop flashing the text now that we have all of the parameters!
                    Dim TempFlash As Flasher = sourceDisplay.Flashers(DestinationLine)
                    TempFlash.StopFlashing()
                    CommonFunctions.SendClientText(sourceClient, "OK: Stopped flashing text on line " & DestinationLine & ".")
                Else
                    CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to STOPFLASH command.")
                End If
            Else
                CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to STOPFLASH command.")
            End If
        Else
            CommonFunctions.SendClientText(sourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub

    <Obsolete>
    Private Sub FlashScrollText(ByVal sourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(sourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            Dim DestinationColumn As Integer = -1
            Dim FlashSpeed As Integer = 0
            Dim TextToFlash As String = ""
            Dim TextToScroll As String = ""

            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Need to define a reserved word for the /TEXT parameter so that we don't trip0 on spaces and slash characters
            Dim Pos As Integer = ParamText.ToLower.IndexOf("/text") + 5
            If ParamText > "" Then

                'Now process the struct of the parameter
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                                Case "COL"
                                    'We have got a specified column param
                                    Integer.TryParse(value, DestinationColumn)
                                Case "SPEED"
                                    'We got a specified speed delay
                                    Integer.TryParse(value, FlashSpeed)
                                Case "FLASH"
                                    'We got a specified text value
                                    TextToFlash = value
                                Case "SCROLL"
                                    TextToScroll = value
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid text parameter, we should have Text, Line, Col, Speed
                If DestinationLine <> -1 And DestinationColumn <> -1 And FlashSpeed > 0 And (TextToFlash <> "" Or TextToScroll <> "") Then
                    'Let's try and actually display the text now that we have all of the parameters!
                    Dim TempFlashScroll As FlashScroller = sourceDisplay.FlashScrollers(DestinationLine)
                    TempFlashScroll.DestinationLine = DestinationLine
                    TempFlashScroll.DestinationColumn = DestinationColumn
                    TempFlashScroll.FlashingText = TextToFlash
                    TempFlashScroll.ScrollText = TextToScroll
                    TempFlashScroll.FlashDelay = FlashSpeed
                    TempFlashScroll.SourceDisplay = sourceDisplay
                    TempFlashScroll.Start()
                Else
                    CommonFunctions.SendClientText(sourceClient, "FAILED: FLASHSCROLLTEXT could not be displayed on line " & DestinationLine & " at column " & DestinationColumn)
                End If
            Else
                CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to FLASHSCROLLTEXT command.")
            End If
        Else
            CommonFunctions.SendClientText(sourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub

    <Obsolete>
    Private Sub StopFlashScrollText(ByVal sourceClient As DriverClient, ByVal DisplayParams() As String)
        'Let's start by reducing the array size;
        Dim CommandParams(DisplayParams.Length - 1) As String
        Array.ConstrainedCopy(DisplayParams, 1, CommandParams, 0, DisplayParams.Length - 1)

        'CommandParams should now contain the parameters passed for this command
        Dim sourceDisplay As CrystalFontz634 = CommonFunctions.GetCrystalDisplayFromPort(sourceClient)
        If sourceDisplay IsNot Nothing Then
            Dim DestinationLine As Integer = -1
            'The client may have not specified a line using /LINE
            Dim ParamText As String = String.Join("/", DisplayParams, 1, DisplayParams.Length - 1)

            'Now process the parameter
            If ParamText > "" Then
                'We have parameters
                For Each NextParam As String In CommandParams
                    If NextParam IsNot Nothing Then
                        Try
                            'Split the parameter from the text using a space
                            Dim ParamSplit() As String = NextParam.Split(" ")
                            Dim FindType As String = ParamSplit(0)
                            Dim value As String = String.Join(" ", ParamSplit, 1, ParamSplit.Length - 1)

                            Select Case FindType.ToUpper
                                Case "LINE"
                                    'We got a specified line param
                                    Integer.TryParse(value, DestinationLine)
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'we have found a valid line parameter
                If DestinationLine <> -1 Then
                    'Let's try and actually stop flashing the text now that we have all of the parameters!
                    Dim TempFlash As FlashScroller = sourceDisplay.FlashScrollers(DestinationLine)
                    TempFlash.StopFlashing()
                    CommonFunctions.SendClientText(sourceClient, "OK: Stopped flashing text on line " & DestinationLine & ".")
                Else
                    CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to STOPFLASH command.")
                End If
            Else
                CommonFunctions.SendClientText(sourceClient, "FAILED: Insufficient parameters sent to STOPFLASH command.")
            End If
        Else
            CommonFunctions.SendClientText(sourceClient, "FAILED: You have not yet connected to a display.  Use /START to specify a display port")
        End If
    End Sub
End Class
