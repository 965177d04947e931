Imports System.Timers

''' <summary>
''' Moves ScrollText one character to the left across its whole line every ScrollDelay milliseconds,
''' starting again once the text has run out.
''' </summary>
Public Class TextScroller

    Private _scrollText As String = String.Empty
    Private _destinationLine As Integer = -1
    Private _scrollIndex As Integer = 0

    Private WithEvents _scrollTimer As Timers.Timer

    Private _sourceDisplay As CrystalFontz634 = Nothing

    ''' <summary>
    ''' Interval in milliseconds. It is read only when Start runs.
    ''' </summary>
    Public ScrollDelay As Integer

    Public Property ScrollText() As String
        Get
            Return _scrollText
        End Get
        Set(ByVal value As String)
            _scrollText = value
            _scrollIndex = 0
        End Set
    End Property

    Public Property DestinationLine() As Integer
        Get
            Return _destinationLine
        End Get
        Set(ByVal value As Integer)
            _destinationLine = value
        End Set
    End Property

    Public Property SourceDisplay() As CrystalFontz634
        Get
            Return _sourceDisplay
        End Get
        Set(ByVal value As CrystalFontz634)
            _sourceDisplay = value
        End Set
    End Property

    ''' <summary>
    ''' As Flasher.Start: any old timer is stopped first, and without a positive delay and a display
    ''' nothing scrolls.
    ''' </summary>
    Public Sub Start()
        StopScroll()

        If ScrollDelay > 0 And _sourceDisplay IsNot Nothing Then
            _scrollTimer = New Timers.Timer(ScrollDelay)
            _scrollTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Returns the next Width characters of ScrollText, padded with blanks, and moves the text on by
    ''' one character.
    ''' </summary>
    Friend Function NextScrollWindow(ByVal Width As Integer) As String
        Dim Window As String = Mid(_scrollText, _scrollIndex + 1, Width).PadRight(Width)

        If _scrollText.Length > 0 Then
            _scrollIndex = (_scrollIndex + 1) Mod _scrollText.Length
        End If
        Return Window
    End Function 'NextScrollWindow

    Private Sub _scrollTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _scrollTimer.Elapsed
        ' Stopped during the serial write so that ticks never overlap. The sender is used, as Start
        ' or StopScroll may have replaced or cleared the field meanwhile.
        sender.Stop()
        _sourceDisplay.SendText(_destinationLine, 0, NextScrollWindow(20))
        If sender Is _scrollTimer Then sender.Start()
    End Sub

    Public Sub StopScroll()
        If Not _scrollTimer Is Nothing Then
            _scrollTimer.Stop()
            _scrollTimer = Nothing
        End If
    End Sub

End Class 'TextScroller
