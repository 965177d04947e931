''' <summary>
''' The driver's commands, sent by a terminal client to the listener that ElriVio's window starts,
''' with the display stand-in on each test's own port.
''' </summary>
Public Class DriverTests
    ''' <summary>
    ''' The reply to a display command from a client that START has not yet given a display.
    ''' </summary>
    Private Const NotStarted As String = "FAILED: You have not yet connected to a display.  Use /START to specify a display port"

    <Fact>
    Public Sub GreetingAndHelp()
        Using Client As New DriverConnection
            ' The greeting was read by DriverConnection; HELP repeats the version.
            Client.Send("HELP")
            ' Expect returns the whole first line holding "Version: ", which must be exactly the
            ' assembly's version followed by " - HELP".
            Assert.Equal("Version: " & GetType(PelteVan.Common).Assembly.GetName.Version.ToString & " - HELP", Client.Expect("Version: "))
            Client.Expect("UPDATE = Updates the display")
            Client.Expect("QUIT = Disconnect from this service.")
        End Using
    End Sub

    <Fact>
    Public Sub StartNewRunningAndMissingDisplay()
        Using Display As New StandIn(20), First As New DriverConnection, Second As New DriverConnection
            ' A command in its own packet waits until START has given the client its display.
            First.Send("START /port 20 /baud 19200 /parity 0 /databits 8 /stopbits 1")
            ' The pause sends CLEARLINE in a later packet than START; its reply must still come
            ' after START's.
            Thread.Sleep(200)
            First.Send("CLEARLINE /line 1")
            First.Expect("OK: Successfully connected to display on COM20:")
            First.Expect("OK: Cleared line 1.")
            Assert.True(Display.Got(4, 1, 17, 0, 0))
            Second.Start(20, "OK: Successfully connected to display already running on COM")
            Second.Send("START /port 29 /baud 19200 /parity 0 /databits 8 /stopbits 1")
            Second.Expect("FAIL: Failed to connect to display on COM29:")
        End Using
    End Sub

    <Fact>
    Public Sub ClearBlanksTheScreen()
        Using Display As New StandIn(21), Client As New DriverConnection
            Client.Start(21)
            ' CONTENT only stores the style; nothing reaches the display until UPDATE.
            Client.Send("CONTENT /line 2 /style [0]Hello", "UPDATE")
            Assert.True(WaitFor(Function() Display.Line(2).StartsWith("Hello")))
            Client.Send("CLEAR")
            Assert.True(WaitFor(Function() Display.Line(2).Trim = ""))
        End Using
    End Sub

    <Fact>
    Public Sub ClearLineBlanksOneLine()
        Using Display As New StandIn(22), Client As New DriverConnection
            Client.Send("CLEARLINE /line 1")
            Assert.Equal(NotStarted, Client.Expect("FAILED"))
            Client.Start(22)
            Client.Send("CLEARLINE /line 1")
            Client.Expect("OK: Cleared line 1.")
            Assert.True(Display.Got(New Byte() {17, 0, 1}.Concat(Enumerable.Repeat(CByte(32), 20)).ToArray))
            Client.Send("CLEARLINE")
            Client.Expect("FAILED: Insufficient parameters sent to CLEARLINE command.")
        End Using
    End Sub

    <Fact>
    Public Sub ContentSetsStyleAndValue()
        Using Display As New StandIn(23), Client As New DriverConnection
            Client.Send("CONTENT /line 0 /style [0]Album: [2*13]")
            Assert.Equal(NotStarted, Client.Expect("FAILED"))
            Client.Start(23)
            ' "Album: " fills 7 columns and the scrolling region the other 13, so the value shows
            ' its first 13 characters, "The Prodigy: "; /scroll 0 picks the first scrolling
            ' region.
            Client.Send("CONTENT /line 0 /style [0]Album: [2*13]", "CONTENT /line 0 /scroll 0 /value The Prodigy: Experience....", "UPDATE")
            Assert.True(WaitFor(Function() Display.Line(0) = "Album: The Prodigy: "))
            Client.Send("CONTENT")
            ' The error names MULTISTYLE although the command is CONTENT.
            Client.Expect("FAILED: Insufficient parameters sent to MULTISTYLE command.")
        End Using
    End Sub

    <Fact>
    Public Sub ScrollMovesScrollingRegion()
        Using Display As New StandIn(24), Client As New DriverConnection
            Client.Start(24)
            Client.Send("CONTENT /line 1 /style [0]Track: [2*13]", "CONTENT /line 1 /scroll 0 /value Everybody in the Place", "SCROLL /line 1", "UPDATE")
            ' One SCROLL moves the region on by one character: "verybody in t" is characters 2 to
            ' 14 of the value.
            Assert.True(WaitFor(Function() Display.Line(1) = "Track: verybody in t"))
        End Using
    End Sub

    <Fact>
    Public Sub FlashSwitchesFlashingRegion()
        Using Display As New StandIn(25), Client As New DriverConnection
            Client.Start(25)
            Client.Send("CONTENT /line 3 /style [0]Go [1]now {16} [0]!", "UPDATE")
            ' The flashing region is "now", a blank, character code 16 and a blank: six columns,
            ' shown as "now # ".
            Assert.True(WaitFor(Function() Display.Line(3).StartsWith("Go now # !")))
            Client.Send("FLASH /line 3", "UPDATE")
            ' Each FLASH toggles the region and only UPDATE writes it; hidden, its six columns are
            ' blanks.
            Assert.True(WaitFor(Function() Display.Line(3).StartsWith("Go       !")))
            Client.Send("FLASH /line 3", "UPDATE")
            Assert.True(WaitFor(Function() Display.Line(3).StartsWith("Go now # !")))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateWritesEveryStyledLine()
        Using Display As New StandIn(26), Client As New DriverConnection
            Client.Start(26)
            Dim StartUp As Integer = Display.Received.Count
            Client.SendAndWait("CONTENT /line 0 /style [0]One", "CONTENT /line 2 /style [0]Two")
            ' SendAndWait returns once HELP is answered, so both CONTENT commands have run without
            ' writing a byte.
            Assert.Equal(StartUp, Display.Received.Count)
            Client.Send("UPDATE")
            Assert.True(WaitFor(Function() Display.Line(0).StartsWith("One") And Display.Line(2).StartsWith("Two")))
            Assert.Equal(StartUp + 12, Display.Received.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ResetEmptiesContent()
        Using Display As New StandIn(27), Client As New DriverConnection
            Client.Start(27)
            Client.SendAndWait("CONTENT /line 0 /style [0]One", "UPDATE", "RESET")
            Dim Written As Integer = Display.Received.Count
            ' After RESET, neither UPDATE nor SCROLL or FLASH on the old line writes anything.
            Client.SendAndWait("UPDATE", "SCROLL /line 0", "FLASH /line 0", "UPDATE")
            Thread.Sleep(300)
            Assert.Equal(Written, Display.Received.Count)
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectKeepsDisplayForOtherClients()
        Using Display As New StandIn(28), First As New DriverConnection, Second As New DriverConnection
            First.Start(28)
            Second.Start(28, "already running on COM")
            Using Leaver As New DriverConnection
                ' Leaver closes its socket on disposal without sending DISCONNECT.
                Leaver.Start(28, "already running on COM")
            End Using
            First.Send("DISCONNECT")
            Assert.True(First.Closed)
            ' The driver drops a client from its list only after closing its socket.
            Thread.Sleep(500)
            ' The display still serves Second after First and Leaver have gone.
            Second.Send("CLEARLINE /line 2")
            Second.Expect("OK: Cleared line 2.")
            Second.Send("DISCONNECT")
            Assert.True(Second.Closed)
            Using Third As New DriverConnection
                ' With every client gone, START gets the new-connection reply again, not "already
                ' running".
                Third.Start(28)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub QuitClosesConnection()
        Using Client As New DriverConnection
            ' QUIT needs no START to close the connection.
            Client.Send("QUIT")
            Assert.True(Client.Closed)
        End Using
    End Sub
End Class
