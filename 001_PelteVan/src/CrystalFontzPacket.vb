''' <summary>
''' Holds one display command as a command byte, optional parameter bytes and optional data bytes.
''' GetBytes flattens them in that order, and CrystalFontz634 either writes the result or hands it
''' out for batching.
''' </summary>
Public Class CrystalFontzPacket

    Private _dataCommand As Byte
    Private _dataCommandParams As Byte()

    Private _dataLength As Integer
    Private _data As Byte()

    Private _crc As WORD
    Structure WORD
        Dim Lo As Byte
        Dim Hi As Byte
    End Structure

    Public Property DataCommand() As Byte
        Get
            Return _dataCommand
        End Get
        Set(ByVal value As Byte)
            _dataCommand = value
        End Set
    End Property

    Public Property DataCommandParams() As Byte()
        Get
            Return _dataCommandParams
        End Get
        Set(ByVal value As Byte())
            _dataCommandParams = value
        End Set
    End Property

    Public Property Data() As Byte()
        Get
            Return _data
        End Get
        Set(ByVal value As Byte())
            _data = value
        End Set
    End Property

    ''' <summary>
    ''' The length is 1 plus the parameter and data lengths; a Nothing array adds nothing. Example:
    ''' command 17 with parameters 0, 2 and data "ab" gives 17, 0, 2, 97, 98.
    ''' </summary>
    Public Function GetBytes() As Byte()
        Dim intBuff As Integer
        Dim intPacketLength As Integer = 1

        If DataCommandParams IsNot Nothing Then
            intPacketLength = intPacketLength + Me.DataCommandParams.Length
        End If

        If Data IsNot Nothing Then
            intPacketLength = intPacketLength + Data.Length
        End If

        Dim ReturnBytes(intPacketLength - 1) As Byte

        ' Next write index. Index 0 holds the command, parameters fill from index 1, and data
        ' follows the last parameter.
        intBuff = 1

        ' Assign data
        ReturnBytes(0) = DataCommand

        If DataCommandParams IsNot Nothing Then
            ' Assign params (if any)
            For intCount As Integer = 0 To Me.DataCommandParams.Length - 1
                ReturnBytes(intBuff) = DataCommandParams(intCount)
                intBuff += 1
            Next
        End If

        If Data IsNot Nothing Then
            ' Assign additional strings (if any)
            For intCount As Integer = 0 To Data.Length - 1
                ReturnBytes(intBuff) = Data(intCount)
                intBuff += 1
            Next
        End If

        Return ReturnBytes
    End Function 'GetBytes

End Class 'CrystalFontzPacket
