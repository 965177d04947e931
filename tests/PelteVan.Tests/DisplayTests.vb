Imports PelteVan

''' <summary>
''' CrystalFontz634's drawing calls and Flasher on the display stand-in, and the rules beneath the
''' driver's commands.
''' </summary>
Public Class DisplayTests

    Private Function Connected(ByVal Port As Integer, ByVal Display As StandIn) As CrystalFontz634
        Dim Lcd As New CrystalFontz634(19200, Parity.None, 8, StopBits.One, False, False)
        Lcd.Port = Port
        Assert.True(Lcd.Connect)
        Assert.True(Display.Got(1, 24))
        Return Lcd
    End Function

    <Fact>
    Public Sub DrawingCallsSendTheirBytes()
        Using Display As New StandIn(40)
            Dim Lcd As CrystalFontz634 = Connected(40, Display)
            Dim StartUp As Integer = Display.Received.Count
            Assert.True(Lcd.SendText(1, 2, "Hi"))
            Assert.True(Lcd.SetCursorPosition(3, 4))
            Assert.True(Lcd.SendSpecialChar("A", 2, 5))
            Assert.True(Lcd.DirectWriteSpecialChar("B"))
            Assert.True(Lcd.ClearLine(0))
            Lcd.ClearScreen()
            Dim Blanks As Byte() = Enumerable.Repeat(CByte(32), 20).ToArray
            ' Traced, the cursor command giving column before line: SendText(1, 2, "Hi") is 17, 2,
            ' 1, 72, 105; SetCursorPosition(3, 4) is 17, 4, 3; SendSpecialChar("A", 2, 5) is 17,
            ' 5, 2, 30, 1, 65; DirectWriteSpecialChar("B") is 30, 1, 66; ClearLine(0) is 17, 0, 0
            ' plus the blanks below.
            Dim Expected As New List(Of Byte) From {17, 2, 1, 72, 105, 17, 4, 3, 17, 5, 2, 30, 1, 65, 30, 1, 66, 17, 0, 0}
            Expected.AddRange(Blanks)
            ' ClearScreen is cursor home, then each of the four lines blanked from column 0, then
            ' cursor home again.
            Expected.Add(1)
            For intLine As Integer = 0 To 3
                Expected.AddRange({17, 0, intLine})
                Expected.AddRange(Blanks)
            Next
            Expected.Add(1)
            Assert.True(WaitFor(Function() Display.Received.Count >= StartUp + Expected.Count))
            Assert.Equal(Expected, Display.Received.Skip(StartUp))
            Lcd.Close()
            Assert.False(Lcd.SendText(0, 0, "closed"))
        End Using
    End Sub

    <Fact>
    Public Sub FlasherFlashesUntilStopped()
        Using Display As New StandIn(41)
            Dim Lcd As CrystalFontz634 = Connected(41, Display)
            Dim Flashing As New Flasher("Hi", 1, 3, 100, Lcd)
            Flashing.Start()
            Assert.True(WaitFor(Function() Display.Line(1) = "   Hi               "))
            Assert.True(WaitFor(Function() Display.Line(1).Trim = ""))
            Flashing.StopFlashing()
            ' The pause lets a tick already under way finish; after it, no byte may arrive over
            ' three 100 ms flash intervals.
            Thread.Sleep(200)
            Dim Count As Integer = Display.Received.Count
            Thread.Sleep(300)
            Assert.Equal(Count, Display.Received.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PacketBytesAreCommandParamsData()
        Dim Packet As New CrystalFontzPacket
        Packet.DataCommand = 4
        Assert.Equal({CByte(4)}, Packet.GetBytes)
        Packet.DataCommand = 17
        Packet.DataCommandParams = {0, 1}
        Packet.Data = Text.Encoding.ASCII.GetBytes("OK")
        ' Command, then parameters, then data: 17, 0, 1 and "OK" as 79, 75.
        Assert.Equal(New Byte() {17, 0, 1, 79, 75}, Packet.GetBytes)
    End Sub

    <Fact>
    Public Sub SpecialCharsAndKeyText()
        Dim Helpers As New Common
        Dim Returned As String = "Hi {65} {66} {date} {67}x"
        ' The same variable goes in as both arguments and comes back changed: codes 65 and 66 are
        ' returned and their tokens removed, while {date} and the {67} after it stay.
        Assert.Equal({"65", "66"}, Helpers.GetSpecialChars(Returned, Returned))
        Assert.Equal("Hi   {date} {67}x", Returned)
        ' {date} becomes the short date; the upper-case {TIME} stays as written.
        Assert.Equal("at " & Now.ToShortDateString & " {TIME}", Helpers.GetKeyText("at {date} {TIME}"))
    End Sub

    ''' <summary>
    ''' The line's text after DisplayStyle, past its cursor-position bytes, with DirectData codes
    ''' shown as "#".
    ''' </summary>
    Private Function Shown(ByVal Line As MultiStyleLine) As String
        Line.DisplayStyle()
        Dim Bytes As Byte() = Line.GetBytes
        Assert.Equal({CByte(17), CByte(0), CByte(Line.DisplayLine)}, Bytes.Take(3))
        ' A {16} cell arrives as direct data 30, 1, 16, shown here as "#".
        Return Text.Encoding.ASCII.GetString(Bytes.Skip(3).ToArray).Replace(ChrW(30) & ChrW(1) & ChrW(16), "#")
    End Function

    Private Function Styled(ByVal Style As String) As MultiStyleLine
        Dim Line As New MultiStyleLine
        Line.DisplayLine = 2
        Line.SourceDisplay = New CrystalFontz634(19200, Parity.None, 8, StopBits.One, False, False)
        Line.SourceStyle = Style
        Return Line
    End Function

    <Fact>
    Public Sub StyleRegionsTakeTheirValuesByTypeAndIndex()
        ' The text before the first "[" is dropped; the static regions in order are "a ", "b" and
        ' an empty one 3 columns wide.
        Dim Line As MultiStyleLine = Styled("ignored[0]a [1] {16} [0]b[2*4]long[0*3]")
        Line.UpdateLineValue(MultiStyleLine.StyleType.Style_Static, 1, "B")
        Line.UpdateLineValue(MultiStyleLine.StyleType.Style_Static, 2, "toolong")
        Line.UpdateLineValue(MultiStyleLine.StyleType.Style_Static, 3, "none")
        Line.UpdateLineValue(MultiStyleLine.StyleType.Style_Scrolling, 0, "xy")
        ' Traced: "a " + " # " + "B" + "xy" padded to 4 + "toolong" cut to 3; static index 3 does
        ' not exist, so "none" is ignored.
        Assert.Equal("a  # Bxy  too", Shown(Line))
        Line.SetFlash()
        ' The hidden flashing region keeps its 3 columns, as its width is counted before its cells
        ' are cleared.
        Assert.Equal("a    Bxy  too", Shown(Line))
        Line.SetBytes(Nothing)
        Assert.Null(Line.GetBytes)
        Line.SourceStyle = ""
        Line.DisplayStyle()
        Assert.Null(Line.GetBytes)
    End Sub

    <Fact>
    Public Sub ScrollRunsThroughTextThenStartsAgain()
        Dim Line As MultiStyleLine = Styled("[2*3]abcd[2]ef")
        Dim Seen As New List(Of String)
        For intCount As Integer = 0 To 4
            Seen.Add(Shown(Line))
            Line.UpdateScrollIndex()
        Next
        ' The 4-cell text scrolls in its 3 columns: indexes 0 to 3, then (3 + 1) Mod 4 = 0 brings
        ' back "abc"; "ef" has no width and never moves.
        Assert.Equal({"abcef", "bcdef", "cd ef", "d  ef", "abcef"}, Seen)
    End Sub
End Class
