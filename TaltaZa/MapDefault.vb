Option Explicit On

Imports System.Globalization
Imports DotNetSupp.GenRegistry

''' <summary>
''' The application settings: one AppSetClass instance (the object the settings grid edits), read
''' from the registry key HKCU\Software\AlreMex\TaltaZa\Settings on first use. A setting changed
''' through this module is written back to the same key at once.
''' </summary>
Public Module MapDefault

    ''' <summary>
    ''' Keeps the application settings in one shared AppSetClass object, built by Load the first
    ''' time any member of the module is used, and mirrors each change into the registry. Load fills
    ''' that object once: a stored registry value wins, then the defaults file beside the add-in,
    ''' and otherwise the class's own initial value remains. The typed properties below all read and
    ''' write that same object, each setter also storing its value at once, while Save copies a
    ''' whole edited instance into it. Values travel as invariant-culture text, so what Store writes
    ''' is what Load's conversion reads back.
    ''' </summary>
    Public ReadOnly Property Current As AppSetClass = Load()

    ''' <summary>
    ''' Reads every stored value into a new AppSetClass; values never stored take the working
    ''' default of AppDefaults.csv beside the add-in (Setting,Default), or else the class default.
    ''' A folder default (a setting ending in Fol) names a folder beside the add-in.
    ''' </summary>
    Private Function Load() As AppSetClass
        ' A fresh instance supplies the fallback for any setting that has neither a registry value
        ' nor a CSV default: whatever AppSetClass itself initialises it to.
        Dim AppSet As New AppSetClass
        ' Keyed by setting name; a setting missing from the file has no working default and falls
        ' back to the class default.
        Dim DefDic As New Dictionary(Of String, String)
        ' * The add-in's own folder (its code base, also when the loader runs a shadow copy)
        Dim DllFol As String = IO.Path.GetDirectoryName(New Uri(GetType(AppSetClass).Assembly.CodeBase).LocalPath)
        DotNetSupp.SupGenDictionary.ReadCsvFile(DefDic, IO.Path.Combine(DllFol, "AppDefaults.csv"), True)
        ' Each public property of AppSetClass is looked up by its own name, so a property name
        ' must match its registry value name and its CSV entry exactly.
        For Each SetPrp In GetType(AppSetClass).GetProperties
            ' Nothing as the fallback marks a value that was never stored, which is what lets the
            ' CSV default step in on the next line.
            Dim RegVal As Object = RegGetValue("TaltaZa", "Settings", SetPrp.Name, Nothing)
            ' A stored value wins over the CSV default. For a folder setting the default is joined
            ' to DllFol: a default of Symbols for GenSymFol becomes DllFol\Symbols, while a rooted
            ' default comes back unchanged from Path.Combine.
            If RegVal Is Nothing AndAlso DefDic.ContainsKey(SetPrp.Name) Then RegVal = If(SetPrp.Name.EndsWith("Fol"), IO.Path.Combine(DllFol, DefDic(SetPrp.Name)), DefDic(SetPrp.Name))
            If RegVal IsNot Nothing Then
                ' CSV defaults and the values Store writes are text, parsed here with the
                ' invariant culture, so 0.5 reads as one half on any locale. A value that can't be
                ' converted to the property's type throws, and the exception leaves Load and with
                ' it the initialisation of Current.
                SetPrp.SetValue(AppSet, System.Convert.ChangeType(RegVal, SetPrp.PropertyType, CultureInfo.InvariantCulture))
            End If
        Next
        ' Load is called only from the initialiser of Current, so registry changes made outside
        ' this module are not seen until the module is loaded again.
        Return AppSet
    End Function

    ''' <summary>
    ''' Every setting is written as text in the invariant culture, whatever its type, under the same
    ''' application and section names that Load reads, for example True or 0.25.
    ''' </summary>
    Private Sub Store(SetNam As String, SetVal As Object)
        RegPutValue("TaltaZa", "Settings", SetNam, System.Convert.ToString(SetVal, CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Each wrapper reads Current, and its setter changes Current before storing the value, so any
    ''' code holding Current sees the change at once.
    ''' </summary>
    Public Property AliLeaFmt As String
        Get
            Return Current.AliLeaFmt
        End Get
        Set(value As String)
            Current.AliLeaFmt = value : Store("AliLeaFmt", value)
        End Set
    End Property

    Public Property AliStaFmt As String
        Get
            Return Current.AliStaFmt
        End Get
        Set(value As String)
            Current.AliStaFmt = value : Store("AliStaFmt", value)
        End Set
    End Property

    ''' <summary>
    ''' Booleans are stored as True or False, which Convert.ChangeType parses back to the same
    ''' value.
    ''' </summary>
    Public Property DisDwgWrn As Boolean
        Get
            Return Current.DisDwgWrn
        End Get
        Set(value As Boolean)
            Current.DisDwgWrn = value : Store("DisDwgWrn", value)
        End Set
    End Property

    Public Property DisGlyTog As Boolean
        Get
            Return Current.DisGlyTog
        End Get
        Set(value As Boolean)
            Current.DisGlyTog = value : Store("DisGlyTog", value)
        End Set
    End Property

    Public Property GenBrgSpc As String
        Get
            Return Current.GenBrgSpc
        End Get
        Set(value As String)
            Current.GenBrgSpc = value : Store("GenBrgSpc", value)
        End Set
    End Property

    Public Property GenDatFol As String
        Get
            Return Current.GenDatFol
        End Get
        Set(value As String)
            Current.GenDatFol = value : Store("GenDatFol", value)
        End Set
    End Property

    Public Property GenDynUpd As Boolean
        Get
            Return Current.GenDynUpd
        End Get
        Set(value As Boolean)
            Current.GenDynUpd = value : Store("GenDynUpd", value)
        End Set
    End Property

    ''' <summary>
    ''' A Double round-trips through Store and Load: 0.25 is stored as 0.25 and parsed back with the
    ''' invariant culture, so a comma decimal separator in the user's locale plays no part.
    ''' </summary>
    Public Property GenMidOrd As Double
        Get
            Return Current.GenMidOrd
        End Get
        Set(value As Double)
            Current.GenMidOrd = value : Store("GenMidOrd", value)
        End Set
    End Property

    Public Property GenPntFol As String
        Get
            Return Current.GenPntFol
        End Get
        Set(value As String)
            Current.GenPntFol = value : Store("GenPntFol", value)
        End Set
    End Property

    Public Property GenSymFol As String
        Get
            Return Current.GenSymFol
        End Get
        Set(value As String)
            Current.GenSymFol = value : Store("GenSymFol", value)
        End Set
    End Property

    Public Property GenUseAzi As Boolean
        Get
            Return Current.GenUseAzi
        End Get
        Set(value As Boolean)
            Current.GenUseAzi = value : Store("GenUseAzi", value)
        End Set
    End Property

    Public Property GenWebFol As String
        Get
            Return Current.GenWebFol
        End Get
        Set(value As String)
            Current.GenWebFol = value : Store("GenWebFol", value)
        End Set
    End Property

    Public Property GeoBorBlk As String
        Get
            Return Current.GeoBorBlk
        End Get
        Set(value As String)
            Current.GeoBorBlk = value : Store("GeoBorBlk", value)
        End Set
    End Property

    Public Property GeoBorLay As String
        Get
            Return Current.GeoBorLay
        End Get
        Set(value As String)
            Current.GeoBorLay = value : Store("GeoBorLay", value)
        End Set
    End Property

    Public Property GeoBorScl As Single
        Get
            Return Current.GeoBorScl
        End Get
        Set(value As Single)
            Current.GeoBorScl = value : Store("GeoBorScl", value)
        End Set
    End Property

    Public Property GeoBorTag As String
        Get
            Return Current.GeoBorTag
        End Get
        Set(value As String)
            Current.GeoBorTag = value : Store("GeoBorTag", value)
        End Set
    End Property

    Public Property GeoCstFil As String
        Get
            Return Current.GeoCstFil
        End Get
        Set(value As String)
            Current.GeoCstFil = value : Store("GeoCstFil", value)
        End Set
    End Property

    Public Property HtmBakCol As String
        Get
            Return Current.HtmBakCol
        End Get
        Set(value As String)
            Current.HtmBakCol = value : Store("HtmBakCol", value)
        End Set
    End Property

    Public Property HtmBdrCol As String
        Get
            Return Current.HtmBdrCol
        End Get
        Set(value As String)
            Current.HtmBdrCol = value : Store("HtmBdrCol", value)
        End Set
    End Property

    Public Property HtmFntNam As String
        Get
            Return Current.HtmFntNam
        End Get
        Set(value As String)
            Current.HtmFntNam = value : Store("HtmFntNam", value)
        End Set
    End Property

    Public Property HtmFntSiz As String
        Get
            Return Current.HtmFntSiz
        End Get
        Set(value As String)
            Current.HtmFntSiz = value : Store("HtmFntSiz", value)
        End Set
    End Property

    Public Property HtmForCol As String
        Get
            Return Current.HtmForCol
        End Get
        Set(value As String)
            Current.HtmForCol = value : Store("HtmForCol", value)
        End Set
    End Property

    Public Property LblAreTpl As String
        Get
            Return Current.LblAreTpl
        End Get
        Set(value As String)
            Current.LblAreTpl = value : Store("LblAreTpl", value)
        End Set
    End Property

    Public Property LblCrvBot As String
        Get
            Return Current.LblCrvBot
        End Get
        Set(value As String)
            Current.LblCrvBot = value : Store("LblCrvBot", value)
        End Set
    End Property

    Public Property LblCrvMin As String
        Get
            Return Current.LblCrvMin
        End Get
        Set(value As String)
            Current.LblCrvMin = value : Store("LblCrvMin", value)
        End Set
    End Property

    Public Property LblCrvTop As String
        Get
            Return Current.LblCrvTop
        End Get
        Set(value As String)
            Current.LblCrvTop = value : Store("LblCrvTop", value)
        End Set
    End Property

    Public Property LblLeaCrd As String
        Get
            Return Current.LblLeaCrd
        End Get
        Set(value As String)
            Current.LblLeaCrd = value : Store("LblLeaCrd", value)
        End Set
    End Property

    Public Property LblLeaCrv As String
        Get
            Return Current.LblLeaCrv
        End Get
        Set(value As String)
            Current.LblLeaCrv = value : Store("LblLeaCrv", value)
        End Set
    End Property

    Public Property LblLeaLin As String
        Get
            Return Current.LblLeaLin
        End Get
        Set(value As String)
            Current.LblLeaLin = value : Store("LblLeaLin", value)
        End Set
    End Property

    Public Property LblLinBlk As String
        Get
            Return Current.LblLinBlk
        End Get
        Set(value As String)
            Current.LblLinBlk = value : Store("LblLinBlk", value)
        End Set
    End Property

    Public Property LblLinBot As String
        Get
            Return Current.LblLinBot
        End Get
        Set(value As String)
            Current.LblLinBot = value : Store("LblLinBot", value)
        End Set
    End Property

    Public Property LblLinMin As String
        Get
            Return Current.LblLinMin
        End Get
        Set(value As String)
            Current.LblLinMin = value : Store("LblLinMin", value)
        End Set
    End Property

    Public Property LblLinTop As String
        Get
            Return Current.LblLinTop
        End Get
        Set(value As String)
            Current.LblLinTop = value : Store("LblLinTop", value)
        End Set
    End Property

    Public Property LblLinVis As String
        Get
            Return Current.LblLinVis
        End Get
        Set(value As String)
            Current.LblLinVis = value : Store("LblLinVis", value)
        End Set
    End Property

    Public Property LblSizUpd As Boolean
        Get
            Return Current.LblSizUpd
        End Get
        Set(value As Boolean)
            Current.LblSizUpd = value : Store("LblSizUpd", value)
        End Set
    End Property

    Public Property LblSlpTpl As String
        Get
            Return Current.LblSlpTpl
        End Get
        Set(value As String)
            Current.LblSlpTpl = value : Store("LblSlpTpl", value)
        End Set
    End Property

    Public Property LblTxtOri As Boolean
        Get
            Return Current.LblTxtOri
        End Get
        Set(value As Boolean)
            Current.LblTxtOri = value : Store("LblTxtOri", value)
        End Set
    End Property

    Public Property PntDecTol As Integer
        Get
            Return Current.PntDecTol
        End Get
        Set(value As Integer)
            Current.PntDecTol = value : Store("PntDecTol", value)
        End Set
    End Property

    Public Property PntSizUpd As Boolean
        Get
            Return Current.PntSizUpd
        End Get
        Set(value As Boolean)
            Current.PntSizUpd = value : Store("PntSizUpd", value)
        End Set
    End Property

    Public Property PntSymNam As String
        Get
            Return Current.PntSymNam
        End Get
        Set(value As String)
            Current.PntSymNam = value : Store("PntSymNam", value)
        End Set
    End Property

    Public Property SurSptFmt As String
        Get
            Return Current.SurSptFmt
        End Get
        Set(value As String)
            Current.SurSptFmt = value : Store("SurSptFmt", value)
        End Set
    End Property

    Public Property UpdDatSrc As String
        Get
            Return Current.UpdDatSrc
        End Get
        Set(value As String)
            Current.UpdDatSrc = value : Store("UpdDatSrc", value)
        End Set
    End Property

    ''' <summary>
    ''' A Date is stored in the invariant culture's general format and read back by
    ''' Convert.ChangeType with the same culture, so it survives a change of the user's regional
    ''' settings.
    ''' </summary>
    Public Property UpdLstDat As Date
        Get
            Return Current.UpdLstDat
        End Get
        Set(value As Date)
            Current.UpdLstDat = value : Store("UpdLstDat", value)
        End Set
    End Property

    Public Property UpdNumDay As Integer
        Get
            Return Current.UpdNumDay
        End Get
        Set(value As Integer)
            Current.UpdNumDay = value : Store("UpdNumDay", value)
        End Set
    End Property

    ''' <summary>
    ''' Takes over the values of an edited copy of the settings (the settings dialog): each value
    ''' that differs is set and written to the registry, except UpdChkNow, which is not kept
    ''' between sessions.
    ''' </summary>
    Public Sub Save(NewSet As AppSetClass)
        ' Walks every public property of AppSetClass, not only the ones with a wrapper here, so
        ' each setting of the class is taken over.
        For Each SetPrp In GetType(AppSetClass).GetProperties
            Dim NewVal As Object = SetPrp.GetValue(NewSet)
            ' Object.Equals compares boxed values and strings by value, so an unchanged setting is
            ' neither set nor written; Nothing and an empty string count as different. Passing
            ' Current itself would find every value equal and store nothing.
            If Object.Equals(NewVal, SetPrp.GetValue(Current)) Then Continue For
            SetPrp.SetValue(Current, NewVal)
            ' UpdChkNow still reaches Current and so acts for the rest of the session, but with no
            ' stored value Load gives it its CSV or class default next time.
            If SetPrp.Name <> "UpdChkNow" Then Store(SetPrp.Name, NewVal)
        Next
    End Sub

    ''' <summary>The application name under which the plug-in's registry values are kept</summary>
    Public Const KeyApp As String = "TaltaZa"

End Module
