' Drives a character LCD of four lines of 20 characters, as ClearScreen assumes, by writing
' command bytes to a serial port. Each operation builds a CrystalFontzPacket (command byte,
' optional parameters, optional data), and SendPacket flattens it and writes it. The Get...Bytes
' helpers return the same kinds of sequences so callers can batch them through DirectWrite. The
' constructor only stores the line settings; Connect must run after Port is set, because it builds
' the port name from it. The class also owns per-line scroller, flasher, flash-scroller and
' multi-style objects, which Reset rebuilds.
Imports System.IO.Ports
Imports System.Text

Public Class CrystalFontz634
    ''' <summary>
    ''' Serial port number; Connect turns 3 into "COM3". Common matches a client's DisplayPort
    ''' against this value.
    ''' </summary>
    Private _Port As Integer      'Port designation on the physical device
    Private _BaudRate As Integer
    Private _Parity As Parity
    Private _DataBits As Integer
    Private _stopBits As StopBits
    Private _DTREnabled As Boolean = False
    Private _RTSEnabled As Boolean = False

    ''' <summary>
    ''' Replaced on every Connect. Until then it is a SerialPort that was never opened, so
    ''' SendPacket or DirectWrite calls made before Connect fail.
    ''' </summary>
    Private _comPort As New SerialPort

    ' Object containers 
    Friend MultiStyles As New List(Of MultiStyleLine)
    Friend Scrollers As New List(Of TextScroller)
    Friend Flashers As New List(Of Flasher)
    Friend FlashScrollers As New List(Of FlashScroller)

    ''' <summary>
    ''' Each value is the byte written as the first byte of a packet; 16 and 29 are not defined.
    ''' </summary>
    Public Enum ControlCommands As Integer
        CursorHome = 1
        HideDisplay = 2
        RestoreDisplay = 3
        HideCursor = 4
        ShowUnderlineCursor = 5
        ShowBlockCursor = 6
        ShowInvertingBlockCursor = 7
        Backspace = 8
        BootScreenOperation = 9
        LineFeed = 10
        DeleteInPlace = 11
        FormFeed = 12
        CarriageReturn = 13
        BackLightControl = 14
        ContrastControl = 15
        SetCursorPosition = 17
        HorizontalBar = 18
        ScrollOn = 19
        ScrollOff = 20
        SetScrollingMarqueeCharacter = 21
        EnableScrollingMarquee = 22
        WrapOn = 23
        WrapOff = 24
        SetCustomBootCharacter = 25
        Reboot = 26
        EscapePrefix = 27
        LargeBlockNumber = 28
        DirectData = 30
        ShowLCDInfo = 31
    End Enum

    Public Property Port() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal value As Integer)
            _Port = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the serial settings. Nothing is opened until Connect, and Port keeps its default
    ''' of 0 until it is set.
    ''' </summary>
    Public Sub New(ByVal BaudRate As Integer, ByVal Parity As Parity, ByVal DataBits As Integer, ByVal StopBits As StopBits, ByVal DTREnabled As Boolean, ByVal RTSEnabled As Boolean)
        _BaudRate = BaudRate
        _Parity = Parity
        _DataBits = DataBits
        _stopBits = StopBits
        _DTREnabled = DTREnabled
        _RTSEnabled = RTSEnabled

        ' Initialize the containers
        Reset()
    End Sub 'New

    ''' <summary>
    ''' Returns False if opening the port or any of the setup writes throws; the exception itself is
    ''' discarded and the port closed again. The cursor is hidden and the screen cleared before wrap
    ''' is turned off.
    ''' </summary>
    Public Function Connect() As Boolean
        Dim ReturnedResult As Boolean = False

        ' Releases any port opened by an earlier Connect before the field is replaced; closing a
        ' port that was never opened does nothing.
        _comPort.Close()
        ' Example: Port 4 at 19200 baud opens "COM4" at 19200 with the stored parity, data bits
        ' and stop bits.
        _comPort = New SerialPort("COM" & _Port, _BaudRate, _Parity, _DataBits, _stopBits)

        _comPort.DtrEnable = _DTREnabled
        _comPort.RtsEnable = _RTSEnabled

        ' The setup writes sit inside this Try because HideCursor, SendCursorHome and
        ' SetWrapEnabled let write exceptions propagate.
        Try
            ' Open the COM port
            _comPort.Open()

            ' Hide the cursor
            HideCursor()

            ' Clear the screen, toggles the HOME cursor
            ClearScreen()
            SetWrapEnabled(False)
            ReturnedResult = True
        Catch ex As Exception
            _comPort.Close()
        End Try
        Return ReturnedResult
    End Function 'Connect

    Public Sub SendCursorHome()
        Dim pkt As New CrystalFontzPacket
        pkt.DataCommand = ControlCommands.CursorHome '1
        SendPacket(pkt)
    End Sub 'SendCursorHome

    Public Sub SetWrapEnabled(ByVal Enabled As Boolean)
        Dim pkt As New CrystalFontzPacket
        ' IIf picks 23 for on or 24 for off; its Object result is converted back to the Byte
        ' command.
        pkt.DataCommand = IIf(Enabled, ControlCommands.WrapOn, ControlCommands.WrapOff)
        SendPacket(pkt)
    End Sub 'SetWrapEnabled

    ' WARNING: Writes blank spaces to device!
    Public Sub ClearScreen()

        ' Home Cursor
        SendCursorHome()

        ' Send 20 spaces to each of the four lines
        For intCount As Integer = 0 To 3
            ' Each call writes 17, 0, the line number and then 20 space bytes, 23 bytes in all.
            ' SendText catches its own failures, so one failed line does not stop the loop.
            SendText(intCount, 0, Space(20))
        Next

        ' Home Cursor
        SendCursorHome()
    End Sub

    ''' <summary>
    ''' Overwrites one line from column 0 with 20 spaces; returns False if the write fails.
    ''' </summary>
    Public Function ClearLine(ByVal LineIndex As Integer) As Boolean
        Return SendText(LineIndex, 0, Space(20))
    End Function 'ClearLine

    Public Sub HideCursor()
        Dim pkt As New CrystalFontzPacket
        pkt.DataCommand = ControlCommands.HideCursor

        SendPacket(pkt)
    End Sub 'HideCursor

    ''' <summary>
    ''' Writes command 30, a parameter byte 1, then the ASCII bytes of Character, so non-ASCII
    ''' characters go out as '?'. A failed write returns False.
    ''' </summary>
    Public Function DirectWriteSpecialChar(ByVal Character As String) As Boolean
        Dim ReturnValue As Boolean
        Dim pkt As New CrystalFontzPacket

        ReturnValue = True
        pkt.DataCommand = ControlCommands.DirectData
        pkt.DataCommandParams = New Byte() {1}
        pkt.Data = Encoding.ASCII.GetBytes(Character)

        Try
            SendPacket(pkt)
        Catch ex As Exception
            ReturnValue = False
        End Try

        Return ReturnValue
    End Function 'DirectWriteSpecialChar

    ''' <summary>
    ''' Builds the bytes DirectWriteSpecialChar would write, without writing them, so several
    ''' sequences can be joined into one DirectWrite. Example: "A" gives 30, 1, 65. Returns Nothing
    ''' if building fails.
    ''' </summary>
    Public Function GetSpecialCharBytes(ByVal Character As String) As Byte()
        Dim pkt As New CrystalFontzPacket
        Dim ReturnBytes As Byte()

        pkt.DataCommand = ControlCommands.DirectData
        pkt.DataCommandParams = New Byte() {1}
        pkt.Data = Encoding.ASCII.GetBytes(Character)

        Try
            ReturnBytes = pkt.GetBytes
        Catch ex As Exception
            ReturnBytes = Nothing
        End Try

        Return ReturnBytes
    End Function 'GetSpecialCharBytes

    ''' <summary>
    ''' Positions the cursor and then writes the character as two separate serial writes, reusing
    ''' one packet; the second send overwrites the command and parameters. With no return type
    ''' declared, it returns its Boolean as Object.
    ''' </summary>
    Public Function SendSpecialChar(ByVal Character As String, ByVal Line As Integer, ByVal Column As Integer)
        Dim pkt As New CrystalFontzPacket
        Dim ReturnSuccess As Boolean = True

        ' Set cursor position and send the character
        ' Set destination X/Y
        pkt.DataCommand = ControlCommands.SetCursorPosition
        ' CByte runs before the Try, so a Line or Column outside 0–255 throws OverflowException to
        ' the caller instead of returning False.
        pkt.DataCommandParams = New Byte() {CByte(Column), CByte(Line)}

        Try
            SendPacket(pkt)
            pkt.DataCommand = ControlCommands.DirectData
            pkt.DataCommandParams = New Byte() {1}
            pkt.Data = Encoding.ASCII.GetBytes(Character)

            ' Send packet
            SendPacket(pkt)
        Catch ex As Exception
            ReturnSuccess = False
        End Try

        Return ReturnSuccess
    End Function

    ''' <summary>
    ''' Returns 17, column, line: the same bytes that SetCursorPosition sends. Column comes before
    ''' Line in the output, although Line is the first parameter.
    ''' </summary>
    Public Function GetCursorPositionBytes(ByVal Line As Integer, ByVal Column As Integer) As Byte()
        Dim ReturnBytes(2) As Byte

        ReturnBytes(0) = CByte(ControlCommands.SetCursorPosition)
        ReturnBytes(1) = CByte(Column)
        ReturnBytes(2) = CByte(Line)

        Return ReturnBytes
    End Function

    ''' <summary>
    ''' Sends only the position, with no data; returns its Boolean as Object.
    ''' </summary>
    Public Function SetCursorPosition(ByVal Line As Integer, ByVal Column As Integer)
        Dim pkt As New CrystalFontzPacket
        Dim ReturnSuccess As Boolean = True

        ' Init packet
        pkt.DataCommand = ControlCommands.SetCursorPosition

        ' Set destination X/Y
        pkt.DataCommandParams = New Byte() {CByte(Column), CByte(Line)}

        ' Send packet
        Try
            SendPacket(pkt)
        Catch ex As Exception
            ReturnSuccess = False
        End Try

        Return ReturnSuccess
    End Function 'SetCursorPosition

    ''' <summary>
    ''' Position and text go out in one packet. Example: SendText(1, 5, "Hi") writes 17, 5, 1, 72,
    ''' 105. The text is not cut to the line width.
    ''' </summary>
    Public Function SendText(ByVal Line As Integer, ByVal Column As Integer, ByVal Text As String) As Boolean
        Dim pkt As New CrystalFontzPacket

        Dim ReturnSuccess As Boolean = True

        ' Init packet
        pkt.DataCommand = ControlCommands.SetCursorPosition

        ' Set destination X/Y
        pkt.DataCommandParams = New Byte() {CByte(Column), CByte(Line)}

        ' Set the text to send
        pkt.Data = System.Text.Encoding.ASCII.GetBytes(Text)

        ' Send packet
        Try
            SendPacket(pkt)
        Catch ex As Exception
            ReturnSuccess = False
        End Try

        Return ReturnSuccess
    End Function 'SendText

    ''' <summary>
    ''' Flattens the packet as command byte, then parameters, then data, the same order as
    ''' CrystalFontzPacket.GetBytes, and writes it in a single call. Write exceptions reach the
    ''' caller. Example: 2 parameters and 3 data bytes give a 6-byte buffer.
    ''' </summary>
    Private Sub SendPacket(ByVal PacketToSend As CrystalFontzPacket)
        ' Send the packet
        Dim intBuff As Integer
        ' Starts at 1 to count the command byte; a Nothing parameter or data array adds nothing.
        Dim intPacketLength As Integer = 1

        If PacketToSend.DataCommandParams IsNot Nothing Then
            intPacketLength = intPacketLength + PacketToSend.DataCommandParams.Length
        End If

        If PacketToSend.Data IsNot Nothing Then
            intPacketLength = intPacketLength + PacketToSend.Data.Length
        End If

        Dim bytToSend(intPacketLength - 1) As Byte

        ' Next free index in bytToSend; index 0 holds the command byte.
        intBuff = 1

        ' Assign data
        bytToSend(0) = PacketToSend.DataCommand

        If PacketToSend.DataCommandParams IsNot Nothing Then
            ' Assign params (if any)
            For intCount As Integer = 0 To PacketToSend.DataCommandParams.Length - 1
                bytToSend(intBuff) = PacketToSend.DataCommandParams(intCount)
                intBuff += 1
            Next
        End If

        If PacketToSend.Data IsNot Nothing Then
            ' Assign additional strings (if any)
            For intCount As Integer = 0 To PacketToSend.Data.Length - 1
                bytToSend(intBuff) = PacketToSend.Data(intCount)
                intBuff += 1
            Next
        End If

        _comPort.Write(bytToSend, 0, bytToSend.Length)

    End Sub

    ''' <summary>
    ''' Writes raw byte sequences in one call; returns False when the write fails.
    ''' </summary>
    Public Function DirectWrite(ByVal Bytes() As Byte) As Boolean
        Dim ReturnValue As Boolean = True
        ' Bytes.Length is read inside the Try, so passing Nothing also returns False.
        Try
            _comPort.Write(Bytes, 0, Bytes.Length)
        Catch ex As Exception
            ReturnValue = False
        End Try
        Return ReturnValue
    End Function 'DirectWrite

    Public Sub Close()
        ' Closes the COM port
        _comPort.Close()
    End Sub 'Close

    ''' <summary>
    ''' Returns 30, 1 and the given character code. CByte throws OverflowException for codes outside
    ''' 0–255, and this method does not catch it.
    ''' </summary>
    Public Function GetCGROMBytes(ByVal sourceCharacter As Integer) As Byte()
        Dim ReturnBytes(2) As Byte

        ReturnBytes(0) = ControlCommands.DirectData
        ReturnBytes(1) = 1
        ReturnBytes(2) = CByte(sourceCharacter)

        Return ReturnBytes
    End Function 'GetCGROMBytes

    ''' <summary>
    ''' Empties each container and refills it with four new objects, one for each display line index
    ''' 0–3. The constructor calls this, so after construction each list holds four entries.
    ''' </summary>
    Public Sub Reset()
        ' Initialize the containers
        DestroyInstances(Scrollers)
        DestroyInstances(Flashers)
        DestroyInstances(FlashScrollers)
        DestroyInstances(MultiStyles)

        For intCount As Integer = 0 To 3
            Scrollers.Add(New TextScroller)
            Flashers.Add(New Flasher)
            FlashScrollers.Add(New FlashScroller)
            MultiStyles.Add(New MultiStyleLine)
        Next
    End Sub 'Reset

    ''' <summary>
    ''' Late-bound: it accepts any container that has Count, Item and Remove, so all four typed
    ''' lists go through the same code. Walking from the last index down keeps the remaining indexes
    ''' valid while items are removed.
    ''' </summary>
    Private Sub DestroyInstances(ByRef sourceObject As Object)
        ' Initialize the source object (container)
        For intCount As Integer = sourceObject.Count - 1 To 0 Step -1
            Dim MyObject = sourceObject.Item(intCount)
            sourceObject.Remove(MyObject)
            MyObject = Nothing
        Next
    End Sub 'DestroyInstances

End Class 'CrystalFontz634
