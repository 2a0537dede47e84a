' Stand-in for the MSComm serial communications control, over System.IO.Ports.SerialPort.
' CommPort n opens the device that the environment variable COMn names (e.g. COM3=/dev/ttyUSB0
' or a socat pseudo-terminal), else /dev/ttyS(n-1). Output writes each character as one byte
' (Windows-1252).
Public Class MSComm

    Private m_Port As SerialPort
    ' Where Output writes: the serial port's stream, or the device itself when it is a
    ' pseudo-terminal, which Mono's SerialPort cannot open (it has no modem lines).
    Private m_Stream As Stream

    Public Property CommPort As Short = 1

    ''' <summary>
    ''' "baud,parity,data bits,stop bits", e.g. "9600,n,8,1".
    ''' </summary>
    Public Property Settings As String = "9600,n,8,1"

    Public Property PortOpen As Boolean
        Get
            Return m_Stream IsNot Nothing
        End Get
        Set(ByVal value As Boolean)
            If value = PortOpen Then Return
            If Not value Then
                m_Stream.Close()
                If m_Port IsNot Nothing Then m_Port.Close()
                m_Stream = Nothing
                m_Port = Nothing
                Return
            End If
            Dim Path As String = If(Environment.GetEnvironmentVariable("COM" & CommPort), "/dev/ttyS" & (CommPort - 1))
            Dim s() As String = Settings.Split(","c)
            Dim Parities As String = "noems"
            Dim Port As New SerialPort(Path, CInt(s(0)), CType(Parities.IndexOf(Char.ToLower(s(1)(0))), Parity), CInt(s(2)), If(s(3) = "2", StopBits.Two, If(s(3) = "1.5", StopBits.OnePointFive, StopBits.One)))
            Try
                Port.Open()
                m_Port = Port
                m_Stream = Port.BaseStream
            Catch ex As IOException When File.Exists(Path)
                m_Stream = New FileStream(Path, FileMode.Open, FileAccess.Write)
            End Try
        End Set
    End Property

    Public WriteOnly Property Output As Object
        Set(ByVal value As Object)
            If m_Stream Is Nothing Then Throw New InvalidOperationException("Operation valid only when the port is open")
            Dim Bytes() As Byte = Text.Encoding.GetEncoding(1252).GetBytes(CStr(value))
            m_Stream.Write(Bytes, 0, Bytes.Length)
            m_Stream.Flush()
        End Set
    End Property

End Class
