''' <summary>
''' Draws a map on a WinForms Panel from two sources: polylines loaded from a binary file, and a
''' list of text overlay commands. Both are held in module-level state, so every panel passed in
''' shares them. SetWindow must run first; it sets the world extent and enables drawing, and
''' AdjustRatio widens that extent so both axes have the same world units per pixel about the same
''' centre. RedrawAll maps each world point to pixels through APX/APY, with north up, and paints the
''' polylines first and then the overlays in the order they were added. WPE/WPN invert the mapping,
''' turning panel pixels back into world coordinates.
''' </summary>
Public Module GenPanel

    Private Structure PolyPath
        Dim MinPnt As PointF
        Dim MaxPnt As PointF
        Dim VtxLst As List(Of PointF)
    End Structure

    ''' <summary>
    ''' MapWid/MapHgt are the world size of the visible area after AdjustRatio, and PixWid/PixHgt
    ''' the panel size in pixels; all four transforms divide by them.
    ''' </summary>
    Private MapWid As Double, MapHgt As Double
    Private PixWid As Double, PixHgt As Double
    ''' <summary>
    ''' PX1/PY1 hold the lower-left world corner and PX2/PY2 the upper-right; AdjustRatio overwrites
    ''' them so they describe exactly what the panel shows.
    ''' </summary>
    Private PX1 As Double, PY1 As Double
    Private PX2 As Double, PY2 As Double
    Private SclFac As Double = 1
    ''' <summary>
    ''' Stays False until SetWindow runs, so RedrawAll paints nothing before a window is defined.
    ''' </summary>
    Private CanDrw As Boolean = False
    ''' <summary>
    ''' Starting overlay colour and width for each redraw; an "S" command overwrites PenCol, so that
    ''' colour carries into later redraws, while PenWid keeps its default of 0.
    ''' </summary>
    Private PenCol As Color = Color.White, PenWid As Integer
    ''' <summary>
    ''' Pipe-delimited overlay commands whose first field is an opcode, replayed in list order on
    ''' every redraw.
    ''' </summary>
    Private DrwLst As New List(Of String)
    Private PlnCnt As Long = 0, PlnCol As New List(Of PolyPath)

    ''' <summary>
    ''' Only stores the string; bad fields show up when RedrawAll parses it, and nothing is
    ''' repainted here.
    ''' </summary>
    Public Sub AddOverlay(PicPan As Panel, DrwStr As String)
        DrwLst.Add(DrwStr)
    End Sub

    ''' <summary>
    ''' Replaces both lists, but the panel keeps its old image until RedrawAll runs.
    ''' </summary>
    Public Sub ClearAll(PicPan As Panel)
        PlnCol = New List(Of PolyPath)
        DrwLst = New List(Of String)
    End Sub

    Public Sub ClearOverlays(PicPan As Panel)
        DrwLst = New List(Of String)
    End Sub

    ''' <summary>
    ''' Format: an Int32 polyline count; if it is positive, each polyline is four Single bounds, an
    ''' Int32 vertex count and Single X,Y pairs. If it is negative, Abs(count) polylines follow with
    ''' every value as an Int16 in hundredths, for example 12345 becomes 123.45.
    ''' </summary>
    Public Sub LoadVectors(PicPan As Panel, FilNam As String)

        ' Cleared before the file is opened, so a failed open leaves no polylines.
        PlnCol = New List(Of PolyPath)
        Using PolRdr As New IO.BinaryReader(IO.File.Open(FilNam, IO.FileMode.Open, IO.FileAccess.Read))
            PlnCnt = CInt(PolRdr.ReadInt32)
            If PlnCnt > 0 Then
                For L As Integer = 0 To PlnCnt - 1
                    Dim NewPnt As New PolyPath
                    NewPnt.VtxLst = New List(Of PointF)
                    NewPnt.MinPnt.X = PolRdr.ReadSingle
                    NewPnt.MinPnt.Y = PolRdr.ReadSingle
                    NewPnt.MaxPnt.X = PolRdr.ReadSingle
                    NewPnt.MaxPnt.Y = PolRdr.ReadSingle
                    For n = 0 To PolRdr.ReadInt32 - 1
                        Dim VtxPnt As New PointF
                        VtxPnt.X = PolRdr.ReadSingle
                        VtxPnt.Y = PolRdr.ReadSingle
                        NewPnt.VtxLst.Add(VtxPnt)
                    Next
                    PlnCol.Add(NewPnt)
                Next
            ElseIf PlnCnt < 0 Then
                For L As Integer = 0 To Math.Abs(PlnCnt) - 1
                    Dim NewPnt As New PolyPath
                    NewPnt.VtxLst = New List(Of PointF)
                    NewPnt.MinPnt.X = CSng(PolRdr.ReadInt16 / 100)
                    NewPnt.MinPnt.Y = CSng(PolRdr.ReadInt16 / 100)
                    NewPnt.MaxPnt.X = CSng(PolRdr.ReadInt16 / 100)
                    NewPnt.MaxPnt.Y = CSng(PolRdr.ReadInt16 / 100)
                    ' The compact encoding stores the vertex count as Int16, which limits it to
                    ' 32767 vertices per polyline.
                    For n = 0 To CInt(PolRdr.ReadInt16) - 1
                        Dim VtxPnt As New PointF
                        If PlnCnt < 0 Then
                            VtxPnt.X = CSng(PolRdr.ReadInt16 / 100)
                            VtxPnt.Y = CSng(PolRdr.ReadInt16 / 100)
                        Else
                            VtxPnt.X = PolRdr.ReadSingle
                            VtxPnt.Y = PolRdr.ReadSingle
                        End If
                        NewPnt.VtxLst.Add(VtxPnt)
                    Next
                    PlnCol.Add(NewPnt)
                Next
            End If
            PolRdr.Close()
        End Using

    End Sub

    ''' <summary>
    ''' Paints straight onto the panel surface through CreateGraphics instead of a Paint handler, so
    ''' anything the control repaints later is lost until this runs again.
    ''' </summary>
    Public Sub RedrawAll(PicPan As Panel)
        If (CanDrw = True) Then
            Using CurGrp As Graphics = PicPan.CreateGraphics
                CurGrp.Clear(PicPan.BackColor)
                If PlnCol.Count > 0 Then
                    ' A zero-width pen always draws one pixel wide; polylines use the panel's
                    ' ForeColor, not PenCol.
                    Using PlnPen As New Pen(PicPan.ForeColor, 0.0)
                        For Each Plygon In PlnCol
                            Dim ScnPnts As New List(Of PointF)
                            For Each WrdVtx In Plygon.VtxLst
                                Dim ScnVtx As New PointF
                                ScnVtx.X = APX(WrdVtx.X)
                                ScnVtx.Y = APY(WrdVtx.Y)
                                ScnPnts.Add(ScnVtx)
                            Next
                            ' DrawLines needs at least two points, so each stored polyline must
                            ' have two or more vertices.
                            CurGrp.DrawLines(PlnPen, ScnPnts.ToArray)
                        Next
                    End Using
                End If
                Dim CurBrush As SolidBrush = New SolidBrush(PenCol)
                Dim CurPen As Pen = New Pen(PenCol, PenWid)
                For Each DrwStr As String In DrwLst
                    ' Coordinate fields are world units and are converted implicitly from string
                    ' using the current culture.
                    Dim OpsLst As New List(Of String)(DrwStr.Split("|"))
                    Select Case OpsLst(0)
                        Case "A" ' Draw text
                            Dim ScnX As Single = APX(OpsLst(1))
                            Dim ScnY As Single = APY(OpsLst(2))
                            Dim TxtSiz As Single = GenStrings.ToSingle(OpsLst(3))
                            Dim TxtStr As String = OpsLst(4)
                            Using TxtFnt As New Font("Consolas", TxtSiz, FontStyle.Regular)
                                CurGrp.DrawString(TxtStr, TxtFnt, CurBrush, New PointF(ScnX, ScnY))
                            End Using
                        Case "C" ' Draw a circle
                            ' The radius is added to screen coordinates, so it is in pixels, not
                            ' world units.
                            Dim CRad As Single = GenStrings.ToSingle(OpsLst(3))
                            Dim CXLoc As Single = APX(OpsLst(1))
                            Dim CYLoc As Single = APY(OpsLst(2))
                            CurGrp.DrawEllipse(CurPen, CXLoc - CRad, CYLoc - CRad, CRad * 2, CRad * 2)
                        Case "L" ' Draw a line
                            Dim PX1 As Single = APX(OpsLst(1))
                            Dim PY1 As Single = APY(OpsLst(2))
                            Dim PX2 As Single = APX(OpsLst(3))
                            Dim PY2 As Single = APY(OpsLst(4))
                            CurGrp.DrawLine(CurPen, PX1, PY1, PX2, PY2)
                        Case "P" ' Draw a polygon
                            Dim TmpLst As New List(Of String)
                            Dim VtxLst As New List(Of PointF)
                            ' Fields are "E,N" pairs, for example "P|0,0|10,0|10,10"; the shape is
                            ' drawn open unless the first pair is repeated at the end.
                            For L = 1 To OpsLst.Count - 1
                                TmpLst = New List(Of String)(OpsLst(L).Split(","))
                                VtxLst.Add(PixPnt(TmpLst(0), TmpLst(1)))
                            Next
                            CurGrp.DrawLines(CurPen, VtxLst.ToArray)
                        Case "R" ' Draw a rectangle
                            ' Form "R|E1|N1|E2|N2|A,R,G,B" with an optional seventh fill field;
                            ' the corners become integer Points. Location takes X from the first
                            ' corner and Y from the second, so the first must be lower-left and
                            ' the second upper-right, because screen Y grows downward.
                            Dim Pnt1 As New Point(APX(OpsLst(1)), APY(OpsLst(2)))
                            Dim Pnt2 As New Point(APX(OpsLst(3)), APY(OpsLst(4)))
                            Dim PtnLoc As New Point(Pnt1.X, Pnt2.Y)
                            Dim PtnSiz As New Size(Math.Abs(Pnt2.X - Pnt1.X), Math.Abs(Pnt2.Y - Pnt1.Y))
                            Dim Rect As New Rectangle(PtnLoc, PtnSiz)
                            Dim TmpLst As New List(Of String)(OpsLst(5).Split(","))
                            Using Pen As New Pen(Color.FromArgb(TmpLst(0), TmpLst(1), TmpLst(2), TmpLst(3)))
                                ' The fill is drawn before the outline so the border stays visible
                                ' on top of it.
                                If OpsLst.Count = 7 Then
                                    Dim LstTmp As New List(Of String)(OpsLst(6).Split(","))
                                    Using MyBrush As New SolidBrush(Color.FromArgb(LstTmp(0), LstTmp(1), LstTmp(2), LstTmp(3)))
                                        CurGrp.FillRectangle(MyBrush, Rect)
                                    End Using
                                End If
                                CurGrp.DrawRectangle(Pen, Rect)
                            End Using
                        Case "S" ' Set pen colour & size
                            ' Form "S|A|R|G|B|width"; each field converts to Byte, so values must
                            ' be 0 to 255. The new pen and brush apply to every later command in
                            ' this pass.
                            Dim CurA As Byte = OpsLst(1)
                            Dim CurR As Byte = OpsLst(2)
                            Dim CurG As Byte = OpsLst(3)
                            Dim CurB As Byte = OpsLst(4)
                            Dim CurS As Byte = OpsLst(5)
                            PenCol = Color.FromArgb(CurA, CurR, CurG, CurB)
                            ' The old pen and brush are disposed before being replaced so each
                            ' redraw holds only one of each.
                            CurPen.Dispose()
                            CurBrush.Dispose()
                            CurPen = New Pen(PenCol, CurS)
                            CurBrush = New SolidBrush(PenCol)
                        ' Form "T|E|N|half": draws a cross centred on the point, with arms of
                        ' "half" pixels.
                        Case "T"
                            Dim CRad As Single = OpsLst(3)
                            Dim CXLoc As Single = APX(OpsLst(1))
                            Dim CYLoc As Single = APY(OpsLst(2))
                            CurGrp.DrawLine(CurPen, CXLoc - CRad, CYLoc, CXLoc + CRad, CYLoc)
                            CurGrp.DrawLine(CurPen, CXLoc, CYLoc - CRad, CXLoc, CYLoc + CRad)
                    End Select
                Next
                CurPen.Dispose()
                CurBrush.Dispose()
            End Using
        End If
    End Sub

    Public Sub ResizeAll(PicPan As Panel)
        ' A minimised or zero-sized panel is skipped because AdjustRatio divides by its width and
        ' height.
        If PicPan.Width <= 0 OrElse PicPan.Height <= 0 Then Return
        PixWid = PicPan.Width
        PixHgt = PicPan.Height
        ' Fits the current world corners into the new panel size, keeping the centre and a shared
        ' scale for both axes.
        AdjustRatio(PicPan)
        RedrawAll(PicPan)
    End Sub

    ''' <summary>
    ''' Corners are in world units, lower-left then upper-right; it only sets the view and does not
    ''' repaint.
    ''' </summary>
    Public Sub SetWindow(PicPan As Panel, LLX As Double, LLY As Double, URX As Double, URY As Double)
        PixWid = PicPan.Width
        PixHgt = PicPan.Height
        PX1 = LLX
        PX2 = URX
        PY1 = LLY
        PY2 = URY
        AdjustRatio(PicPan)
        CanDrw = True
    End Sub

    ''' <summary>
    ''' Returns both axes in one call; N = PY2 maps to pixel row 0 and N = PY1 to PixHgt.
    ''' </summary>
    Public Function PixPnt(E As Double, N As Double) As PointF
        Dim Pnt As New PointF
        Pnt.X = PixWid * ((E - PX1) / MapWid)
        Pnt.Y = PixHgt * ((PY2 - N) / MapHgt)
        Return Pnt
    End Function

    Public Function APX(E As Double) As Single
        APX = PixWid * ((E - PX1) / MapWid)
    End Function

    Public Function APY(N As Double) As Single
        APY = PixHgt * ((PY2 - N) / MapHgt)
    End Function

    ''' <summary>
    ''' Inverse of APY; for example, Y = PixHgt gives PY1.
    ''' </summary>
    Public Function WPN(Y As Double) As Double
        WPN = PY2 - (Y / PixHgt) * MapHgt
    End Function

    Public Function WPE(X As Double) As Double
        WPE = PX1 + (X / PixWid) * MapWid
    End Function

    ''' <summary>
    ''' Example: a 200x100 panel with a window of 0..100 on both axes gives X1 = 0.5 and Y1 = 1, so
    ''' SclFac = 1. About the centre (50,50) this yields X -50..150 and Y 0..100, so the requested
    ''' area always fits, padded on the looser axis.
    ''' </summary>
    Private Sub AdjustRatio(PicPan As Panel)
        Dim X1 As Double = (PX2 - PX1) / PicPan.Width
        Dim Y1 As Double = (PY2 - PY1) / PicPan.Height
        If X1 > Y1 Then
            SclFac = X1
        Else
            SclFac = Y1
        End If
        Dim XOrg As Double = PX1 + (PX2 - PX1) * 0.5
        Dim YOrg As Double = PY1 + (PY2 - PY1) * 0.5
        PX1 = XOrg - (PicPan.Width * SclFac * 0.5)
        PX2 = XOrg + (PicPan.Width * SclFac * 0.5)
        PY1 = YOrg - (PicPan.Height * SclFac * 0.5)
        PY2 = YOrg + (PicPan.Height * SclFac * 0.5)
        MapWid = PX2 - PX1
        MapHgt = PY2 - PY1
    End Sub

End Module
