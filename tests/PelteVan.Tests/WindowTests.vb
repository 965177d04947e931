''' <summary>
''' ElriVio's window, driven as a user drives it, with the display stand-in on its port.
''' </summary>
Public Class WindowTests

    ''' <summary>
    ''' Looks the name up directly in Window.Controls, unlike the Item lookups the tests use
    ''' elsewhere.
    ''' </summary>
    Private Function Control(ByVal Name As String) As Control
        Return Window.Controls(Name)
    End Function

    ''' <summary>
    ''' Puts COM&lt;Port&gt; in the port list, as Windows would list it, and clicks CONNECT; then
    ''' gives the driver a second to carry out the window's START and CLEAR, as a user would wait.
    ''' </summary>
    Private Sub Connect(ByVal Port As Integer)
        ElriVioWindow.Start()
        OnWindow(Function()
                     Dim Ports As ComboBox = Control("cmbPorts")
                     ' Items.Add returns the index where the entry landed, so this selects the new
                     ' COM entry wherever the list places it.
                     Ports.SelectedIndex = Ports.Items.Add("COM" & Port)
                     Return True
                 End Function)
        Click("btnConnect")
        Thread.Sleep(1000)
    End Sub

    Private Function Status() As String
        Return OnWindow(Function() Item("lblStatus").Text)
    End Function

    <Fact>
    Public Sub WindowOpensWithPortsDefaultsAndListener()
        ElriVioWindow.Start()
        Dim Ports() As String = SerialPort.GetPortNames
        ' Compares only the first Ports.Length entries, so the assertion needs the window to list
        ' the system's ports first and in GetPortNames order.
        Dim Listed As Object() = OnWindow(Function() CType(Control("cmbPorts"), ComboBox).Items.Cast(Of Object).Take(Ports.Length).ToArray)
        ' The order here is baud, parity, stop bits, data bits, so "19200 None 1 8" reads as stop
        ' bits 1 and data bits 8.
        Dim Defaults As String = OnWindow(Function() String.Join(" ", {"cmbBaudRate", "cmbParity", "cmbStopBits", "cmbDataBits"}.Select(Function(Name) Control(Name).Text)))

        Assert.Equal(Ports, Listed)
        Assert.Equal("19200 None 1 8", Defaults)
        ' Opening and disposing a DriverConnection without sending anything checks only that the
        ' driver accepts a client.
        Using Client As New DriverConnection
        End Using
    End Sub

    <Fact>
    Public Sub ConnectSendsStartAndClear()
        Using Display As New StandIn(3)
            Connect(3)
            ' Find returning 0 means this byte sequence is the very first thing the display
            ' received.
            Assert.Equal(0, Display.Find({4, 1, 17, 0, 0, 32, 32, 32}))
            Assert.True(Display.Got(32, 1, 24), "wrap off after the clear")
            Assert.Contains("OK: Successfully connected to display on COM3:", Status)
            Assert.True(OnWindow(Function() Item("btnDisplay").Enabled))
            Click("btnConnect")
        End Using
    End Sub

    <Fact>
    Public Sub ConnectWithoutDisplayFails()
        ' Nothing listens on COM4, so the connect attempt is meant to fail.
        Connect(4)
        Assert.Contains("FAIL: Failed to connect to display on COM4:", Status)
        Click("btnConnect")
    End Sub

    <Fact>
    Public Sub DemoScrollsNamesAndShowsClock()
        Using Display As New StandIn(5)
            Connect(5)
            Click("btnDisplay")
            Assert.True(WaitFor(Function() Display.Line(0).StartsWith("Album: ") And Display.Line(1).StartsWith("Track: ")))
            Dim Album As String = Display.Line(0)
            Assert.True(WaitFor(Function() Display.Line(0) <> Album And Display.Line(0).StartsWith("Album: ")))
            ' For example "12:34:56  # 00:00:03" matches: a clock, two spaces, '#' or a space,
            ' then a time under ten seconds.
            Assert.True(WaitFor(Function() Text.RegularExpressions.Regex.IsMatch(Display.Line(3), "^\d\d:\d\d:\d\d  [# ] 00:00:0\d$")), Display.Line(3))
            Click("btnDisplay")
            Click("btnConnect")
        End Using
    End Sub

    <Fact>
    Public Sub StopDemoResetsAndStopsTimer()
        Using Display As New StandIn(6)
            Connect(6)
            Click("btnDisplay")
            Assert.True(WaitFor(Function() Display.Line(0).StartsWith("Album: ")))
            Click("btnDisplay")
            ' The half-second pause lets writes already under way arrive before the count is
            ' taken, so that only later writes can change it.
            Thread.Sleep(500)
            Dim Count As Integer = Display.Received.Count
            Thread.Sleep(1000)
            Assert.Equal(Count, Display.Received.Count)
            Assert.Equal("START Demo", OnWindow(Function() Item("btnDisplay").Text))
            Click("btnConnect")
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectClosesDisplayAndDropsClient()
        Using Display As New StandIn(7)
            Connect(7)
            Click("btnConnect")
            Using Client As New DriverConnection
                ' A fresh client can open COM7 only if the window's disconnect released the port.
                Client.Send("START /port 7 /baud 19200 /parity 0 /databits 8 /stopbits 1")
                Client.Expect("OK: Successfully connected to display on COM7:")
            End Using
            Assert.False(OnWindow(Function() Item("btnDisplay").Enabled))
        End Using
    End Sub
End Class
