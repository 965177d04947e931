''' <summary>
''' Flashes FlashingText at its line and column as Flasher does, and moves ScrollText on by one
''' character in the columns after it, both every FlashDelay milliseconds.
''' </summary>
Public Class FlashScroller
    Inherits Flasher

    Private _scroller As New TextScroller

    Public Property ScrollText() As String
        Get
            Return _scroller.ScrollText
        End Get
        Set(ByVal value As String)
            _scroller.ScrollText = value
        End Set
    End Property

    ''' <summary>
    ''' Flasher's one timer writes both parts, so the two never write to the port at the same time.
    ''' The off phase blanks only the flashing text, so the scrolling part stays in view.
    ''' </summary>
    Protected Overrides Sub WriteFlash(ByVal FlashOn As Boolean)
        Dim ShownText As String = IIf(FlashOn, FlashingText, Space(FlashingText.Length))
        Dim ScrollWidth As Integer = Math.Max(0, 20 - DestinationColumn - FlashingText.Length)
        SourceDisplay.SendText(DestinationLine, DestinationColumn, ShownText & _scroller.NextScrollWindow(ScrollWidth))
    End Sub

End Class 'FlashScroller
