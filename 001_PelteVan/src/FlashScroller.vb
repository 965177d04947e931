Imports System.Timers

''' <summary>
''' Flashes FlashingText at its line and column as Flasher does, and moves ScrollText on by one
''' character in the columns after it, both every FlashDelay milliseconds.
''' </summary>
Public Class FlashScroller
    Inherits Flasher

    ''' <summary>
    ''' Starts False, so the first tick shows the text.
    ''' </summary>
    Private _FlashOn As Boolean
    Private _scroller As New TextScroller

    Private WithEvents _flashTimer As Timers.Timer

    Public Property ScrollText() As String
        Get
            Return _scroller.ScrollText
        End Get
        Set(ByVal value As String)
            _scroller.ScrollText = value
        End Set
    End Property

    ''' <summary>
    ''' One timer writes both parts, so the two never write to the port at the same time.
    ''' </summary>
    Public Shadows Sub Start()
        StopFlashing()

        If FlashDelay > 0 And SourceDisplay IsNot Nothing Then
            _flashTimer = New Timers.Timer(FlashDelay)
            _flashTimer.Start()
        End If
    End Sub

    Private Sub _flashTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _flashTimer.Elapsed
        sender.Stop()
        _FlashOn = Not _FlashOn

        ' The off phase blanks only the flashing text, so the scrolling part stays in view.
        Dim ShownText As String = IIf(_FlashOn, FlashingText, Space(FlashingText.Length))
        Dim ScrollWidth As Integer = Math.Max(0, 20 - DestinationColumn - FlashingText.Length)
        SourceDisplay.SendText(DestinationLine, DestinationColumn, ShownText & _scroller.NextScrollWindow(ScrollWidth))

        If sender Is _flashTimer Then sender.Start()
    End Sub

    Public Shadows Sub StopFlashing()
        If Not _flashTimer Is Nothing Then
            _flashTimer.Stop()
            _flashTimer = Nothing
        End If
    End Sub

End Class 'FlashScroller
