' Stand-in for OpenNETCF's serial Port (OpenNETCF.IO.Serial), which is not served and needs Windows.
' The port name is the device's path, a tty or a socat pseudo terminal: Open opens it as FileStreams
' (Mono's SerialPort can't open a pty) and a background thread, ended by Close, raises DataReceived as bytes arrive.
' The baud rate is kept, not applied.
Namespace OpenNETCF.IO.Serial

    Public Enum BaudRates
        CBR_4800 = 4800
        CBR_9600 = 9600
        CBR_38400 = 38400
        CBR_57600 = 57600
        CBR_115200 = 115200
    End Enum

    Public Class PortSettings
        Public BaudRate As BaudRates = BaudRates.CBR_9600
    End Class

    Public Class Port
        Public Event DataReceived()
        Public ReadOnly Settings As New PortSettings
        Private ReadOnly _sPortName As String
        Private ReadOnly _oReceived As New List(Of Byte)
        Private _oReader As FileStream
        Private _oWriter As FileStream
        Private _oThread As Thread

        Public Sub New(ByVal sPortName As String)
            _sPortName = sPortName
        End Sub

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return _oReader IsNot Nothing
            End Get
        End Property

        Public Sub Open()
            _oWriter = New FileStream(_sPortName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
            _oReader = New FileStream(_sPortName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
            _oThread = New Thread(AddressOf ReadUntilClosed)
            _oThread.IsBackground = True
            _oThread.Start(_oReader)
        End Sub

        Public Sub Close()
            Dim oReader As FileStream = _oReader
            _oReader = Nothing
            _oThread.Abort()
            oReader.Close()
            _oWriter.Close()
        End Sub

        ''' <summary>
        ''' The bytes received since it was last read.
        ''' </summary>
        Public ReadOnly Property Input As Byte()
            Get
                SyncLock _oReceived
                    Dim b() As Byte = _oReceived.ToArray()
                    _oReceived.Clear()
                    Return b
                End SyncLock
            End Get
        End Property

        Public WriteOnly Property Output As Byte()
            Set(ByVal value As Byte())
                _oWriter.Write(value, 0, value.Length)
                _oWriter.Flush()
            End Set
        End Property

        Private Sub ReadUntilClosed(ByVal oStream As Object)
            Dim b(1023) As Byte
            Try
                Do
                    Dim iCount As Integer = oStream.Read(b, 0, b.Length)
                    If iCount = 0 Or oStream IsNot _oReader Then Exit Do
                    SyncLock _oReceived
                        _oReceived.AddRange(b.Take(iCount))
                    End SyncLock
                    RaiseEvent DataReceived()
                Loop
            Catch ex As IOException
            Catch ex As ObjectDisposedException
            End Try
        End Sub
    End Class

End Namespace
