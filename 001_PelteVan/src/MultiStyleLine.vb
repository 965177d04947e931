Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' One display line built from a style: a run of regions, each opened by [T] or [T*W] with its text
''' running to the next "[". T is 0 for static, 1 for flashing and 2 for scrolling text; W is the
''' region's width in columns. Example: "[0]Album: [2*13]" is the static "Album: " and a scrolling
''' region 13 columns wide.
''' </summary>
Public Class MultiStyleLine

    ''' <summary>
    ''' The values of the types are the T of a style's regions.
    ''' </summary>
    Public Enum StyleType As Integer
        Style_None = -1
        Style_Static = 0
        Style_Flashing = 1
        Style_Scrolling = 2
    End Enum

    Private Class StyleRegion
        Public Type As StyleType
        ''' <summary>
        ''' -1 when the style gives no width: the region is then as wide as its text.
        ''' </summary>
        Public Width As Integer = -1
        Public Text As String
        Public ScrollIndex As Integer = 0
    End Class

    ' Common's text helpers use none of its lists, so this instance serves only them.
    Private Shared _textHelpers As New Common

    Private _regions As New List(Of StyleRegion)
    ''' <summary>
    ''' Starts False, so the flashing regions show their text until the first SetFlash.
    ''' </summary>
    Private _flashHidden As Boolean = False
    Private _bytes As Byte() = Nothing

    Public DisplayLine As Integer = -1
    Public SourceDisplay As CrystalFontz634 = Nothing

    ''' <summary>
    ''' Setting the style replaces all regions with those it names, each holding the style's text.
    ''' </summary>
    Public WriteOnly Property SourceStyle() As String
        Set(ByVal value As String)
            _regions.Clear()
            For Each RegionMatch As Match In Regex.Matches(value, "\[(\d+)(?:\*(\d+))?\]([^\[]*)")
                Dim NewRegion As New StyleRegion
                NewRegion.Type = CType(CInt(RegionMatch.Groups(1).Value), StyleType)
                If RegionMatch.Groups(2).Success Then NewRegion.Width = CInt(RegionMatch.Groups(2).Value)
                NewRegion.Text = RegionMatch.Groups(3).Value
                _regions.Add(NewRegion)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Sets the text of the Index-th region of the given type, counted from 0. Nothing changes when
    ''' the line has no such region.
    ''' </summary>
    Public Sub UpdateLineValue(ByVal Type As StyleType, ByVal Index As Integer, ByVal Value As String)
        Dim Found As List(Of StyleRegion) = _regions.FindAll(Function(r) r.Type = Type)
        If Index >= 0 And Index < Found.Count Then
            Found(Index).Text = Value
        End If
    End Sub 'UpdateLineValue

    ''' <summary>
    ''' Moves each scrolling region whose text is wider than the region on by one character, back
    ''' to the start once the text has run through.
    ''' </summary>
    Public Sub UpdateScrollIndex()
        For Each NextRegion As StyleRegion In _regions.FindAll(Function(r) r.Type = StyleType.Style_Scrolling)
            Dim CellCount As Integer = GetCells(NextRegion.Text).Count
            If NextRegion.Width > -1 And CellCount > NextRegion.Width Then
                NextRegion.ScrollIndex = (NextRegion.ScrollIndex + 1) Mod CellCount
            End If
        Next
    End Sub 'UpdateScrollIndex

    ''' <summary>
    ''' Switches the flashing regions between their text and blanks of the same width.
    ''' </summary>
    Public Sub SetFlash()
        _flashHidden = Not _flashHidden
    End Sub 'SetFlash

    ''' <summary>
    ''' Composes the bytes that write the whole line from column 0, for GetBytes. A line without
    ''' regions leaves them as they are.
    ''' </summary>
    Public Sub DisplayStyle()
        If _regions.Count = 0 Then Return

        Dim LineBytes As New List(Of Byte)(SourceDisplay.GetCursorPositionBytes(DisplayLine, 0))
        For Each NextRegion As StyleRegion In _regions
            Dim Cells As List(Of Byte()) = GetCells(NextRegion.Text)
            Dim Width As Integer = IIf(NextRegion.Width > -1, NextRegion.Width, Cells.Count)
            Dim FirstCell As Integer = 0

            If NextRegion.Type = StyleType.Style_Scrolling Then
                FirstCell = NextRegion.ScrollIndex
            ElseIf NextRegion.Type = StyleType.Style_Flashing And _flashHidden Then
                Cells.Clear()
            End If

            For intCount As Integer = FirstCell To FirstCell + Width - 1
                If intCount < Cells.Count Then
                    LineBytes.AddRange(Cells(intCount))
                Else
                    LineBytes.Add(AscW(" "c))
                End If
            Next
        Next
        _bytes = LineBytes.ToArray
    End Sub 'DisplayStyle

    Public Function GetBytes() As Byte()
        Return _bytes
    End Function 'GetBytes

    Public Sub SetBytes(ByVal Bytes As Byte())
        _bytes = Bytes
    End Sub 'SetBytes

    ''' <summary>
    ''' Splits a text into the bytes of each column it fills, after {date} and {time} are expanded:
    ''' a plain character is its ASCII byte, a {NN} character code its DirectData bytes.
    ''' </summary>
    Private Function GetCells(ByVal SourceText As String) As List(Of Byte())
        Dim Cells As New List(Of Byte())
        Dim RemainingText As String = _textHelpers.GetKeyText(SourceText)
        Dim PlainText As String = RemainingText

        For Each SpecialChar As String In _textHelpers.GetSpecialChars(RemainingText, PlainText)
            Dim Token As String = "{" & SpecialChar & "}"
            Dim TokenPosition As Integer = RemainingText.IndexOf(Token)
            AddTextCells(Cells, RemainingText.Substring(0, TokenPosition))
            Cells.Add(SourceDisplay.GetCGROMBytes(CInt(SpecialChar)))
            RemainingText = RemainingText.Substring(TokenPosition + Token.Length)
        Next
        AddTextCells(Cells, RemainingText)
        Return Cells
    End Function 'GetCells

    Private Sub AddTextCells(ByVal Cells As List(Of Byte()), ByVal Text As String)
        For Each TextByte As Byte In Encoding.ASCII.GetBytes(Text)
            Cells.Add(New Byte() {TextByte})
        Next
    End Sub 'AddTextCells

End Class 'MultiStyleLine
