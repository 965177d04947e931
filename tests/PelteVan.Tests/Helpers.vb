Imports System.IO
Imports System.Net.Sockets
Imports DisplayStandIn

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The display stand-in on COM&lt;n&gt; in the test's folder, as stubs/display makes it: socat's
''' pseudo-terminal pair, with every byte from the far end kept and drawn on a DisplayScreen.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public ReadOnly Screen As New DisplayScreen
    Public ReadOnly Received As New List(Of Byte)
    Private _socat As Process

    Public Sub New(ByVal Port As Integer)
        Dim FarEnd As String = ".display" & Port
        ' A killed socat leaves its links behind, and an old one may point at another test's pty.
        File.Delete(FarEnd)
        File.Delete("COM" & Port)
        _socat = Process.Start("socat", "pty,raw,echo=0,link=COM" & Port & ",ignoreeof pty,raw,echo=0,link=" & FarEnd & ",ignoreeof")
        Assert.True(WaitFor(Function() File.Exists(FarEnd) And File.Exists("COM" & Port)), "socat made no pty pair")
        Dim Reader As New Thread(
            Sub()
                Dim Buffer(255) As Byte
                Dim Count As Integer
                Try
                    Using Stream As New FileStream(FarEnd, FileMode.Open, FileAccess.Read)
                        Do
                            Count = Stream.Read(Buffer, 0, Buffer.Length)
                            SyncLock Received
                                Received.AddRange(Buffer.Take(Count))
                                Screen.Feed(Buffer, Count)
                            End SyncLock
                        Loop While Count > 0
                    End Using
                Catch ex As IOException
                End Try
            End Sub)
        Reader.IsBackground = True
        Reader.Start()
    End Sub

    Public Function Line(ByVal Index As Integer) As String
        SyncLock Received
            Return Screen.GetLine(Index)
        End SyncLock
    End Function

    ''' <summary>
    ''' True once the far end has received the bytes, in one run.
    ''' </summary>
    Public Function Got(ByVal ParamArray Bytes() As Byte) As Boolean
        Return WaitFor(Function() Find(Bytes) > -1)
    End Function

    Public Function Find(ByVal Bytes() As Byte) As Integer
        SyncLock Received
            For intStart As Integer = 0 To Received.Count - Bytes.Length
                If Received.Skip(intStart).Take(Bytes.Length).SequenceEqual(Bytes) Then Return intStart
            Next
        End SyncLock
        Return -1
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _socat.Kill()
    End Sub
End Class

''' <summary>
''' A terminal client of the driver on localhost:6456, as a user's would be.
''' </summary>
Public Class DriverConnection
    Implements IDisposable

    Private _client As TcpClient
    Private _reader As StreamReader

    Public Sub New()
        ElriVioWindow.Start()
        _client = New TcpClient("localhost", 6456)
        _client.ReceiveTimeout = 5000
        _reader = New StreamReader(_client.GetStream)
        Expect("Waiting for commands")
    End Sub

    Public Sub Send(ByVal ParamArray Commands() As String)
        Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(String.Join(vbCrLf, Commands) & vbCrLf)
        _client.GetStream.Write(Bytes, 0, Bytes.Length)
    End Sub

    ''' <summary>
    ''' Reads lines until one holds Text and returns it; fails when the driver goes silent first.
    ''' </summary>
    Public Function Expect(ByVal Text As String) As String
        Dim Seen As String = ""
        Try
            Do
                Dim Line As String = _reader.ReadLine
                Assert.True(Line IsNot Nothing, "the driver closed the connection before '" & Text & "'")
                If Line.Contains(Text) Then Return Line
                Seen &= Line & vbLf
            Loop
        Catch ex As IOException
            Throw New Exception("no '" & Text & "' after:" & vbLf & Seen, ex)
        End Try
    End Function

    ''' <summary>
    ''' Sends START for the port with HELP behind it, and returns once HELP has been answered: the
    ''' driver gives the client its port only after START's reply (and, for a new display, a
    ''' second's wait for it).
    ''' </summary>
    Public Sub Start(ByVal Port As Integer, Optional ByVal Reply As String = "OK: Successfully connected to display on COM")
        Send("START /port " & Port & " /baud 19200 /parity 0 /databits 8 /stopbits 1", "HELP")
        Expect(Reply & Port & ":")
        Expect("Waiting for commands (type HELP")
    End Sub

    ''' <summary>
    ''' Sends the commands, then HELP, and returns once HELP's last line has come, so that the
    ''' commands before it have been carried out.
    ''' </summary>
    Public Sub SendAndWait(ByVal ParamArray Commands() As String)
        Send(Commands.Concat({"HELP"}).ToArray)
        Expect("Waiting for commands (type HELP")
    End Sub

    ''' <summary>
    ''' True when the driver has closed the connection.
    ''' </summary>
    Public Function Closed() As Boolean
        Do
            Dim Line As String = _reader.ReadLine
            If Line Is Nothing Then Return True
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _client.Close()
    End Sub
End Class

Public Module Waiting
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Milliseconds As Integer = 5000) As Boolean
        Dim Deadline As Date = Now.AddMilliseconds(Milliseconds)
        Do Until Condition()
            If Now > Deadline Then Return False
            Thread.Sleep(50)
        Loop
        Return True
    End Function
End Module

''' <summary>
''' ElriVio's window, opened once a test run as the program opens it; its Load starts the one
''' driver listener that every test talks to.
''' </summary>
Public Module ElriVioWindow
    Public Window As ElriVio.Form1

    Public Sub Start()
        SyncLock GetType(ElriVioWindow)
            If Window IsNot Nothing Then Return
            Dim Shown As New ManualResetEvent(False)
            Dim Failure As Exception = Nothing
            Dim UiThread As New Thread(
                Sub()
                    Try
                        Window = New ElriVio.Form1
                        AddHandler Window.Shown, Sub() Shown.Set()
                        Application.Run(Window)
                    Catch ex As Exception
                        Failure = ex
                        Shown.Set()
                    End Try
                End Sub)
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.IsBackground = True
            UiThread.Start()
            Shown.WaitOne()
            If Failure IsNot Nothing Then
                Window = Nothing
                Throw New Exception("ElriVio's window did not open", Failure)
            End If
        End SyncLock
    End Sub

    Public Function OnWindow(Of T)(ByVal Work As Func(Of T)) As T
        Return Window.Invoke(Work)
    End Function

    Public Function Item(ByVal Name As String) As ToolStripItem
        Dim Strip As String = IIf(Name = "lblStatus", "StatusStrip", "ToolStrip1")
        Return CType(Window.Controls(Strip), ToolStrip).Items(Name)
    End Function

    Public Sub Click(ByVal Name As String)
        OnWindow(Function()
                     Item(Name).PerformClick()
                     Return True
                 End Function)
    End Sub
End Module
