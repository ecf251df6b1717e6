Imports DotNetSupp

''' <summary>
''' Edit the application settings in a property grid. The grid edits a copy of MapDefault's
''' settings: OK takes the copy over (each changed value is written to the registry), Cancel
''' drops it.
''' </summary>
Partial Public Class AppSetForm

#Region " Class Members "

    ''' <summary>
    ''' The copy of the settings the grid edits.
    ''' </summary>
    Dim EdtSet As New AppSetClass

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        MapDefault.Save(EdtSet)
        EchoString(ActEdt, "DS> Application Settings Saved", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' * Copy the current settings into the grid
        For Each SetPrp In GetType(AppSetClass).GetProperties
            SetPrp.SetValue(EdtSet, SetPrp.GetValue(MapDefault.Current))
        Next
        SetGrd.SelectedObject = EdtSet

    End Sub

#End Region ' AutoCAD Procedures

End Class
