' Stand-in for a CrystalFontz 634 display, so the driver runs without the device: it reads what the
' driver writes to its serial port from the far end of a pseudo-terminal pair (stubs/display makes
' it), keeps the 4 x 20 screen that those bytes draw and prints it each time it is written.
Imports System.IO

''' <summary>
''' The screen, drawn by the commands the driver sends: cursor home 1, hide cursor 4, set cursor
''' position 17 column row, wrap on 23 and off 24, direct data 30 count bytes, and plain text at the
''' cursor. A command split over two reads is kept until its last byte comes.
''' </summary>
Public Class DisplayScreen
    Private _cells(3, 19) As Byte
    Private _line As Integer = 0
    Private _column As Integer = 0
    Private _wrap As Boolean = True
    Private _pending As New List(Of Byte)

    Public Sub New()
        For intLine As Integer = 0 To 3
            For intColumn As Integer = 0 To 19
                _cells(intLine, intColumn) = 32
            Next
        Next
    End Sub

    ''' <summary>
    ''' Applies the bytes and returns True when any of them drew on the screen.
    ''' </summary>
    Public Function Feed(ByVal Bytes() As Byte, ByVal Count As Integer) As Boolean
        Dim Drawn As Boolean = False
        _pending.AddRange(Bytes.Take(Count))

        Do While _pending.Count > 0
            Dim Used As Integer = 1
            Select Case _pending(0)
                Case 1
                    _line = 0
                    _column = 0
                Case 4
                Case 17
                    If _pending.Count < 3 Then Exit Do
                    _column = _pending(1)
                    _line = _pending(2)
                    Used = 3
                Case 23, 24
                    _wrap = (_pending(0) = 23)
                Case 30
                    If _pending.Count < 2 OrElse _pending.Count < 2 + _pending(1) Then Exit Do
                    Used = 2 + _pending(1)
                    For intCount As Integer = 2 To Used - 1
                        Draw(_pending(intCount))
                    Next
                    Drawn = True
                Case Is >= 32
                    Draw(_pending(0))
                    Drawn = True
            End Select
            _pending.RemoveRange(0, Used)
        Loop
        Return Drawn
    End Function

    ''' <summary>
    ''' Writes one character code at the cursor. Past the last column the code goes to the next
    ''' line's start with wrap on, and is lost with wrap off.
    ''' </summary>
    Private Sub Draw(ByVal Code As Byte)
        If _column > 19 And _wrap Then
            _line = (_line + 1) Mod 4
            _column = 0
        End If
        If _column <= 19 And _line <= 3 Then _cells(_line, _column) = Code
        _column += 1
    End Sub

    ''' <summary>
    ''' One display line; a character code that does not print shows as "#".
    ''' </summary>
    Public Function GetLine(ByVal Line As Integer) As String
        Dim Text As String = ""
        For intColumn As Integer = 0 To 19
            Dim Code As Byte = _cells(Line, intColumn)
            Text &= IIf(Code >= 32 And Code < 127, ChrW(Code), "#")
        Next
        Return Text
    End Function

    Public Overrides Function ToString() As String
        Dim Border As String = "+" & New String("-"c, 20) & "+"
        Dim Text As String = Border & vbLf
        For intLine As Integer = 0 To 3
            Text &= "|" & GetLine(intLine) & "|" & vbLf
        Next
        Return Text & Border
    End Function
End Class

Module DisplayStandIn
    ''' <summary>
    ''' The argument is the far end of the pseudo-terminal pair.
    ''' </summary>
    Sub Main(ByVal Args() As String)
        Dim Screen As New DisplayScreen
        Dim Buffer(255) As Byte
        Dim Count As Integer

        Using FarEnd As New FileStream(Args(0), FileMode.Open, FileAccess.Read)
            Do
                Count = FarEnd.Read(Buffer, 0, Buffer.Length)
                If Screen.Feed(Buffer, Count) Then Console.WriteLine(Screen.ToString)
            Loop While Count > 0
        End Using
    End Sub
End Module
