' Wraps a connected client's socket state and records which display serial port the client drives;
' Common looks up that display by DisplayPort.
Imports System.Net.Sockets

Public Class DriverClient
    Private m_BufferText As String = ""
    Private m_Locked As Boolean = False
    Private m_Socket As AsynchronousSocketState = Nothing
    ''' <summary>
    ''' Stays -1 until it is set. GetCrystalDisplayFromPort returns Nothing unless some display's
    ''' Port equals this value.
    ''' </summary>
    Private m_DisplayPort As Integer = -1

    Public Sub New(ByVal sourceClient As AsynchronousSocketState)
        ' Create the DriverClient with the client socket
        m_Socket = sourceClient
    End Sub

    Public WriteOnly Property SourceClient() As AsynchronousSocketState
        Set(ByVal Value As AsynchronousSocketState)
            m_Socket = Value
        End Set
    End Property

    Public ReadOnly Property SourceSocket() As Socket
        Get
            Return m_Socket.workSocket
        End Get
    End Property

    ''' <summary>
    ''' Reads the text gathered in the socket state's StringBuilder; assigning a value has no
    ''' effect.
    ''' </summary>
    Public Property Buffer() As String
        Get
            Return m_Socket.sb.ToString
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property DisplayPort() As Integer
        Get
            Return m_DisplayPort
        End Get
        Set(ByVal Value As Integer)
            m_DisplayPort = Value
        End Set
    End Property

End Class
