Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports TaltaZa

''' <summary>
''' PntAddObj: survey points placed on picked objects through the PntAddObjects dialog.
''' </summary>
Public Class PointAddObjectsTests

    <Fact>
    Public Sub PntAddObjPlacesPointsAlongALineAtTheInterval()
        ' Only the along-object mode is on. Points go every 10 along a 30-long line, with
        ' balancing off, numbered from 1 in steps of 1 and described EP.
        Dim CmdOut As String = OpenRun("LINE handle=2A start=0,0,0 end=30,0,0",
            "PntAddObj" & vbLf & "@PtsAlo=1" & vbLf & "@PtsInt=0" & vbLf & "@PrcVtx=0" & vbLf & "@PrcEnd=0" & vbLf & "@PrcGeo=0" & vbLf &
            "@IntDis=10" & vbLf & "@BalPts=0" & vbLf & "@BegNum=1" & vbLf & "@IntNum=1" & vbLf & "@PntDes=EP" & vbLf &
            "@ObjSel" & vbLf & "#2A" & vbLf & vbLf & "@Accept")
        ' Selecting #2A finds the one line.
        Assert.Contains("1 found", CmdOut)
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            ' Numbers are sorted by integer value; a string sort would put 10 before 2.
            Dim PntLst As List(Of SurveyPoint) = Points.GetAll.OrderBy(Function(CurPnt) CInt(CurPnt.Point)).ToList()
            Assert.Equal({"1", "2", "3", "4"}, PntLst.Select(Function(CurPnt) CurPnt.Point))
            ' Both ends are included, so 0, 10, 20 and 30 give four points.
            Assert.Equal({0.0, 10.0, 20.0, 30.0}, PntLst.Select(Function(CurPnt) Math.Round(CurPnt.Location.X, 6)))
            Assert.All(PntLst, Sub(CurPnt) Assert.Equal("EP", CurPnt.RawDescription))
        End Using
    End Sub

    <Fact>
    Public Sub PntAddObjEndPointsTakeTheLineAndPassAPointObject()
        ' Only end points are on, so the line yields points at x = 0 and x = 30.
        OpenRun("LINE handle=2A start=0,0,0 end=30,0,0" & vbLf & "POINT handle=2B position=5,5,0",
            "PntAddObj" & vbLf & "@PtsAlo=1" & vbLf & "@PtsInt=0" & vbLf & "@PrcVtx=0" & vbLf & "@PrcEnd=1" & vbLf & "@PrcGeo=0" & vbLf &
            "@BegNum=1" & vbLf & "@IntNum=1" & vbLf & "@PntDes=EP" & vbLf & "@ObjSel" & vbLf & "#2A #2B" & vbLf & vbLf & "@Accept")
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            ' Exactly these two x values come back, so the POINT object at 5,5 added no survey
            ' point.
            Assert.Equal({0.0, 30.0}, Points.GetAll.Select(Function(CurPnt) Math.Round(CurPnt.Location.X, 6)).OrderBy(Function(PntX) PntX))
        End Using
    End Sub

End Class
