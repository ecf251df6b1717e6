Imports Teigha.Geometry

''' <summary>
''' Collects points for a new LAS file: SetPoint (and SetElevation), SetClass, SetIntensity and
''' SetColor describe the next point, AddPoint adds it; SaveAs writes them all (LAS 1.2, point
''' format 2 with colour or 0 without), Abort drops them. Coordinates are kept to 0.001.
''' </summary>
Public Class LidarWriter
    Implements IDisposable

    Private PntLst As New List(Of CloudSupport.CloudPoint)
    Private CurPnt As CloudSupport.CloudPoint

    ''' <summary>Intensities are written (otherwise 0)</summary>
    Public Property HasIntensity As Boolean
    ''' <summary>Colours are written (point format 2)</summary>
    Public Property HasColor As Boolean
    ''' <summary>SaveAs echoes the file and its point count</summary>
    Public Property CommandEcho As Boolean = True

    Public Sub SetPoint(PntX As Double, PntY As Double, PntZ As Double)
        CurPnt.X = PntX : CurPnt.Y = PntY : CurPnt.Z = PntZ
    End Sub

    Public Sub SetElevation(PntZ As Double)
        CurPnt.Z = PntZ
    End Sub

    Public Sub SetClass(ClsVal As Integer)
        CurPnt.C = CByte(ClsVal And 255)
    End Sub

    Public Sub SetIntensity(IntVal As UShort)
        CurPnt.I = IntVal
    End Sub

    Public Sub SetColor(PntClr As System.Drawing.Color)
        CurPnt.R = PntClr.R : CurPnt.G = PntClr.G : CurPnt.B = PntClr.B
    End Sub

    Public Sub SetColor(ClrRed As Integer, ClrGrn As Integer, ClrBlu As Integer)
        CurPnt.R = CByte(ClrRed) : CurPnt.G = CByte(ClrGrn) : CurPnt.B = CByte(ClrBlu)
    End Sub

    ''' <summary>Add the point described since the last AddPoint</summary>
    Public Sub AddPoint()
        PntLst.Add(CurPnt)
    End Sub

    ''' <summary>Drop the points collected so far</summary>
    Public Sub Abort()
        PntLst.Clear()
    End Sub

    ''' <summary>Write the collected points to a LAS file; False when it can't be written</summary>
    Public Function SaveAs(FilNam As String) As Boolean
        Dim LasZip As New LASzip.Net.laszip
        With LasZip.header
            .version_major = 1 : .version_minor = 2
            .point_data_format = CByte(If(HasColor, 2, 0))
            .x_scale_factor = 0.001 : .y_scale_factor = 0.001 : .z_scale_factor = 0.001
            ' * Offsets at whole thousands below the points keep the stored integers small
            If PntLst.Count > 0 Then
                .x_offset = Math.Floor(PntLst.Min(Function(LstPnt) LstPnt.X) / 1000) * 1000
                .y_offset = Math.Floor(PntLst.Min(Function(LstPnt) LstPnt.Y) / 1000) * 1000
                .z_offset = Math.Floor(PntLst.Min(Function(LstPnt) LstPnt.Z) / 1000) * 1000
            End If
            .file_creation_year = CUShort(Now.Year) : .file_creation_day = CUShort(Now.DayOfYear)
            .generating_software = System.Text.Encoding.ASCII.GetBytes("TaltaZa")
        End With
        If LasZip.open_writer(FilNam, IO.Path.GetExtension(FilNam).ToUpper = ".LAZ") <> 0 Then Return False
        Dim XyzArr(2) As Double
        For Each LstPnt As CloudSupport.CloudPoint In PntLst
            XyzArr(0) = LstPnt.X : XyzArr(1) = LstPnt.Y : XyzArr(2) = LstPnt.Z
            LasZip.set_coordinates(XyzArr)
            LasZip.point.classification = LstPnt.C
            LasZip.point.intensity = If(HasIntensity, LstPnt.I, 0US)
            LasZip.point.rgb(0) = CUShort(LstPnt.R * 256US) : LasZip.point.rgb(1) = CUShort(LstPnt.G * 256US) : LasZip.point.rgb(2) = CUShort(LstPnt.B * 256US)
            LasZip.write_point()
            LasZip.update_inventory()
        Next
        LasZip.close_writer()
        If CommandEcho Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Saved [" & IO.Path.GetFileName(FilNam) & "] (" & PntLst.Count & " Points)", True)
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        PntLst.Clear()
    End Sub

End Class
