' Sends and receives single UDP datagrams of UTF-8 text to and from one remote IP address, with
' separate ports for listening and sending. The constructor parses the address and builds the
' endpoints. Each property setter rebuilds the endpoint that depends on it, which keeps the
' endpoints in step with the fields. Recevoir and Envoyer each open a short-lived socket per call
' and report failure by returning the exception's message. StopperReception closes the socket that
' a blocked Recevoir is waiting on.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System

Public Class ComSocketUdp
    Implements IDisposable
    '-- Variables de ComSocket
    Dim _IP_string As String
    Dim _IP_Addr As IPAddress
    Dim _port_local As Integer
    ''' <summary>
    ''' This is passed ByRef to ReceiveFrom, so after a receive it holds the sender's endpoint. The
    ''' constructor points it at loopback, while the setters rebuild it on the remote address.
    ''' </summary>
    Dim _ep_local As EndPoint
    '-- Variables Reception
    Dim vbSock_recep As Socket
    '-- Variables Envoi
    Dim _port_dest As Integer
    Dim _ep_dest As IPEndPoint 'Point final
    Dim _port_ecoute As Integer
    Dim _ep_ecoute As IPEndPoint


    Public Class StateObject
        ' Client socket.
        Public workSocket As Socket = Nothing
        ' Size of receive buffer.
        Public BufferSize As Integer = 1024
        ' Receive buffer.
        Public buffer(1024) As Byte
        ' Received data string.
        Public sb As New StringBuilder()
    End Class

    Public Sub New(ByVal inIp As String, ByVal inPort_ecoute As Integer, ByVal inPort_dest As Integer, Optional ByVal inPort_local As Integer = 0)
        _IP_string = inIp
        ' IPAddress.Parse throws FormatException on a malformed address, so construction fails
        ' before any endpoint is built.
        _IP_Addr = System.Net.IPAddress.Parse(_IP_string)
        _port_ecoute = inPort_ecoute
        _ep_ecoute = New IPEndPoint(_IP_Addr, _port_ecoute)
        _port_dest = inPort_dest
        _ep_dest = New IPEndPoint(_IP_Addr, _port_dest)
        _port_local = inPort_local
        _ep_local = New IPEndPoint(IPAddress.Loopback, _port_local)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            _IP_string = Nothing
            _IP_Addr = Nothing
            _port_ecoute = Nothing
            _ep_ecoute = Nothing
            vbSock_recep = Nothing
            _port_dest = Nothing
            _ep_dest = Nothing
            _ep_local = Nothing
        End If
    End Sub


    Public Property IP_distante() As String
        Get
            Return _IP_string
        End Get
        Set(ByVal Value As String)
            _IP_string = Value
            _IP_Addr = System.Net.IPAddress.Parse(_IP_string)
            _ep_ecoute = New IPEndPoint(_IP_Addr, _port_ecoute)
            _ep_dest = New IPEndPoint(_IP_Addr, _port_dest)
            _ep_local = New IPEndPoint(_IP_Addr, _port_local)
        End Set
    End Property

    Public Property Port_ecoute() As Integer
        Get
            Return _port_ecoute
        End Get
        Set(ByVal Value As Integer)
            _port_ecoute = Value
            _ep_ecoute = New IPEndPoint(_IP_Addr, _port_ecoute)
        End Set
    End Property

    Public Property Port_dest() As Integer
        Get
            Return _port_dest
        End Get
        Set(ByVal Value As Integer)
            _port_dest = Value
            _ep_dest = New IPEndPoint(_IP_Addr, _port_dest)
        End Set
    End Property

    Public Property Port_local() As Integer
        Get
            Return _port_local
        End Get
        Set(ByVal Value As Integer)
            _port_local = Value
            _ep_local = New IPEndPoint(_IP_Addr, _port_local)
        End Set
    End Property

    Public Function Recevoir() As String
        Dim code As Byte
        Dim idx As Integer
        ' An upper bound of 1023 gives 1024 bytes, all zero at first, so unused bytes after the
        ' datagram read as terminators.
        Dim data(1023) As Byte
        Dim msg As String = Nothing

        Try
            vbSock_recep = New Socket(_IP_Addr.AddressFamily, SocketType.Dgram, ProtocolType.Udp)
            vbSock_recep.Bind(_ep_ecoute)

            vbSock_recep.ReceiveFrom(data, _ep_local)
            vbSock_recep.Close()

        Catch err As Exception
            If Not vbSock_recep Is Nothing Then vbSock_recep.Close()
            Return err.Message
        End Try

        ' This counts the bytes up to the first zero or the end of the buffer. For example, a
        ' datagram "OK" leaves data(0)=79, data(1)=75 and data(2)=0, so idx=2 and the result is
        ' "OK". A payload with an embedded zero byte is cut at that byte.
        idx = 0
        Do
            code = data(idx)

            If (code = 0) Then Exit Do

            idx += 1
            If (idx > 1023) Then Exit Do
        Loop

        ' The message is the first idx bytes, decoded.
        msg = System.Text.Encoding.UTF8.GetString(data, 0, idx)

        Return msg
    End Function


    ''' <summary>
    ''' Closing the shared socket while Recevoir is blocked in ReceiveFrom makes that call throw, so
    ''' Recevoir returns the exception message rather than data.
    ''' </summary>
    Public Sub StopperReception()
        vbSock_recep.Close()
    End Sub

    ''' <summary>
    ''' This returns Nothing on success and the error text otherwise, so callers test the result for
    ''' Nothing. The socket is never bound, so the system picks the source port when SendTo runs.
    ''' </summary>
    Public Function Envoyer(ByVal message As String) As String
        Dim buf() As Byte = System.Text.Encoding.UTF8.GetBytes(message)

        Dim vbSock_envoi As Socket = Nothing
        Try
            vbSock_envoi = New Socket(_IP_Addr.AddressFamily, SocketType.Dgram, ProtocolType.Udp)
            vbSock_envoi.SendTo(buf, 0, buf.Length, SocketFlags.None, _ep_dest)
            vbSock_envoi.Close()

            Return Nothing
        Catch err As Exception
            If Not vbSock_envoi Is Nothing Then vbSock_envoi.Close()
            Return err.Message
        End Try
    End Function


End Class
