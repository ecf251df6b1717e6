' Runs a multi-page wizard that publishes the active drawing either as a KML/KMZ file or as an
' HTML map page built on Leaflet or Google Maps. On load it applies the editor theme, fills the
' font and override lists, and restores every option from the registry under ObjKey. It also
' reloads the last parameter file and lists the database layers, with their visibility shown as
' selection. Back and Next move between tab pages whose headers are hidden, and the route depends
' on which output option is checked. Finish runs one generator and closes the form, while OrgCap
' holds the base caption that each page change reuses.
Imports System.IO
Imports System.Windows

Imports Teigha.DatabaseServices

Imports DotNetSupp

Partial Public Class MapPublish
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Restores the wizard to its last-used state; IsInit is cleared only after every control has
    ''' been set.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Editor Base Form Behavior

        Dim CurForm As Control

        ' The dark palette is applied only when the active editor itself uses a dark theme;
        ' otherwise the designer colours stay.
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then
            CurForm = Me
            GenForms.SetDark(CurForm, AppSupport.AppUseBlu)
        End If

        ' The product prefix is added only outside the debugger, and OrgCap is captured afterwards
        ' so later captions include it.
        If Not Debugger.IsAttached Then
            Text = "TaltaZa " & Text
        End If
        OrgCap = Text
        Text = OrgCap & " - Begin"

        ' Set Controls

        For Each Fam As FontFamily In FontFamily.Families
            FntNam.Items.Add(Fam.Name)
        Next

        ' Offers the integers 0 through 255 as override choices.
        For Loop1 As Integer = 0 To 255
            GeoOvr.Items.Add(Loop1)
        Next

        ' Build the Objects Tab Lists

        BuildAllLayers()

        ' Hide the Notebook Tabs

        TabCon.ItemSize = New Drawing.Size(0, 1)
        ' A fixed item size of zero width and one pixel height collapses the tab headers, so pages
        ' change only through the Back and Next buttons.
        TabCon.SizeMode = TabSizeMode.Fixed

        ' Set the Control Defaults
        OutKml.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "OutKml", True)
        ' Each RegGetValue reads a named value under TaltaZa and ObjKey and falls back to the
        ' given default when it is absent, so a first run shows KML output checked and the two
        ' HTML outputs unchecked.
        OutLea.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "OutLea", False)
        OutGmp.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "OutGmp", False)

        GmpKey.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GmpKey", "")
        GmpOpt.SelectedIndex = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GmpOpt", 0)

        GeoUsd.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoUsd", False)
        GeoUsl.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoUsl", True)
        GeoEdg.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoEdg", False)
        GeoFno.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoFno", True)
        GeoFal.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoFal", False)
        GeoFda.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoFda", False)
        GeoFpv.Value = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoFpv", 50.0)
        GeoOvr.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoOvr", "0")

        ColAdj.Value = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ColAdj", 1.0)
        LinWid.Value = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LinWid", 1.0)

        LeaBak.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LeaBak", "<None>")
        FntNam.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "FntNam", "Arial")
        FntSiz.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "FntSiz", "12pt")

        ' Colours are stored as ARGB integers, and the default is the control's current colour, so
        ' on a first run the designer colour is kept.
        FtrBak.BackColor = Drawing.Color.FromArgb(GenRegistry.RegGetValue("TaltaZa", ObjKey, "FtrBak", FtrBak.BackColor.ToArgb))
        FtrFor.BackColor = Drawing.Color.FromArgb(GenRegistry.RegGetValue("TaltaZa", ObjKey, "FtrFor", FtrFor.BackColor.ToArgb))
        FtrHgt.Value = GenRegistry.RegGetValue("TaltaZa", ObjKey, "FtrHgt", 30)
        FtrTxt.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "FtrTxt", "")

        HdrBak.BackColor = Drawing.Color.FromArgb(GenRegistry.RegGetValue("TaltaZa", ObjKey, "HdrBak", HdrBak.BackColor.ToArgb))
        HdrFor.BackColor = Drawing.Color.FromArgb(GenRegistry.RegGetValue("TaltaZa", ObjKey, "HdrFor", HdrFor.BackColor.ToArgb))
        HdrHgt.Value = GenRegistry.RegGetValue("TaltaZa", ObjKey, "HdrHgt", 50)
        HdrTxt.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "HdrTxt", "<b>{FileName}</b><br>{LongDate}")

        IndBak.BackColor = Drawing.Color.FromArgb(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IndBak", IndBak.BackColor.ToArgb))
        IndFor.BackColor = Drawing.Color.FromArgb(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IndFor", IndFor.BackColor.ToArgb))
        IndWid.Value = GenRegistry.RegGetValue("TaltaZa", ObjKey, "IndWid", 10)
        IndZom.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "IndZom", "18")
        ShoNow.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ShoNow", True)
        ZomIni.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ZomIni", "16")

        KmlLnk.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "KmlLnk", True)
        KmlEmb.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "KmlEmb", False)
        KmlWid.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "KmlWid", "640")
        KmlHgt.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "KmlHgt", "480")
        KmlAsc.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "KmlAsc", True)
        KmlZip.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "KmlZip", False)
        KmlPrp.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "KmlPrp", True)
        KmlNod.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "KmlNod", False)

        ' Load the KML Parameter File

        KmlSet = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LstSet", "")
        ' KmlSet is the parameter file remembered from the last run, read with an empty default.
        LoadFile(KmlSet)

        ' Load the Visible Layers into the List

        Using Acttrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Each layer name is added and then selected when its dictionary value is True.
            For Each Dctkvp As KeyValuePair(Of String, Boolean) In SupExtDatabase.LayerVisDictionary(SupExtDatabase.ActDbs, True)
                Dim NewIdx As Integer = GeoLay.Items.Add(Dctkvp.Key)
                GeoLay.SetSelected(NewIdx, Dctkvp.Value)
            Next
        End Using

        ' Set the Drawing Code

        DwgCod = Project.DwgCodeGet

        ' Lets the form see key presses before the focused control does.
        KeyPreview = True
        IsInit = False

    End Sub

    ''' <summary>
    ''' Restoring the Checked values during load can raise this handler, which is how the Google
    ''' Maps controls and the default output name get their initial state.
    ''' </summary>
    Private Sub OutOptionChanged(sender As Object, e As EventArgs) Handles OutKml.CheckedChanged, OutGmp.CheckedChanged, OutLea.CheckedChanged, KmlAsc.CheckedChanged, KmlZip.CheckedChanged

        ' Set the Google Maps Controls
        GmpLb1.Enabled = OutGmp.Checked
        GmpKey.Enabled = OutGmp.Checked
        GmpBro.Enabled = OutGmp.Checked
        GmpLb2.Enabled = OutGmp.Checked
        GmpOpt.Enabled = OutGmp.Checked

        ' Set the Default Output File Name
        If OutKml.Checked Then
            ' KmlAsc picks the plain text extension, and otherwise the zipped one is used; for
            ' example, a drawing at C:\Plans\Site.dwg becomes C:\Plans\Site.kml or
            ' C:\Plans\Site.kmz.
            FilNam.Text = IO.Path.ChangeExtension(SupExtEditor.DwgFull(SupExtEditor.ActEdt), "." & IIf(KmlAsc.Checked, "kml", "kmz"))
        Else
            FilNam.Text = IO.Path.ChangeExtension(SupExtEditor.DwgFull(SupExtEditor.ActEdt), ".htm")
        End If
        If Debugger.IsAttached Then
            ' Under the debugger, output goes to a fixed test path that keeps the chosen
            ' extension.
            FilNam.Text = "D:\Temp\Test" & IO.Path.GetExtension(FilNam.Text)
        End If

    End Sub

    Private Sub PrgBak_Click(sender As Object, e As EventArgs) Handles PrgBak.Click

        ' Walks the same routes as PrgFor_Click in reverse, so any change to the forward routing
        ' must be mirrored here.
        Select Case TabCon.SelectedTab.Name
            Case "TabGeo"
                TabCon.SelectedTab = TabBeg                                 ' Option
                PrgBak.Enabled = False
            Case "TabLea"
                TabCon.SelectedTab = TabGeo                                 ' Geographic
            ' The HTML page follows the Leaflet page for Leaflet output and follows the geographic
            ' page for Google Maps; if neither is checked, the page does not change.
            Case "TabHtm"
                If OutLea.Checked Then
                    TabCon.SelectedTab = TabLea                             ' Leaflet
                ElseIf OutGmp.Checked Then
                    TabCon.SelectedTab = TabGeo                             ' Geographic
                End If
            Case "TabKml"
                TabCon.SelectedTab = TabGeo                                 ' Geographic
            ' Returns to whichever page led here and restores the Next caption that Finish
            ' replaced.
            Case "TabFin"
                If OutLea.Checked OrElse OutGmp.Checked Then
                    TabCon.SelectedTab = TabHtm                             ' Manual
                Else
                    TabCon.SelectedTab = TabKml
                End If
                PrgFor.Text = "Next >"
        End Select
        Text = OrgCap & " - " & TabCon.SelectedTab.Text

    End Sub

    ''' <summary>
    ''' Validates the current page, then advances; MsgTxt collects a validation message that keeps
    ''' the wizard on the current page.
    ''' </summary>
    Private Sub PrgFor_Click(sender As Object, e As EventArgs) Handles PrgFor.Click

        Dim MsgTxt As String = ""

        Select Case TabCon.SelectedTab.Name
            Case "TabBeg"
                ' Google Maps output cannot continue past the first page without an API key.
                If OutGmp.Checked Then
                    If GmpKey.Text.Length > 0 Then
                        TabCon.SelectedTab = TabGeo                             ' Geographic
                    Else
                        MsgTxt = "Google API Key Blank"
                    End If
                Else
                    TabCon.SelectedTab = TabGeo                                 ' Geographic
                End If
            Case "TabGeo"
                Dim IsOk As Boolean = True
                ' When GeoUsd is checked, OidLst must hold at least one object; And evaluates both
                ' sides, so OidLst must not be Nothing here.
                If GeoUsd.Checked And OidLst.Count = 0 Then
                    MsgTxt = "No Objects Selected"
                    IsOk = False
                End If
                If IsOk Then
                    If OutLea.Checked Then
                        TabCon.SelectedTab = TabLea                             ' Leaflet
                    ElseIf OutGmp.Checked Then
                        TabCon.SelectedTab = TabHtm                             ' Manual
                    Else
                        TabCon.SelectedTab = TabKml                             ' Files
                    End If
                End If
            ' Routes like the geographic page but without the object check.
            Case "TabPar"
                If OutLea.Checked Then
                    TabCon.SelectedTab = TabLea                                 ' Leaflet
                ElseIf OutGmp.Checked Then
                    TabCon.SelectedTab = TabHtm                                 ' Manual
                Else
                    TabCon.SelectedTab = TabKml                                 ' Files
                End If
            Case "TabLea"
                TabCon.SelectedTab = TabHtm                                     ' Manual
            Case "TabHtm", "TabKml"
                TabCon.SelectedTab = TabFin                                     ' Finish
                PrgFor.Text = "Finish"
            ' Both buttons are disabled before generating so the user cannot navigate or finish
            ' twice; KML takes priority over Google Maps, which takes priority over Leaflet.
            Case "TabFin"
                PrgBak.Enabled = False
                PrgFor.Enabled = False

                If OutKml.Checked Then
                    GenerateEarth()
                ElseIf OutGmp.Checked Then
                    GenerateMaps()
                ElseIf OutLea.Checked Then
                    GenerateLeaf()
                End If
                Close()

        End Select

        ' When GenStrings.IsValid rejects MsgTxt, meaning no message was set, the move succeeded,
        ' so Back is re-enabled and the caption shows the new page; otherwise the page stays and
        ' the message is shown.
        If Not GenStrings.IsValid(MsgTxt) Then
            PrgBak.Enabled = True
            Text = OrgCap & " - " & TabCon.SelectedTab.Text
        Else
            MsgBox(MsgTxt, MsgBoxStyle.Exclamation, Text)
        End If

    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ' Opens help for the topic identified by ObjKey, the same key that scopes this form's
        ' registry values.
        Call SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
