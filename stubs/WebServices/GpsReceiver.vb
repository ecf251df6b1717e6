' Stand-in for a GPS receiver (a device), written for the TaltaZa project: it sends the NMEA
' sentences of a file, one line at a time, to whoever connects to its port on 127.0.0.1, as a
' receiver sends them over its serial line (the GPS palette takes "127.0.0.1:PORT" for a port).
' At the end of the file it starts again from the top.
' Start: "mono WebServices.exe gps FILE [PORT]" (prints the port, runs until end of input), or
' GpsReceiver.Start(FILE) in a test (a free port).

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace WebServices

    Public Class GpsReceiver
        Implements IDisposable

        Private ReadOnly TcpLsn As TcpListener
        Private ReadOnly NmeLin As String()
        Public ReadOnly Property Port As Integer

        Private Sub New(NmeFil As String, PrtNum As Integer)
            NmeLin = IO.File.ReadAllLines(NmeFil).Where(Function(L) L.Trim <> "").ToArray
            TcpLsn = New TcpListener(IPAddress.Loopback, PrtNum)
            TcpLsn.Start()
            Port = CType(TcpLsn.LocalEndpoint, IPEndPoint).Port
            Dim LsnThr As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
            LsnThr.Start()
        End Sub

        ''' <summary>Starts sending the file's sentences on a port (0: a free one).</summary>
        Public Shared Function Start(NmeFil As String, Optional PrtNum As Integer = 0) As GpsReceiver
            Return New GpsReceiver(NmeFil, PrtNum)
        End Function

        Private Sub AcceptLoop()
            Do
                Dim TcpCln As TcpClient
                Try
                    TcpCln = TcpLsn.AcceptTcpClient
                Catch ex As Exception
                    Exit Sub
                End Try
                Dim SndThr As New Thread(Sub() SendLoop(TcpCln)) With {.IsBackground = True}
                SndThr.Start()
            Loop
        End Sub

        ''' <summary>One sentence every 100 ms until the other side closes.</summary>
        Private Sub SendLoop(TcpCln As TcpClient)
            Try
                Using TcpWrt As New IO.StreamWriter(TcpCln.GetStream, Text.Encoding.ASCII)
                    TcpWrt.NewLine = vbCrLf : TcpWrt.AutoFlush = True
                    Do
                        For Each CurLin As String In NmeLin
                            TcpWrt.WriteLine(CurLin)
                            Thread.Sleep(100)
                        Next
                    Loop
                End Using
            Catch ex As Exception
            End Try
            TcpCln.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            TcpLsn.Stop()
        End Sub
    End Class

End Namespace
