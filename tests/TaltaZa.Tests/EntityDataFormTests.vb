Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports TaltaZa

''' <summary>
''' Editing one object's entity data, and the content of a field over the objects of its table.
''' </summary>
Public Class EntityDataFormTests

    Private Shared Sub OpenDrawing(ObjLin As String)
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "entdataform_test.dwg")
        File.WriteAllText(DwgFil, "APPID name=DSMW_XDATA" & vbLf & ObjLin & vbLf)
        Run("OPEN " & DwgFil)
    End Sub

    <Fact>
    Public Sub PropertiesEditedValueWrittenBack()
        OpenDrawing("LINE handle=2A start=0,0 end=10,0 x1001=DSMW_XDATA x1000=NAME¦Main x1000=LANES¦2")
        ' * Rows: Handle, NAME, LANES; only the changed LANES is written, NAME stays
        Dim CmdOut As String = Run("EntDatPrp" & vbLf & "@ObjSel" & vbLf & "#2A" & vbLf & "@DatGrd[2,ValCol]=4" & vbLf & "@Accept" & vbLf & "DUMP")
        Assert.Contains("DS> Total of (1) Fields Modified.", CmdOut)
        Dim LinTxt As String = CmdOut.Split({vbLf}, StringSplitOptions.None).Single(Function(L) L.StartsWith("LINE"))
        Assert.Contains("x1000=NAME¦Main", LinTxt)
        Assert.Contains("x1000=LANES¦4", LinTxt)
    End Sub

    <Fact>
    Public Sub ContentCountsAndSumsFieldOverTableOrSelection()
        OpenDrawing("LINE handle=2A start=0,0 end=10,0 x1001=DSMW_XDATA x1000=KIND¦road x1000=LEN¦10" & vbLf &
                    "LINE handle=2B start=0,5 end=10,5 x1001=DSMW_XDATA x1000=KIND¦track x1000=LEN¦2.5" & vbLf &
                    "LINE handle=2C start=0,9 end=10,9 x1001=DSMW_XDATA x1000=KIND¦road x1000=LEN¦n/a" & vbLf &
                    "LINE handle=2D start=0,12 end=10,12")
        ' * All objects of the table: three objects, values 10, 2.5, n/a (not a number, not summed)
        Dim CmdOut As String = Run("EntDatCon" & vbLf & "@FldNam=LEN" & vbLf & "@AllObj=1" & vbLf & "@ValLod" & vbLf & "@Cancel")
        Assert.Contains("DS> Total of (3) Objects, (3) Values, Sum = 12.5", CmdOut)
        ' * A selection: the object without data is not counted, the two roads give one value
        CmdOut = Run("EntDatCon" & vbLf & "@FldNam=KIND" & vbLf & "@AllObj=0" & vbLf & "@ValLod" & vbLf & "#2A #2C #2D" & vbLf & "" & vbLf & "@Cancel")
        Assert.Contains("DS> Total of (2) Objects, (1) Values, Sum = 0", CmdOut)
    End Sub

End Class
