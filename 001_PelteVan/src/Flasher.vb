Imports System.Timers

''' <summary>
''' Alternates a line position between FlashingText and 20 spaces every FlashDelay milliseconds.
''' </summary>
Public Class Flasher

    Private _bufferedString As String = String.Empty
    Private _destinationLine As Integer = -1
    Private _destinationColumn As Integer = -1
    ''' <summary>
    ''' Starts False, so the first tick shows the text.
    ''' </summary>
    Private _FlashOn As Boolean

    Private WithEvents _flashTimer As Timers.Timer

    Private _sourceDisplay As CrystalFontz634 = Nothing

    ''' <summary>
    ''' Interval in milliseconds. It is read only when Start runs.
    ''' </summary>
    Public FlashDelay As Integer

    Public Property FlashingText() As String
        Get
            Return _bufferedString
        End Get
        Set(ByVal value As String)
            _bufferedString = value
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

    Public Property DestinationColumn() As Integer
        Get
            Return _destinationColumn
        End Get
        Set(ByVal value As Integer)
            _destinationColumn = value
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


    Public Sub New()

    End Sub 'New

    Public Sub New(ByVal FlashingText As String, ByVal Line As Integer, ByVal Column As Integer, ByVal FlashDelay As Integer, ByVal SourceDisplay As CrystalFontz634)
        Me.FlashingText = FlashingText
        Me.FlashDelay = FlashDelay
        Me.DestinationLine = Line
        Me.DestinationColumn = Column
        Me.SourceDisplay = SourceDisplay
    End Sub 'New

    ''' <summary>
    ''' Any old timer is stopped first so two timers never write to the same spot. Without a
    ''' positive delay and a display, no timer is made and nothing flashes.
    ''' </summary>
    Public Sub Start()
        ' Starts the flash timer

        ' Clear out the timer if it's running
        If Not _flashTimer Is Nothing Then
            _flashTimer.Stop()
            _flashTimer = Nothing
        End If

        ' Rebuild and activate the timer
        If FlashDelay > 0 And _sourceDisplay IsNot Nothing Then
            ' Assigning to the WithEvents field hooks the Elapsed handler. Ticks arrive on pool
            ' threads.
            _flashTimer = New Timers.Timer(FlashDelay)
            _flashTimer.Start()
        End If
    End Sub

    Private Sub _flashTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _flashTimer.Elapsed
        ' Stopping during the serial write keeps ticks from overlapping. Restarting measures the
        ' next interval from after the write. The sender is used, as Start or StopFlashing may have
        ' replaced or cleared the field meanwhile.
        sender.Stop()
        _FlashOn = Not _FlashOn
        WriteFlash(_FlashOn)

        ' Restart the timer, unless it is no longer this flasher's
        If sender Is _flashTimer Then sender.Start()
    End Sub

    ''' <summary>
    ''' Writes one phase of the flash to the display.
    ''' </summary>
    Protected Overridable Sub WriteFlash(ByVal FlashOn As Boolean)
        If FlashOn Then
            _sourceDisplay.SendText(_destinationLine, _destinationColumn, _bufferedString)
        Else
            ' The off phase blanks 20 characters from the destination column, whatever the text
            ' length.
            _sourceDisplay.SendText(_destinationLine, _destinationColumn, Space(20))
        End If
    End Sub

    ''' <summary>
    ''' Only valid after Start created a timer; before that _flashTimer is Nothing.
    ''' </summary>
    Public Sub StopFlashing()
        _flashTimer.Stop()
        _flashTimer = Nothing
    End Sub

End Class
