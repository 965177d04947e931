Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Per-connection receive state. VB sizes arrays by upper bound, so buffer holds BufferSize + 1
''' bytes.
''' </summary>
Public Class AsynchronousSocketState

    ' Client  socket.
    Public workSocket As Socket = Nothing
    ' Size of receive buffer.
    Public Const BufferSize As Integer = 1024
    ' Receive buffer.
    Public buffer(BufferSize) As Byte
    ' Received data string.
    Public sb As New StringBuilder

End Class 'AsynchronousSocketState
