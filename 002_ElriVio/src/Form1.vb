' Drives a character display through a local driver: on load the form starts the driver's
' listener, connects to it over TCP on localhost port 6456, and sends it ASCII command lines. The
' connect button sends a start command built from the chosen serial settings. The display button
' loads demo text and starts a 100 ms timer whose handler scrolls lines, flashes a line and
' refreshes an elapsed-time clock. The buttons and the timer share lcdClient, StartedDemo and
' DateWatcher, so the demo is started after connecting and stopped before the client is closed.
Imports System.Net.Sockets

Public Class Form1
    Private lcdClient As TcpClient
    Private commonstuff As New PelteVan.Common
    Private StartedDemo As Boolean = False
    Private StartTime As New Date
    ''' <summary>
    ''' No SynchronizingObject is set, so Elapsed runs on a thread-pool thread; that is why
    ''' CheckClientData uses Invoke.
    ''' </summary>
    Private WithEvents DateWatcher As Timers.Timer

    ''' <summary>
    ''' Counts from 1 to 5 and then wraps, so one scroll and clock cycle spans five ticks.
    ''' </summary>
    Private timerTicks As Integer = 0

    Private Delegate Sub SubInvoker()

    Private Sub DateWatcher_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles DateWatcher.Elapsed
        ' The timer auto-resets by default, so stopping it here keeps a slow handler from
        ' overlapping the next Elapsed.
        DateWatcher.Stop() 'You have to stop the timer so it can do it's stuff

        If StartedDemo Then
            timerTicks += 1
            ' Ticks runs from 0 to 4. Ticks 0 and 2 advance scrolling, tick 4 refreshes the clock,
            ' and ticks 1 and 3 only send update.
            Dim Ticks As Integer = timerTicks - 1
            Select Case Ticks
                Case 0, 2 'Lets start the thing so it making text fun
                    SendClientText(lcdClient, "scroll /line 0")
                    SendClientText(lcdClient, "scroll /line 1")
                Case 4 'We need to update the time using static text
                    SendClientText(lcdClient, "flash /line 3")
                    ' Example: after 3725 seconds the differences are 1 hour, 62 minutes and 3725
                    ' seconds, and each Mod 60 turns them into 01:02:05.
                    Dim currenttime As String = Format(DateDiff(DateInterval.Hour, StartTime, Now()) Mod 60I, "00") & ":" & Format(DateDiff(DateInterval.Minute, StartTime, Now()) Mod 60I, "00") & ":" & Format(DateDiff(DateInterval.Second, StartTime, Now()) Mod 60I, "00")
                    SendClientText(lcdClient, "content /line 3 /static 0 /value {time} ")
                    SendClientText(lcdClient, "content /line 3 /static 1 /value " & currenttime)
            End Select

            ' Sent on every tick so the driver redraws whatever the commands above changed.
            SendClientText(lcdClient, "update")

            If timerTicks = 5 Then
                timerTicks = 0
            End If

        End If
        ' Driver replies are polled once per tick.
        CheckClientData()

        DateWatcher.Start() ' Start the timer again
    End Sub

    ''' <summary>
    ''' Last resort to see if the client has Data
    ''' </summary>
    Private Sub CheckClientData()
        If lcdClient IsNot Nothing Then
            If Me.InvokeRequired Then
                ' This is called from the timer thread, so it runs itself again on the UI thread
                ' before it touches lblStatus.
                Me.Invoke(New SubInvoker(AddressOf CheckClientData))
            Else
                ' Available is a byte count, and any nonzero value counts as True. A read only
                ' happens when data is already waiting.
                If lcdClient.Available Then
                    lblStatus.Text = GetClientText(lcdClient)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends Text to the client
    ''' </summary>
    ''' <param name="Client"></param>
    ''' <param name="Text"></param>
    Public Sub SendClientText(ByVal Client As TcpClient, ByVal Text As String)
        ' Every command is one line ending in CRLF. Text that already ends in CRLF is sent
        ' unchanged.
        If Text.EndsWith(ControlChars.CrLf) = False Then Text &= ControlChars.CrLf

        ' Characters outside ASCII are encoded as question marks.
        Dim bytessend() As Byte = System.Text.Encoding.ASCII.GetBytes(Text)

        ' Client must be a connected TcpClient, or the write throws.
        Client.GetStream.Write(bytessend, 0, bytessend.Length)
    End Sub

    ''' <summary>
    ''' Gets text from a  client
    ''' </summary>
    ''' <param name="Client"></param>
    ''' <returns></returns>
    Public Function GetClientText(ByVal Client As TcpClient)
        ' A VB array declaration gives the upper bound, so this buffer holds Available bytes.
        Dim chunk(Client.Available - 1) As Byte
        ' Read may return fewer bytes than the buffer holds, so only Count bytes are decoded.
        Dim Count As Integer = Client.GetStream.Read(chunk, 0, chunk.Length)
        Return System.Text.Encoding.ASCII.GetString(chunk, 0, Count)
    End Function

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        cmbPorts.Items.Clear()
        For Each strPortName As String In IO.Ports.SerialPort.GetPortNames()
            cmbPorts.Items.Add(strPortName)
        Next

        ' Nothing is selected when the machine has no serial ports.
        If cmbPorts.Items.Count > 0 Then cmbPorts.SelectedIndex = 0

        cmbBaudRate.SelectedIndex = 0
        cmbParity.SelectedIndex = 0
        ' Stop bits default to the second entry and data bits to the last one.
        cmbStopBits.SelectedIndex = 1
        cmbDataBits.SelectedIndex = cmbDataBits.Items.Count - 1

        ' Try to start the Listener for the Driver
        Try
            ' If the listener fails to start, its message is shown and the form stays usable.
            commonstuff.StartListener()
        Catch ex As Exception
            lblStatus.Text = ex.Message
        End Try

    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click

        ' Tag holds the state: 0 means unconnected and 1 means connected.
        If btnConnect.Tag = 0 Then 'Connecting
            Me.Cursor = Cursors.WaitCursor
            btnConnect.Tag = 1
            btnDisplay.Enabled = True
            btnConnect.Text = btnConnect.Text.Replace("CONNECT", "DISCONNECT")

            Threading.Thread.Sleep(1000)

            lcdClient = New System.Net.Sockets.TcpClient

            ' The driver is connected and given the start command only when no demo timer exists.
            If DateWatcher Is Nothing Then 'Forgot to turn it off
                ' For example, COM3 becomes 3, so the driver receives only the port number.
                Dim Port As String = cmbPorts.SelectedItem.ToString.ToUpper.Replace("COM", "")
                Dim Baudrate As String = cmbBaudRate.SelectedItem.ToString

                Dim ParitySelectedIndex As Integer = cmbParity.SelectedIndex 'This is a hack so the combo box
                ' The driver gets the parity as the selected index, not as the item text.
                Dim Parity As String = ParitySelectedIndex.ToString ' Uses mixed case

                Dim StopBits As String = ""
                Dim DataBits As String

                DataBits = cmbDataBits.SelectedItem.ToString
                ' Index 2 is sent as 3 and index 3 as 2. Any other index sends the item text as it
                ' is.
                If cmbStopBits.SelectedIndex = 2 Then
                    StopBits = "3"
                ElseIf cmbStopBits.SelectedIndex = 3 Then
                    StopBits = "2"
                Else
                    StopBits = cmbStopBits.SelectedItem.ToString
                End If

                ' DTR and RTS are sent as 1 or 0.
                Dim DTROn As Integer = IIf(chkDTREnabled.Checked = True, 1, 0)
                Dim RTSOn As Integer = IIf(chkRTSEnabled.Checked = True, 1, 0)

                Try
                    lcdClient.Connect("localhost", 6456) 'The Server section
                Catch ex As Exception
                    ' No driver listens: say why and go back to the unconnected state.
                    lblStatus.Text = ex.Message
                    btnConnect.Tag = 0
                    btnDisplay.Enabled = False
                    btnConnect.Text = btnConnect.Text.Replace("DISCONNECT", "CONNECT")
                    lcdClient = Nothing
                    Me.Cursor = Cursors.Default
                    Return
                End Try

                If lcdClient.Connected Then
                    SendClientText(lcdClient, "start /port " & Port & " /baud " & Baudrate & " /parity " & Parity & " /stopbits " & StopBits & " /databits " & DataBits & " /dtrOn " & DTROn & " /rtsOn " & RTSOn)

                    Threading.Thread.Sleep(1000)
                    SendClientText(lcdClient, "clear")
                End If
            End If
            Me.Cursor = Cursors.Default
        Else 'Disconnecting
            Me.Cursor = Cursors.WaitCursor
            btnConnect.Tag = 0
            btnDisplay.Enabled = False
            ' The demo must stop first, because its stop path sends reset through lcdClient, which
            ' is closed just below.
            If StartedDemo = True Then btnDisplay_Click(Nothing, Nothing)

            btnConnect.Text = btnConnect.Text.Replace("DISCONNECT", "CONNECT")
            SendClientText(lcdClient, "disconnect") 'closing the client window will close the listener

            lcdClient.Close()
            lcdClient = Nothing
            Me.Cursor = Cursors.Default
        End If

        ' After a connect this picks up any reply already waiting. After a disconnect lcdClient is
        ' Nothing, so nothing happens.
        CheckClientData()
    End Sub


    Private Sub btnDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisplay.Click
        If btnDisplay.Tag = 0 Then 'Starting
            btnDisplay.Tag = 1

            StartTime = Now()
            SendClientText(lcdClient, "content /line 0 /style [0]Album: [2*13]")
            SendClientText(lcdClient, "content /line 1 /style [0]Track: [2*13]")

            SendClientText(lcdClient, "content /line 0 /scroll 0 /value The Prodigy: Experience....")
            SendClientText(lcdClient, "content /line 1 /scroll 0 /value Everybody in the Place (Let's Go!)")

            ' The timer fills static 0 and static 1 of this line on every fifth tick.
            SendClientText(lcdClient, "content /line 3 /style [0] {time}  [1] {16} [0]00:00 ")
            StartedDemo = True
            btnDisplay.Text = btnDisplay.Text.Replace("START", "STOP")

            ' With 100 ms ticks and the five-tick cycle, the clock refreshes every 500 ms.
            DateWatcher = New Timers.Timer(100)
            DateWatcher.Start()
        Else 'Stoping
            SendClientText(lcdClient, "reset")
            DateWatcher.Stop()
            ' Clearing DateWatcher lets a later connect send its start command again.
            DateWatcher = Nothing
            ' timerTicks is not reset here, so a restarted demo continues the five-tick cycle
            ' where it stopped.
            StartedDemo = False

            btnDisplay.Text = btnDisplay.Text.Replace("STOP", "START")
            btnDisplay.Tag = 0
        End If
    End Sub
End Class
