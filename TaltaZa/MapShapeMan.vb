' Declares the Windows Forms dialog's controls and private working state, and releases the
' designer's component container when the form is disposed. The controls are declared WithEvents,
' so handlers with Handles clauses attach as each field is assigned. The constructor builds the
' controls through InitializeComponent, so that call must come first. The fields hold datasets,
' name lists and drawing-database object ids as they are gathered.
Imports Teigha.DatabaseServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MapShapeMan
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Form dispose run even if releasing the components throws.
        Try
            ' Components are released only on an explicit Dispose call, and only when the
            ' container exists, since it stays Nothing if the form has no designer components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base call releases the Form's own resources, such as its window handle, whatever
            ' the outcome above.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets a handler declared with Handles bind automatically whenever one of these
    ''' fields is assigned.
    ''' </summary>
    Friend WithEvents ImpFil As ToolStripButton
    Friend WithEvents ImpOne As ToolStripSeparator
    Friend WithEvents PrpDel As ToolStripButton
    Friend WithEvents RevFld As DataGridView
    Friend WithEvents TabSet As TabPage
    Friend WithEvents TrnFrm As GroupBox
    Friend WithEvents TrnGrd As DataGridView
    Friend WithEvents TrnShp As DataGridViewTextBoxColumn
    Friend WithEvents TrnDat As DataGridViewTextBoxColumn
    Friend WithEvents TrnStr As ToolStrip
    Friend WithEvents TrnLod As ToolStripButton
    Friend WithEvents TrnSav As ToolStripButton
    Friend WithEvents TrnOne As ToolStripSeparator
    Friend WithEvents TrnAdd As ToolStripButton
    Friend WithEvents TrnDel As ToolStripButton
    Friend WithEvents ImpUpd As ToolStripButton
    Friend WithEvents ExpRgt As ToolStrip
    Friend WithEvents ExpCol As ToolStripButton
    Friend WithEvents ExpTre As TreeView
    Friend WithEvents ExpLyo As TableLayoutPanel
    Friend WithEvents ConMnu As ContextMenuStrip
    Friend WithEvents ConAll As ToolStripMenuItem
    Friend WithEvents ConNon As ToolStripMenuItem
    Friend WithEvents ExpSrt As ToolStripButton
    Friend WithEvents ExpOne As ToolStripSeparator
    Friend WithEvents ExpChd As ToolStripButton
    Friend WithEvents ExpChp As ToolStripButton
    Friend WithEvents ExpChl As ToolStripButton
    Friend WithEvents ExpTwo As ToolStripSeparator
    Friend WithEvents ExpGrd As DataGridView
    Friend WithEvents ExpLft As ToolStrip
    Friend WithEvents ExpLbl As ToolStripLabel
    Friend WithEvents ExpSrc As ToolStripComboBox
    Friend WithEvents ExpGrp As DataGridViewTextBoxColumn
    Friend WithEvents ExpCnt As DataGridViewTextBoxColumn
    Friend WithEvents ExpNum As ToolStripButton
    Friend WithEvents ExpAll As ToolStripButton
    Friend WithEvents ExpNon As ToolStripButton
    Friend WithEvents ExpInf As TableLayoutPanel
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents ExpBlo As TableLayoutPanel
    Friend WithEvents ExpSav As ToolStrip
    Friend WithEvents ExpNam As ToolStripButton
    Friend WithEvents ExpPrc As ToolStripButton
    Friend WithEvents ImpLyo As TableLayoutPanel
    Friend WithEvents RevVer As SplitContainer

#Region " Variables and constants "
    Private TblPre As String = "XD¦"
    Private IsInit As Boolean = True
    Private ObjKey As String = "MapShpMan"
    Private ImpDat As New DataSet
    Private ShpLst As New List(Of String)
    ''' <summary>
    ''' The default string comparer makes keys case-sensitive, and adding a key that already exists
    ''' throws.
    ''' </summary>
    Private LayDic As New Dictionary(Of String, ObjectId)
    ''' <summary>
    ''' The value is one below Integer.MaxValue.
    ''' </summary>
    Private BigPnt As Integer = 2147483646

    Private ExpSho As New List(Of String)
    ''' <summary>
    ''' Keys are enumerated in sorted order using the default string comparer, and each key maps to
    ''' its own list of object ids.
    ''' </summary>
    Private ExpDic As New SortedDictionary(Of String, List(Of ObjectId))
    Private ExpSub As New Dictionary(Of String, String)
    Private ExpSet As New DataSet
    ''' <summary>
    ''' ExpNod starts as Nothing, so any code that reads it must allow for no node being set.
    ''' </summary>
    Private ExpNod As TreeNode = Nothing

    Private RevDir As String = Nothing 'Revision directory
    Private RevExt As New List(Of Extents2d)

    Private TrnSmt As String = ""
#End Region

#Region " Form events "
    ''' <summary>
    ''' InitializeComponent must run before any control field is used, since until then every one of
    ''' them is Nothing.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

End Class
