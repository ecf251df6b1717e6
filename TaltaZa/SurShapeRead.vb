' Builds a named TIN surface from a shapefile chosen on the form, then applies the drawing
' settings to it. Accept reads each record's parts into one point list and one break-line list,
' and only afterwards builds the surface from both. Changing the path refills the elevation field
' list from that file. Load restores the path, field and name from the registry under this form's
' key, and closing stores them again.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A TIN surface made from a shapefile: points become surface points, lines and polygon rings
''' break lines. Elevations are the shapes' Z, or the value of an elevation field (such as the
''' level of a contour line) when one is named.
''' </summary>
Partial Public Class SurShapeRead

#Region " Class Members "

    ''' <summary>
    ''' Registry key under which this form's last file path, elevation field and surface name are
    ''' kept.
    ''' </summary>
    Dim ObjKey As String = "SurShpRed"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If Not SurFormUtils.FileValid(ShpFil.Text, True) Then Exit Sub
        If GenStrings.IsInvalid(SurNam.Text) Then
            EchoString(ActEdt, "DS> Surface Name Missing!", True)
            Exit Sub
        End If
        Dim PntLst As New List(Of Point3d), BrkLst As New List(Of List(Of Point3d))
        Using ShpObj As New ShapeFile
            ShpObj.Open(ShpFil.Text)
            For RecIdx As Integer = 0 To ShpObj.Count - 1
                ' NaN stands for no field value, so the shape coordinates keep their own Z.
                Dim FldElv As Double = Double.NaN
                ' The field is checked per record, so a record without it keeps its shapes' Z even
                ' when a field is named.
                If GenStrings.IsValid(ElvFld.Text) AndAlso ShpObj.ReadData(RecIdx).ContainsKey(ElvFld.Text) Then
                    FldElv = GenStrings.ToDouble(ShpObj.ReadData(RecIdx)(ElvFld.Text))
                End If
                For Each PrtPts As List(Of Point3d) In ShpObj.ReadPoints(RecIdx)
                    If Not Double.IsNaN(FldElv) Then PrtPts = PrtPts.Select(Function(CurPnt) New Point3d(CurPnt.X, CurPnt.Y, FldElv)).ToList
                    ' Parts with no vertices are skipped; a single vertex is a surface point, and
                    ' two or more form a break line.
                    If PrtPts.Count = 1 Then PntLst.Add(PrtPts(0)) Else If PrtPts.Count > 1 Then BrkLst.Add(PrtPts)
                Next
            Next
        End Using
        EchoString(ActEdt, "DS> Shapefile [" & IO.Path.GetFileName(ShpFil.Text) & "] (" & PntLst.Count & ") Points, (" & BrkLst.Count & ") Break Lines", True)
        Dim TinSur As New TinSurface
        TinSur.Name = SurNam.Text.Trim
        TinSur.SetPoints(PntLst)
        TinSur.BreakLines = BrkLst
        TinSur.Build(True)
        ' Nothing is drawn when the build yields no triangles, and the form stays open so the
        ' inputs can be changed.
        If TinSur.Triangles(0.0).Count = 0 Then
            EchoString(ActEdt, "DS> Surface Not Created!", True)
            Exit Sub
        End If
        SurFormUtils.DrawSettings(TinSur.Name)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub ShpBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShpBrw.Click
        ShpFil.Text = SurFormUtils.BrowseFile(ShpFil.Text, New List(Of String) From {"ESRI Shapefile (*.shp)|*.shp"}, False)
    End Sub

    Private Sub ShpFil_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShpFil.TextChanged
        ' * The fields of the file are offered; none keeps the shapes' Z
        ElvFld.Items.Clear()
        ElvFld.Items.Add("")
        ' The list was cleared first, so a missing file or a non-.shp path leaves only the blank
        ' entry and never an earlier file's fields.
        If Not IO.File.Exists(ShpFil.Text) OrElse IO.Path.GetExtension(ShpFil.Text).ToUpper <> ".SHP" Then Exit Sub
        Using ShpObj As New ShapeFile
            ' EchoCmds is off here because this handler runs on every change of the path text.
            ShpObj.EchoCmds = False
            ShpObj.Open(ShpFil.Text)
            ElvFld.Items.AddRange(ShpObj.FieldList.Select(Function(CurFld) CurFld.FldNam).ToArray)
        End Using
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ShpFil", ShpFil.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ElvFld", ElvFld.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        ShpFil.Text = RegGetValue("TaltaZa", ObjKey, "ShpFil", "")
        ' The field is restored after the path, whose TextChanged has already refilled the list.
        ElvFld.Text = RegGetValue("TaltaZa", ObjKey, "ElvFld", "")
        SurNam.Text = RegGetValue("TaltaZa", ObjKey, "SurNam", "SHP")

    End Sub

#End Region ' AutoCAD Procedures

End Class
