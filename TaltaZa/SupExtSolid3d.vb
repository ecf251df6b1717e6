Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' 3D solid helpers: the solid's surface as triangles, through the host's STL output.
''' </summary>
Public Module SupExtSolid3d

    ''' <summary>True when the host's 3D solid can write itself as an STL file (StlOut)</summary>
    Public ReadOnly Property StlOutCapable As Boolean
        Get
            Return GetType(Solid3d).GetMethod("StlOut", {GetType(String), GetType(Boolean)}) IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Return the surface of a solid as triangles: the solid is written to a temporary ASCII STL
    ''' file, whose facets' vertex lines are read back three by three; the file is deleted.
    ''' </summary>
    Public Function ToTriangles(CurSol As Solid3d) As List(Of Triangle)
        Dim TriLst As New List(Of Triangle)
        Dim StlFil As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".stl")
        Try
            CurSol.StlOut(StlFil, True)
            Dim VtxLst As New List(Of Point3d)
            For Each CurLin As String In File.ReadLines(StlFil)
                Dim LinPrt As String() = CurLin.Trim().Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If LinPrt.Length < 4 OrElse LinPrt(0).ToLower() <> "vertex" Then Continue For
                ' * STL numbers are written with a decimal point
                Dim InvCul As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                VtxLst.Add(New Point3d(Double.Parse(LinPrt(1), InvCul), Double.Parse(LinPrt(2), InvCul), Double.Parse(LinPrt(3), InvCul)))
                If VtxLst.Count = 3 Then
                    TriLst.Add(New Triangle(VtxLst(0), VtxLst(1), VtxLst(2)))
                    VtxLst.Clear()
                End If
            Next
        Finally
            If File.Exists(StlFil) Then File.Delete(StlFil)
        End Try
        Return TriLst
    End Function

End Module
