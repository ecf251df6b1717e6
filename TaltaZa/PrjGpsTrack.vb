Imports System.Globalization
Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Threading
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Palette page reading a GPS receiver's NMEA sentences (GGA and RMC) from a serial port (COM3,
''' /dev/ttyUSB0, 4800 baud) or a network port (host:port). Each fix is shown as latitude and
''' longitude and in the drawing system and kept in AppLstGps, which LGP sends; Mark places a
''' position marker there.
''' </summary>
Public Class PrjGpsTrack

    ''' <summary>
    ''' Registry section for the last port that connected.
    ''' </summary>
    Private Const CmdNam As String = "PrjGpsTrk"
    Private Shared ReadOnly InvCul As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' GpsStm not Nothing is the "connected" state that BtnCon toggles on. GpsPrt or GpsTcp,
    ''' whichever was opened, underlies it.
    ''' </summary>
    Private GpsStm As Stream
    Private GpsPrt As SerialPort
    Private GpsTcp As TcpClient
    Private GpsThr As Thread
    ''' <summary>
    ''' Last fix as longitude, latitude and height; its height fills in RMC fixes, which carry none.
    ''' </summary>
    Private LstGeo As Point3d

    Public Sub New()
        InitializeComponent()
        PrtNam.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "PrtNam", "COM3")
    End Sub

    Private Sub BtnCon_Click(sender As Object, e As EventArgs) Handles BtnCon.Click
        ' A second press while connected disconnects instead.
        If GpsStm IsNot Nothing Then
            CloseReceiver()
            Exit Sub
        End If
        Try
            Dim TcpPrt As Integer
            Dim PrtTxt As String() = PrtNam.Text.Trim.Split(":"c)
            ' "host:port" with a numeric port opens a network connection. Anything else, such as
            ' "COM3", "/dev/ttyUSB0" or a host with a non-numeric port, is taken as a serial port
            ' name.
            If PrtTxt.Length = 2 AndAlso Integer.TryParse(PrtTxt(1), TcpPrt) Then
                GpsTcp = New TcpClient(PrtTxt(0), TcpPrt)
                GpsStm = GpsTcp.GetStream
            Else
                ' Serial settings are 4800 baud, no parity, 8 data bits and one stop bit.
                GpsPrt = New SerialPort(PrtNam.Text.Trim, 4800, Parity.None, 8, StopBits.One)
                GpsPrt.Open()
                GpsStm = GpsPrt.BaseStream
            End If
        Catch ex As Exception
            EchoString(ActEdt, "DS> GPS Not Connected: " & ex.Message, True)
            ' Closing here releases whatever was opened before the failure, for example a port
            ' that opened but then threw.
            CloseReceiver()
            Exit Sub
        End Try
        ' The port is remembered only once the connection succeeded.
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "PrtNam", PrtNam.Text.Trim)
        BtnCon.Text = "Disconnect"
        ' * The first fix is waited for (ten seconds at most), the rest read in the background
        Dim GpsRdr As New StreamReader(GpsStm, System.Text.Encoding.ASCII)
        ' The wait runs on the UI thread. It ends at the first valid fix, at end of stream, or
        ' once ten seconds have passed; the deadline is checked only between lines.
        Dim EndTim As Date = Now.AddSeconds(10)
        Do While Now < EndTim
            Dim NmeLin As String = ReadSentence(GpsRdr)
            If NmeLin Is Nothing Then Exit Do
            If TakeFix(NmeLin) Then Exit Do
        Loop
        EchoString(ActEdt, "DS> GPS Connected: " & PrtNam.Text & ", " & FixSta.Text, True)
        ' As a background thread, the reader does not keep the process alive on exit.
        GpsThr = New Thread(Sub() ReadLoop(GpsRdr)) With {.IsBackground = True}
        GpsThr.Start()
    End Sub

    ''' <summary>
    ''' A failed read, such as a closed port or a dropped connection, is turned into Nothing, the
    ''' same as end of stream, so both reading loops stop on it.
    ''' </summary>
    Private Function ReadSentence(GpsRdr As StreamReader) As String
        Try
            Return GpsRdr.ReadLine
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub ReadLoop(GpsRdr As StreamReader)
        Do
            Dim NmeLin As String = ReadSentence(GpsRdr)
            If NmeLin Is Nothing Then Exit Do
            ' Each line is handed to the UI thread, because TakeFix writes to controls. The handle
            ' check keeps BeginInvoke from being called when the page has no window handle.
            If IsHandleCreated Then BeginInvoke(Sub() TakeFix(NmeLin))
        Loop
    End Sub

    ''' <summary>Takes a GGA or RMC sentence with a valid fix: shows it and keeps it in AppLstGps</summary>
    Private Function TakeFix(NmeLin As String) As Boolean
        Dim GeoPnt As Point3d
        ' Sentences that are not a valid GGA or RMC fix change nothing, not even the status text.
        If Not ParseSentence(NmeLin, GeoPnt) Then Return False
        ' * RMC has no height: the last one is kept
        If NmeLin.Substring(3, 3) = "RMC" Then GeoPnt = New Point3d(GeoPnt.X, GeoPnt.Y, LstGeo.Z)
        ' Keeping every fix lets a GGA height carry over into later RMC fixes.
        LstGeo = GeoPnt
        ' Shown as latitude first, then longitude, to eight decimals.
        GeoCrd.Text = GeoPnt.Y.ToString("F8", InvCul) & ", " & GeoPnt.X.ToString("F8", InvCul)
        If SystemAssigned() Then
            ' AppLstGps is updated only while the drawing has a system; otherwise it keeps its
            ' earlier value.
            AppLstGps = FromLatLon(GeoPnt)
            DwgCrd.Text = AppLstGps.X.ToString("F3", InvCul) & ", " & AppLstGps.Y.ToString("F3", InvCul) & ", " & AppLstGps.Z.ToString("F3", InvCul)
        Else
            DwgCrd.Text = "No Drawing System"
        End If
        ' The time shown is the local clock when the fix arrived, not the time in the sentence.
        FixSta.Text = "Fix " & Now.ToString("HH:mm:ss")
        Return True
    End Function

    ''' <summary>
    ''' Longitude, latitude and height of a GGA ($--GGA,time,lat,N,lon,E,quality,sats,hdop,alt,M,...)
    ''' or RMC ($--RMC,time,A,lat,N,lon,E,...) sentence whose checksum is right and whose fix is valid
    ''' </summary>
    Public Shared Function ParseSentence(NmeLin As String, ByRef GeoPnt As Point3d) As Boolean
        ' Trimming drops the line's CR and any padding before the checksum is read.
        NmeLin = NmeLin.Trim
        ' Seven characters cover "$", a two-letter talker, the three-letter type and a comma, so
        ' Substring(3) below always has text.
        If Not NmeLin.StartsWith("$") OrElse NmeLin.Length < 7 Then Return False
        Dim StrPos As Integer = NmeLin.IndexOf("*"c)
        ' A sentence without "*" is accepted without a checksum test.
        If StrPos > 0 Then
            Dim ChkSum As Integer = 0
            ' The checksum is the XOR of every character between "$" and "*". For "$AB*03", 0x41
            ' XOR 0x42 = 0x03, which matches "03".
            For Each NmeChr As Char In NmeLin.Substring(1, StrPos - 1)
                ChkSum = ChkSum Xor AscW(NmeChr)
            Next
            ' The two hex digits are compared without regard to case.
            If Not NmeLin.Substring(StrPos + 1).Equals(ChkSum.ToString("X2"), StringComparison.OrdinalIgnoreCase) Then Return False
            NmeLin = NmeLin.Substring(0, StrPos)
        End If
        Dim FldLst As String() = NmeLin.Split(","c)
        Dim LatIdx As Integer
        ' Skipping "$" and the two-letter talker accepts any source: both "$GPRMC" and "$GNRMC"
        ' give "RMC".
        Select Case FldLst(0).Substring(3)
            Case "GGA"
                ' The GGA quality field (index 6) blank or "0" means no fix. At least ten fields
                ' keep the altitude at index 9 in range.
                If FldLst.Length < 10 OrElse FldLst(6) = "" OrElse FldLst(6) = "0" Then Return False
                LatIdx = 2
            Case "RMC"
                ' RMC status field "A" marks a valid fix; anything else is rejected.
                If FldLst.Length < 7 OrElse FldLst(2) <> "A" Then Return False
                LatIdx = 3
            Case Else
                Return False
        End Select
        ' Latitude has two degree digits and longitude three. In GGA they sit at 2 and 4, in RMC
        ' at 3 and 5, each followed by its hemisphere letter.
        Dim LatVal As Double = NmeaDegrees(FldLst(LatIdx), 2), LonVal As Double = NmeaDegrees(FldLst(LatIdx + 2), 3)
        If FldLst(LatIdx + 1) = "S" Then LatVal = -LatVal
        ' South and west make the value negative.
        If FldLst(LatIdx + 3) = "W" Then LonVal = -LonVal
        Dim AltVal As Double = 0
        ' Only GGA carries altitude. A blank or bad field leaves 0, since the failed parse writes
        ' 0.
        If LatIdx = 2 Then Double.TryParse(FldLst(9), NumberStyles.Float, InvCul, AltVal)
        ' X is longitude, Y latitude and Z height.
        GeoPnt = New Point3d(LonVal, LatVal, AltVal)
        Return True
    End Function

    ''' <summary>Degrees of ddmm.mmmm (dddmm.mmmm for longitude)</summary>
    Private Shared Function NmeaDegrees(NmeTxt As String, DegLen As Integer) As Double
        ' "4807.038" with two degree digits gives 48 + 7.038 / 60 = 48.1173 degrees.
        Return Double.Parse(NmeTxt.Substring(0, DegLen), InvCul) + Double.Parse(NmeTxt.Substring(DegLen), InvCul) / 60
    End Function

    Private Sub BtnMrk_Click(sender As Object, e As EventArgs) Handles BtnMrk.Click
        ' AppLstGps is only set in drawing coordinates when a system exists, so a marker needs
        ' one.
        If Not SystemAssigned() Then
            EchoString(ActEdt, "DS> Current Drawing System Not Assigned!", True)
            Exit Sub
        End If
        ' Without a usable point from an earlier fix, no marker is placed.
        If Not SupExtPoint3d.IsValid(AppLstGps) Then
            EchoString(ActEdt, "DS> No GPS Fix!", True)
            Exit Sub
        End If
        ' The button runs outside any command, so the document is locked before the drawing is
        ' changed.
        Using ActDoc().LockDocument
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                Dim MrkDat As New GeoMarker.MarkerData
                MrkDat.InsPnt = AppLstGps
                MrkDat.TxtStr = "GPS " & Now.ToString("HH:mm:ss")
                ' The marker's note carries the latitude and longitude exactly as displayed.
                MrkDat.NotStr = GeoCrd.Text
                GeoMarker.Add(MrkDat)
                ActTrn.Commit()
            End Using
        End Using
        EchoString(ActEdt, "DS> GPS Position Marked: " & PrjCmdUtils.PointText(AppLstGps), True)
    End Sub

    ''' <summary>
    ''' Disposing the stream ends the worker's pending read, which ReadSentence turns into Nothing,
    ''' so ReadLoop stops.
    ''' </summary>
    Private Sub CloseReceiver()
        If GpsStm IsNot Nothing Then GpsStm.Dispose()
        If GpsPrt IsNot Nothing Then GpsPrt.Dispose()
        If GpsTcp IsNot Nothing Then GpsTcp.Close()
        ' Clearing the fields restores the "not connected" state that BtnCon_Click tests.
        GpsStm = Nothing : GpsPrt = Nothing : GpsTcp = Nothing
        BtnCon.Text = "Connect"
    End Sub

End Class
