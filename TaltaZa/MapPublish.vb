' Declares part of a Windows Forms dialog class: its child controls, private setting fields, the
' constructor and disposal. The constructor builds the controls through InitializeComponent, and
' Dispose releases the component container before handing off to the base form.
Imports System.ComponentModel
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Bricscad.Windows
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports Teigha.BoundaryRepresentation
Imports acApp = Bricscad.ApplicationServices.Application
Imports acWinApp = Bricscad.ApplicationServices.Application

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MapPublish
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, which stay Nothing until
    ''' InitializeComponent assigns them.
    ''' </summary>
    Friend WithEvents KmlNod As System.Windows.Forms.CheckBox
    Friend WithEvents KmlZip As System.Windows.Forms.RadioButton
    Friend WithEvents GeoSel As System.Windows.Forms.Button
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FilFlo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents GeoFno As System.Windows.Forms.RadioButton
    Friend WithEvents GeoFal As System.Windows.Forms.RadioButton
    Friend WithEvents GeoFda As System.Windows.Forms.RadioButton
    Friend WithEvents GeoFpv As System.Windows.Forms.NumericUpDown
    Friend WithEvents GeoFlb As System.Windows.Forms.Label
    Friend WithEvents GeoEdg As System.Windows.Forms.CheckBox
    Friend WithEvents OvrLbl As System.Windows.Forms.Label
    Friend WithEvents GeoOvr As System.Windows.Forms.ComboBox

    Private DwgCod As String = ""
    Private IsInit As Boolean = True
    Private MinZom, MaxZom As Integer
    Private ObjKey As String = "MapFilPub"
    ''' <summary>
    ''' Created with the form, so the list starts empty rather than Nothing.
    ''' </summary>
    Private OidLst As New List(Of ObjectId)
    Private FilKey As String = "MapPublish KML Settings"
    Private OvrCol As System.Drawing.Color = System.Drawing.Color.DarkBlue
    Private KmlSet As String = ""
    Private OrgCap As String = ""
    ''' <summary>
    ''' No initializer, so this stays Nothing until assigned.
    ''' </summary>
    Private SvyPts As List(Of SurveyPoint)

    ''' <summary>
    ''' InitializeComponent runs first so the control fields exist before any later setup uses them.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add your initialization code after InitializeComponent() call.
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally ensures the base form is disposed even if releasing the components throws.
        Try
            ' Only an explicit Dispose call passes True, and components is Nothing when the
            ' designer created none.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
