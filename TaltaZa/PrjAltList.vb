Imports System.IO
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Lists every survey point with its coordinates in the drawing system and in the alternate
''' system; the list can be saved as a comma separated file.
''' </summary>
Public Class PrjAltList

    Private Sub PrjAltList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "Alternate Coordinates - " & AppAltSys
        ' The alternate number format is worked out once for all rows. The drawing-system columns
        ' instead use AppPntDec decimals.
        Dim DwgSys As String = DwgCodeGet(), AltFmt As String = PrjCmdUtils.AltFormat
        ' GetAll opens each entity with ObjectId.GetObject, which works inside this top
        ' transaction. Nothing is changed, so the transaction is disposed without a commit.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            For Each SurPnt As SurveyPoint In Points.GetAll()
                Dim AltPnt As Point3d = Project.TransformPoint(DwgSys, AppAltSys, SurPnt.Location)
                ' Column order is name, northing, easting, alternate Y, alternate X, so the
                ' north-like value comes first in both systems.
                PntGrd.Rows.Add(SurPnt.Point, SurPnt.Northing.ToString("F" & AppPntDec), SurPnt.Easting.ToString("F" & AppPntDec),
                                AltPnt.Y.ToString(AltFmt, Globalization.CultureInfo.InvariantCulture), AltPnt.X.ToString(AltFmt, Globalization.CultureInfo.InvariantCulture))
            Next
        End Using
        EchoString(ActEdt, "DS> (" & PntGrd.Rows.Count & ") Points Listed, " & AppAltSys, True)
    End Sub

    Private Sub BtnSav_Click(sender As Object, e As EventArgs) Handles BtnSav.Click
        Using SavDlg As New SaveFileDialog With {.Filter = "Comma Separated (*.csv)|*.csv", .Title = "Save Alternate Coordinates"}
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            ' The header line is built from the grid's column headers, in their display order.
            Dim CsvLst As New List(Of String) From {String.Join(",", PntGrd.Columns.Cast(Of DataGridViewColumn).Select(Function(CurCol) CurCol.HeaderText))}
            For Each CurRow As DataGridViewRow In PntGrd.Rows
                ' Cell values are joined as they stand, so each line holds the grid's text
                ' separated by commas.
                CsvLst.Add(String.Join(",", CurRow.Cells.Cast(Of DataGridViewCell).Select(Function(CurCel) CurCel.Value)))
            Next
            ' WriteAllLines replaces any existing file of that name.
            File.WriteAllLines(SavDlg.FileName, CsvLst)
            EchoString(ActEdt, "DS> Saved: " & SavDlg.FileName, True)
        End Using
    End Sub

End Class
