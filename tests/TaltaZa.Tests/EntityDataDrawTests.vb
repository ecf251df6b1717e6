Imports System.Windows.Forms
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports TaltaZa

''' <summary>
''' Drawing objects by the values of an entity-data field, and the floating viewer of one
''' object's data.
''' </summary>
Public Class EntityDataDrawTests

    ''' <summary>
    ''' DSMW_XDATA is registered as an APPID ahead of the object lines so that their x1001 groups
    ''' name a registered application.
    ''' </summary>
    Private Shared Sub OpenDrawing(ObjLin As String)
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "entdatadraw_test.dwg")
        File.WriteAllText(DwgFil, "APPID name=DSMW_XDATA" & vbLf & ObjLin & vbLf)
        Run("OPEN " & DwgFil)
    End Sub

    ''' <summary>
    ''' The handle text is parsed as hexadecimal, so "2A" resolves to the object written with
    ''' handle=2A.
    ''' </summary>
    Private Shared Function Ent(HndStr As String) As Entity
        Dim ActDbs As Database = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Return ActDbs.GetObjectId(False, New Handle(System.Convert.ToInt64(HndStr, 16)), 0).GetObject(OpenMode.ForRead)
        End Using
    End Function

    <Fact>
    Public Sub ObjectsColouredAndLayeredByFieldValue()
        ' Four objects carry KIND: 2A, 2B, 2C and the point 2E. 2D has only NAME. The GATE block
        ' and TEXTSIZE 2 are there for the symbol on the point.
        OpenDrawing("LINE handle=2A start=0,0 end=10,0 x1001=DSMW_XDATA x1000=NAME¦Main x1000=KIND¦road" & vbLf &
                    "LINE handle=2B start=0,5 end=10,5 x1001=DSMW_XDATA x1000=NAME¦Side x1000=KIND¦track" & vbLf &
                    "LINE handle=2C start=0,9 end=10,9 x1001=DSMW_XDATA x1000=KIND¦road" & vbLf &
                    "LINE handle=2D start=0,12 end=10,12 x1001=DSMW_XDATA x1000=NAME¦Foot" & vbLf &
                    "POINT handle=2E position=5,20 x1001=DSMW_XDATA x1000=KIND¦track" & vbLf &
                    "BLOCK handle=30 name=GATE" & vbLf & "CIRCLE owner=30 center=0,0 radius=1" & vbLf & "HEADER TEXTSIZE=2")
        ' * Values sorted: road gets colour 1, track colour 2; track is also put on a new layer, and
        ' * the object without the field is left alone; the one-point object gets the GATE symbol
        Dim CmdOut As String = Run("EntDatDrw" & vbLf & "@FldNam=KIND" & vbLf & "@ValLod" & vbLf & "@ValGrd[1,LayNam]=TRACKS" & vbLf & "@ValGrd[1,SymNam]=GATE" & vbLf & "@Accept" & vbLf & "DUMP")
        ' 2D has no KIND field, so it is not counted: 2A, 2B, 2C and 2E make four.
        Assert.Contains("DS> Total of (4) Objects Drawn.", CmdOut)
        Assert.Equal(1, Ent("2A").ColorIndex)
        Assert.Equal(2, Ent("2B").ColorIndex)
        ' Grid row 1 is track, the second of the sorted values road and track, so only track
        ' objects move to TRACKS.
        Assert.Equal("TRACKS", Ent("2B").Layer)
        Assert.Equal(1, Ent("2C").ColorIndex)
        ' Row 0 (road) was given no layer name, so 2C keeps layer 0.
        Assert.Equal("0", Ent("2C").Layer)
        ' 256 is the ByLayer colour index, showing 2D was left untouched.
        Assert.Equal(256, Ent("2D").ColorIndex)
        ' Single fails unless the point gave exactly one INSERT in the DUMP output.
        Dim InsLin As String = CmdOut.Split({vbLf}, StringSplitOptions.None).Single(Function(L) L.StartsWith("INSERT"))
        Assert.Contains("block=GATE", InsLin)
        Assert.Contains("position=5,20,0", InsLin)
        Assert.Contains("layer=TRACKS", InsLin)
        ' The insert scale of 2 matches the TEXTSIZE of 2 set in the drawing header.
        Assert.Contains("scale=2,2,2", InsLin)
    End Sub

    <Fact>
    Public Sub PaletteShowsPickedObjectsData()
        OpenDrawing("LINE handle=2A start=0,0 end=10,0 x1001=DSMW_XDATA x1000=NAME¦Main x1000=LANES¦2" & vbLf &
                    "LINE handle=2B start=0,5 end=10,5")
        Run("EntDatFlt")
        ' First throws if EntDatFlt did not open a form with that name.
        Dim PalFrm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of Form).First(Function(F) F.Name = "EntDatFlt")
        Try
            Run("@ObjSel" & vbLf & "#2A")
            Dim DatGrd As DataGridView = PalFrm.Controls.Find("DatGrd", True)(0)
            ' Each row is read as field=value from its first two cells, and the handle comes
            ' first.
            Dim RowLst As List(Of String) = DatGrd.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(0).Value) & "=" & CStr(R.Cells(1).Value)).ToList
            Assert.Equal({"Handle=2A", "NAME=Main", "LANES=2"}, RowLst.ToArray)
            ' * An object without data empties the list
            Dim CmdOut As String = Run("@ObjSel" & vbLf & "#2B")
            Assert.Equal(0, DatGrd.Rows.Count)
            Assert.Contains("DS> Object has no entity data !!!", CmdOut)
        Finally
            ' Hiding in Finally keeps the palette from lingering into later tests even when an
            ' assert fails.
            PalFrm.Hide()
        End Try
    End Sub

End Class
