' Reads and writes triangulated surfaces: points as Point3d values, triangles and optional edges
' as 0-based index triples or pairs into the point list, plus header text and the
' east/north/elevation extents. Import picks a parser by file extension, fills the shared point,
' triangle, edge and extents fields, and sets the valid flag when that parser finishes. Export
' picks a writer by extension and writes those same fields back out. Both switch the thread
' culture to en-US while they run, so numbers parse and print with a period, and then restore it.
' The private helpers keep the extents in step with added points and cap list capacities against
' the bytes left in a stream.
Imports System.IO
Imports System.Math
Imports System.Xml

Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports DotNetSupp
Imports DotNetSupp.GenConvert
Imports DotNetSupp.GenStrings

Public Class TinFile
	''' <summary>
	''' One record of the .PNT companion file read by the .TIN importer; Point holds the point
	''' number as text and Description holds the trailing Int16 code as text.
	''' </summary>
	Private Structure SvyPoint
		Public Point As String
		Public Easting As Double
		Public Northing As Double
		Public Elevation As Double
		Public Description As String
	End Structure
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _CreNam As String = ""			'creator name
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _DesStr As String = ""			'surface description
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _PrjCod As String = ""			'project code
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _DatTim As Date = Now			'date and time of creation
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _EchRes As Boolean = True		'echo comments
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _EdgLst As New List(Of TinSupport.TinEdge)		'list of surface edges
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _TriLst As New List(Of TinSupport.TinTriangle)	'list of surface triangles
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _BndLst As New List(Of Integer)	'boundary point indices
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _PntLst As New List(Of Point3d)	'list of surface points
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _ValSur As Boolean = False		'valid surface
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _InsUni As Integer = 0			'starting surface units
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _MinEas As Double = Double.MaxValue	'minimum easting value
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _MinNor As Double = Double.MaxValue	'minimum northing value
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _MinElv As Double = Double.MaxValue	'minimum elevation value
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _MaxEas As Double = Double.MinValue	'maximum easting value
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _MaxNor As Double = Double.MinValue	'maximum northing value
	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private _MaxElv As Double = Double.MinValue	'maximum elevation value
	Public ReadOnly Property Boundary As List(Of Point3d)
		Get
			Dim BndPts As New List(Of Point3d)
			Dim NdeIdx As Integer
			For Each NdeIdx In _BndLst
				BndPts.Add(_PntLst(NdeIdx))
			Next
			Return BndPts
		End Get
	End Property
	Public Property Creator As String
		Get
			Return _CreNam
		End Get
		Set(value As String)
			_CreNam = value
		End Set
	End Property
	Public Property DateTime As Date
		Get
			Return _DatTim
		End Get
		Set(value As Date)
			_DatTim = value
		End Set
	End Property
	Public Property Description As String
		Get
			Return _DesStr
		End Get
		Set(value As String)
			_DesStr = value
		End Set
	End Property
	Public Property EchoOutput As Boolean
		Get
			Return _EchRes
		End Get
		Set(value As Boolean)
			_EchRes = value
		End Set
	End Property
	''' <summary>
	''' The getter returns the live list, so changes the caller makes go straight into the surface;
	''' the setter replaces the list reference.
	''' </summary>
	Public Property Edges As List(Of TinSupport.TinEdge)
		Get
			Return _EdgLst
		End Get
		Set(value As List(Of TinSupport.TinEdge))
			_EdgLst = value
		End Set
	End Property
	Public Property Extents As Extents3d
		Get
			Dim MaxPt As Point3d
			' Packs the six bound fields into one Extents3d, with easting as X, northing as Y and
			' elevation as Z.
			Dim MinPt As New Point3d(_MinEas, _MinNor, _MinElv)
			MaxPt = New Point3d(_MaxEas, _MaxNor, _MaxElv)
			Dim ExtRes As New Extents3d(MinPt, MaxPt)
			Return ExtRes
		End Get
		Set(value As Extents3d)
			' Copying the bounds back field by field lets a later UpdateExtents call widen from
			' these values rather than from the start values.
			_MinEas = value.MinPoint.X
			_MinNor = value.MinPoint.Y
			_MinElv = value.MinPoint.Z
			_MaxEas = value.MaxPoint.X
			_MaxNor = value.MaxPoint.Y
			_MaxElv = value.MaxPoint.Z
		End Set
	End Property
	Public ReadOnly Property IsValid As Boolean
		Get
			Return _ValSur
		End Get
	End Property
	Public Sub New()
		_InsUni = 0
	End Sub
	Public ReadOnly Property Points(LimExt As Extents3d) As List(Of Point3d)
		Get
			' Filters by easting and northing only, with both limits inclusive; elevation is
			' ignored, so a point at (5,5,999) passes a limit box from (0,0,0) to (10,10,0).
			Dim ExtPnt As New List(Of Point3d)
			Dim LimPnt As Point3d
			For Each LimPnt In _PntLst
				If LimPnt.Y >= LimExt.MinPoint.Y And LimPnt.Y <= LimExt.MaxPoint.Y Then
					If LimPnt.X >= LimExt.MinPoint.X And LimPnt.X <= LimExt.MaxPoint.X Then
						ExtPnt.Add(LimPnt)
					End If
				End If
			Next LimPnt
			Return ExtPnt
		End Get
	End Property
	Public Property Points As List(Of Point3d)
		Get
			' Like Edges, the getter hands out the live list rather than a new one.
			Return _PntLst
		End Get
		Set(value As List(Of Point3d))
			_PntLst = value
		End Set
	End Property
	Public ReadOnly Property PointCount As Integer
		Get
			Return _PntLst.Count
		End Get
	End Property
	Public Property ProjectCode As String
		Get
			Return _PrjCod
		End Get
		Set(value As String)
			_PrjCod = value
		End Set
	End Property
	Public Property Triangles As List(Of TinSupport.TinTriangle)
		Get
			Return _TriLst
		End Get
		Set(value As List(Of TinSupport.TinTriangle))
			_TriLst = value
		End Set
	End Property
	Public Property Units As Integer
		Get
			Return _InsUni
		End Get
		Set(value As Integer)
			_InsUni = value
		End Set
	End Property
	''' <summary>
	''' HdrOnl makes the .ITF, .MST and .TTM readers stop after the header; the other formats ignore
	''' it. The .ADF, .NET, .TIN, .TN3, .TS, .TTM and .XML readers append to whatever the point and
	''' triangle lists already hold, so only a fresh instance gives a surface made of the file's
	''' contents alone.
	''' </summary>
	Public Sub Import(FilNam As String, Optional HdrOnl As Boolean = False)
		Dim TmpTim As Date = Now
		If _EchRes Then
			SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Reading TIN File ... ", False)
			GenSystem.DoEvents()
		End If
		' Numbers are read with CDbl and the GenStrings converters, so the en-US culture fixes the
		' decimal separator to a period; the caller's culture is put back after the Select.
		Dim CurCul As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
		Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
		'
		'determine file format
		'
		Select Case IO.Path.GetExtension(FilNam).ToUpper
			' Whatever .ADF name was picked, data comes from four files in its folder: tdenv.adf
			' for the header, tnxy.adf for eastings and northings, tnz.adf for elevations and
			' tnod.adf for triangle vertex numbers.
			Case ".ADF"
				'
				'surface from ADF files
				'
				Dim FilTin As String
				Dim FilHgt As String
				Dim FilInd As String
				Dim FilFil As String
				Dim TinHdr As String
				Dim ExpFil As String
				TinHdr = ""
				ExpFil = IO.Path.GetDirectoryName(FilNam) & "\"
				FilTin = ExpFil & "tnxy.adf"
				FilHgt = ExpFil & "tnz.adf"
				FilInd = ExpFil & "tnod.adf"
				FilFil = ExpFil & "tdenv.adf"
				'check for file existence
				If Not IO.File.Exists(FilTin) Then
					TinHdr = "TNXY.ADF File Not Found!"
				End If
				If Not IO.File.Exists(FilHgt) Then
					TinHdr = "TNZ.ADF File Not Found!"
				End If
				If Not IO.File.Exists(FilInd) Then
					TinHdr = "TNOD.ADF File Not Found!"
				End If
				If Not IO.File.Exists(FilFil) Then
					TinHdr = "TDENV.ADF File Not Found!"
				End If
				If IsInvalid(TinHdr) Then
					'read header
					Dim NdeNum As Integer
					Dim NumTri As Integer
					Dim BasOff As Integer
					NdeNum = 0
					NumTri = 0
					BasOff = 0
					' Every header value passes through the Endian helpers before use. Of the
					' first seven Int32 values only the node count, triangle count and base offset
					' are kept; the elevation range read here filters nodes below, and the four
					' doubles set the plan extents.
					Using TrmBin As New BinaryReader(IO.File.Open(FilFil, IO.FileMode.Open, IO.FileAccess.Read))
						With TrmBin
							NdeNum = EndianInt32(.ReadInt32)	'node count
							NumTri = EndianInt32(.ReadInt32)	'triangle count
							.ReadInt32()
							.ReadInt32()
							.ReadInt32()
							.ReadInt32()
							BasOff = EndianInt32(.ReadInt32)	'base point offset
							_MinElv = EndianSingle(.ReadSingle)	'low elevation value
							_MaxElv = EndianSingle(.ReadSingle)	'high elevation value
							.BaseStream.Seek(4, IO.SeekOrigin.Current)	'skip four bytes
							_MinEas = EndianDouble(.ReadDouble)	'low easting value
							_MinNor = EndianDouble(.ReadDouble)	'low northing value
							_MaxEas = EndianDouble(.ReadDouble)	'high easting value
							_MaxNor = EndianDouble(.ReadDouble)	'high northing value
							'
							.BaseStream.Seek(32, IO.SeekOrigin.Current)	'skip thirty-two bytes
						End With
					End Using
					'read points
					Dim ExlNde As New List(Of Integer)
					Dim CinEas As Double
					Dim CinNor As Double
					Dim ElvVal As Single
					' The two point files are read in step: node N takes the Nth coordinate pair
					' from tnxy.adf and the Nth single from tnz.adf.
					Using TinBin As New BinaryReader(IO.File.Open(FilTin, IO.FileMode.Open, IO.FileAccess.Read))
						Using TnzBin As New BinaryReader(IO.File.Open(FilHgt, IO.FileMode.Open, IO.FileAccess.Read))
							For NdeIdx As Integer = 0 To NdeNum - 1
								CinEas = EndianDouble(TinBin.ReadDouble)	'easting value
								CinNor = EndianDouble(TinBin.ReadDouble)	'northing value
								ElvVal = EndianSingle(TnzBin.ReadSingle)	'elevation value
								' Nodes whose elevation lies outside the header range are not
								' added. Their file positions are kept so that every triangle
								' touching one is dropped below, and the later nodes renumbered.
								If GenDouble.Between(GenSingle.ToDouble(ElvVal), _MinElv, _MaxElv) Then
									_PntLst.Add(New Point3d(CinEas, CinNor, ElvVal))
								Else
									ExlNde.Add(NdeIdx)
								End If
							Next NdeIdx
						End Using
					End Using
					'read triangles
					Dim CurTri As TinSupport.TinTriangle
					Using NxtBin As New BinaryReader(IO.File.Open(FilInd, IO.FileMode.Open, IO.FileAccess.Read))
						With NxtBin
							For TriIdx As Integer = 0 To NumTri - 1
								' Vertex numbers in the file are 1-based. They are shifted to
								' 0-based first, and then by the header base offset and the count of
								' excluded nodes before them only after the exclusion check.
								CurTri.Id1 = CUInt(EndianInt32(.ReadInt32) - 1)	'first triangle vertex
								CurTri.Id2 = CUInt(EndianInt32(.ReadInt32) - 1)	'second triangle vertex
								CurTri.Id3 = CUInt(EndianInt32(.ReadInt32) - 1)	'third triangle vertex
								If Not ExlNde.Contains(CInt(CurTri.Id1)) Then
									If Not ExlNde.Contains(CInt(CurTri.Id2)) Then
										If Not ExlNde.Contains(CInt(CurTri.Id3)) Then
											' Example: with nodes 2 and 5 excluded and a base
											' offset of 0, file vertex 7 becomes 6 after the
											' 1-based shift, matches no excluded node, and has two
											' excluded nodes below it, so it ends as index 4.
											CurTri.Id1 = CUInt(CurTri.Id1 - BasOff - ExlNde.FindAll(Function(ExlIdx) ExlIdx < CurTri.Id1).Count)
											CurTri.Id2 = CUInt(CurTri.Id2 - BasOff - ExlNde.FindAll(Function(ExlIdx) ExlIdx < CurTri.Id2).Count)
											CurTri.Id3 = CUInt(CurTri.Id3 - BasOff - ExlNde.FindAll(Function(ExlIdx) ExlIdx < CurTri.Id3).Count)
											' Swapping the first and third vertex reverses the
											' order in which each triangle's corners are listed.
											GenSystem.SwapWith(CurTri.Id1, CurTri.Id3)
											_TriLst.Add(CurTri)
										End If
									End If
								End If
							Next TriIdx
						End With
					End Using
					' Reaching here marks the surface valid; the missing-file branch only prints
					' the message and leaves the flag as it was.
					_ValSur = True
				Else
					SupExtEditor.EchoString(SupExtEditor.ActEdt(), TinHdr, True)
				End If
			' Reads a STEP text file line by line, where each entity looks like '#number=TEXT'.
			' The map conversion supplies an offset added to each point, the first Cartesian point
			' list is parsed at once, and every other entity is held by number so the face set can
			' be matched to its point list in a second pass.
			Case ".IFC"
				'
				'IFC triangulated face set
				'
				Dim ImpNod As Boolean
				Dim ImpTrg As Boolean
				Dim EntNum As Integer
				Dim LinTxt As String
				Dim NewPnt As Point3d
				Dim SrcPnt As Point3d
				Dim XmlLst As List(Of String)
				Dim XmlGrp As Dictionary(Of Integer, String)
				Dim XmlPnt As Dictionary(Of Integer, List(Of Point3d))
				Dim XmlLin As String()
				EntNum = 0
				LinTxt = ""
				NewPnt = Nothing
				SrcPnt = Nothing
				XmlLst = New List(Of String)
				XmlGrp = New Dictionary(Of Integer, String)
				XmlPnt = New Dictionary(Of Integer, List(Of Point3d))
				XmlLin = IO.File.ReadAllLines(FilNam, Text.Encoding.Default)
				For LinNum As Integer = 0 To XmlLin.Length - 1
					LinTxt = XmlLin(LinNum)
					If LinTxt.Contains("=") Then
						' The entity number is the text between the first character and '=', so
						' '#42=...' gives 42.
						EntNum = GenStrings.ToInteger(LinTxt.Substring(1, LinTxt.IndexOf("=") - 1))
						LinTxt = LinTxt.Substring(LinTxt.IndexOf("=") + 1).Trim
						If LinTxt.ToUpper.StartsWith("IFCMAPCONVERSION") Then
							' Removes the 16-character entity name and the brackets, splits the
							' arguments on commas, passes them through RemoveStarts with '#', and
							' takes the first three remaining values as the offset.
							LinTxt = LinTxt.Substring(16).Replace("(", "").Replace(");", "")
							XmlLst = New List(Of String)(LinTxt.Split(","c))
							RemoveStarts(XmlLst, "#")
							SrcPnt = New Point3d(CDbl(XmlLst(0)), CDbl(XmlLst(1)), CDbl(XmlLst(2)))
						ElseIf LinTxt.ToUpper.StartsWith("IFCCARTESIANPOINTLIST3D") Then
							' Only the first point list is kept. Points are shifted by SrcPnt as
							' they are read, so a map conversion that appears later in the file is
							' not applied to them.
							If Not ImpNod Then
								' Example: '((1.,2.,3.),(4.,5.,6.));' after the 23-character name
								' becomes '1.,2.,3.|4.,5.,6.', one point per '|' group.
								LinTxt = LinTxt.Substring(23).Replace("((", "").Replace("));", "")
								LinTxt = LinTxt.Replace("),(", "|").Replace("(", "").Replace(")", "")
								XmlLst = New List(Of String)(LinTxt.Split("|"c))
								Dim PntLst As New List(Of Point3d)
								Dim CrdLst As New List(Of String)
								For Each XmlPntTmp As String In XmlLst
									CrdLst = New List(Of String)(XmlPntTmp.Split(","c))
									NewPnt = New Point3d(CDbl(CrdLst(0)) + SrcPnt.X, CDbl(CrdLst(1)) + SrcPnt.Y,
												CDbl(CrdLst(2)) + SrcPnt.Z)
									UpdateExtents(NewPnt)
									PntLst.Add(NewPnt)
								Next
								XmlPnt.Add(EntNum, PntLst)
								ImpNod = True
							End If
						Else
							' Renaming face sets to the 31-character network name lets one prefix
							' test and one Substring length handle both entity kinds in the second
							' pass.
							If LinTxt.Contains("IFCTRIANGULATEDFACESET") Then
								LinTxt = LinTxt.Replace("IFCTRIANGULATEDFACESET", "IFCTRIANGULATEDIRREGULARNETWORK")
							End If
							XmlGrp.Add(EntNum, LinTxt)
						End If
					End If
				Next LinNum
				XmlLin = Nothing
				'
				For Each XmlGrpCur As KeyValuePair(Of Integer, String) In XmlGrp
					EntNum = XmlGrpCur.Key
					LinTxt = XmlGrpCur.Value
					If LinTxt.ToUpper.StartsWith("IFCTRIANGULATEDIRREGULARNETWORK") AndAlso Not ImpTrg Then
						' Example: '(#5,$,$,((1,2,3),(2,3,4)),$);' becomes '#5|1,2,3|2,3,4', so
						' item 0 names the point list and each later item is one triangle of
						' 1-based indices.
						LinTxt = LinTxt.Substring(31).Replace(",$,$,(", "),").Replace("),$);", "")
						LinTxt = LinTxt.Replace("),(", "|").Replace("(", "").Replace(")", "")
						XmlLst = New List(Of String)(LinTxt.Split("|"c))
						Dim TmpIdx As Integer = GenStrings.ToInteger(XmlLst(0).Replace("#", ""))
						' A face set that refers to a point list other than the imported one is
						' skipped; after the first match ImpTrg stops later face sets, and the
						' matched list replaces the surface points.
						If XmlPnt.ContainsKey(TmpIdx) Then
							_PntLst = XmlPnt(TmpIdx)
							_TriLst = New List(Of TinSupport.TinTriangle)
							Dim CurTri As TinSupport.TinTriangle = Nothing
							For TriIdx As Integer = 1 To XmlLst.Count - 1
								Dim TmpVal As String = XmlLst(TriIdx)
								Dim TmpLst As New List(Of String)(TmpVal.Split(","c))
								CurTri.Id1 = CUInt(GenStrings.ToInteger(TmpLst(0)) - 1)
								CurTri.Id2 = CUInt(GenStrings.ToInteger(TmpLst(1)) - 1)
								CurTri.Id3 = CUInt(GenStrings.ToInteger(TmpLst(2)) - 1)
								_TriLst.Add(CurTri)
							Next TriIdx
							ImpTrg = True
						End If
					End If
				Next XmlGrpCur
				_ValSur = True
			' Binary layout: a 5-character version tag, four Int32 values (point count, triangle
			' count, data offset, project string length), the project string, then at the data
			' offset an optional extents block followed by 20-byte point records and 12-byte
			' triangle records.
			Case ".ITF"
				'
				'ITF surface format
				'
				Dim ItfVer As String
				Dim NdeNum As Integer
				Dim NumTri As Integer
				Dim DatOff As Integer
				Dim PrjLen As Integer
				Dim UnxNam As String
				Dim SrcEas As Double
				Dim SrcAlt As Single
				Dim SrcNor As Double
				Dim DimBnd As Extents3d
				Dim CurTri As TinSupport.TinTriangle
				Using ITFIO As New BinaryReader(IO.File.Open(FilNam, IO.FileMode.Open, IO.FileAccess.Read))
					With ITFIO
						.BaseStream.Seek(0, IO.SeekOrigin.Begin)	'beginning of file
						ItfVer = New String(.ReadChars(5))			'file version
						NdeNum = .ReadInt32							'number of surface points
						NumTri = .ReadInt32							'number of surface triangles
						DatOff = .ReadInt32							'offset to surface data
						PrjLen = .ReadInt32							'project string length
						' RecordCapacity limits the character count to the bytes left in the
						' stream, so a damaged length field cannot ask for more characters than
						' the file holds.
						UnxNam = New String(.ReadChars(RecordCapacity(PrjLen, 1, .BaseStream)))		'project string
						If UnxNam.Length < 20 Then						'less than 20 characters can only be the project code
							_PrjCod = UnxNam
						Else											'try to extract project code from the string
							_PrjCod = Project.EvaluatePrjString(UnxNam)
						End If
						' Seeking to the stored offset skips any bytes between the project string
						' and the data; the exporter writes 21 plus the project length, which is
						' exactly where its string ends.
						.BaseStream.Seek(DatOff, IO.SeekOrigin.Begin)
						If ItfVer.ToUpper = "TIN02" Then
							'this version stores some of the header information
							_MinEas = .ReadDouble
							_MaxNor = .ReadDouble
							_MaxEas = .ReadDouble
							_MinNor = .ReadDouble
							_MinElv = .ReadSingle
							_MaxElv = .ReadSingle
						End If
						If Not HdrOnl Then
							' Each point record is 8 + 8 + 4 = 20 bytes, with elevation stored as
							' a single.
							_PntLst = New List(Of Point3d)(RecordCapacity(NdeNum, 20, .BaseStream))
							For NdeVal As Integer = 0 To NdeNum - 1
								SrcEas = .ReadDouble
								SrcNor = .ReadDouble
								SrcAlt = .ReadSingle
								_PntLst.Add(New Point3d(SrcEas, SrcNor, SrcAlt))
							Next NdeVal
							' Version TIN01 files carry no extents, so they are derived from the
							' points; with HdrOnl set this step is skipped and the extents keep
							' their previous values.
							If ItfVer.ToUpper = "TIN01" Then
								'this version did not store the header information
								DimBnd = SupExtPoint3d.Extents(_PntLst)
								_MinEas = DimBnd.MinPoint.X
								_MaxNor = DimBnd.MaxPoint.Y
								_MaxEas = DimBnd.MaxPoint.X
								_MinNor = DimBnd.MinPoint.Y
								_MinElv = DimBnd.MinPoint.Z
								_MaxElv = DimBnd.MaxPoint.Z
							End If
							' Triangle records are three UInt32 vertex indices that are already
							' 0-based, matching what the .ITF writer stores.
							_TriLst = New List(Of TinSupport.TinTriangle)(RecordCapacity(NumTri, 12, .BaseStream))
							CurTri = Nothing
							For NxtPnt As Integer = 0 To NumTri - 1
								CurTri.Id1 = .ReadUInt32
								CurTri.Id2 = .ReadUInt32
								CurTri.Id3 = .ReadUInt32
								_TriLst.Add(CurTri)
							Next NxtPnt
						End If
						.Close()
						_ValSur = True
					End With
				End Using
			' Two layouts share this extension: files starting with 'MST02' are read as a stream,
			' and anything else is treated as the older fixed-record layout read through the
			' Visual Basic file functions.
			Case ".MST"
				'
				'TaltaZa internal format
				'
				Dim TinHdr As String
				Dim DesLen As Short
				Dim NdeNum As Integer
				Dim NumTri As Integer
				Dim DatStr As String
				Dim SrcEas As Double
				Dim SrcNor As Double
				Dim SrcAlt As Double
				Dim CurTri As TinSupport.TinTriangle
				Using MtrBin As New BinaryReader(IO.File.OpenRead(FilNam), Text.Encoding.ASCII)
					TinHdr = New String(MtrBin.ReadChars(5))
					If TinHdr = "MST02" Then
						' Layout: Int16 description length and its ASCII characters, a
						' 14-character yyyyMMddHHmmss stamp, six doubles for the extents (min E,
						' N, Z then max E, N, Z), an Int32 point count with 24-byte points, then
						' an Int32 triangle count with three UInt32 indices each; this mirrors the
						' .MST writer in Export.
						DesLen = MtrBin.ReadInt16
						_DesStr = New String(MtrBin.ReadChars(DesLen))
						DatStr = New String(MtrBin.ReadChars(14))
						_DatTim = GenStrings.ToDate(DatStr)
						_MinEas = MtrBin.ReadDouble
						_MinNor = MtrBin.ReadDouble
						_MinElv = MtrBin.ReadDouble
						_MaxEas = MtrBin.ReadDouble
						_MaxNor = MtrBin.ReadDouble
						_MaxElv = MtrBin.ReadDouble
						NdeNum = MtrBin.ReadInt32
						If Not HdrOnl Then
							_PntLst = New List(Of Point3d)(RecordCapacity(NdeNum, 24, MtrBin.BaseStream))
							For NdxRtr As Integer = 0 To NdeNum - 1
								SrcEas = MtrBin.ReadDouble
								SrcNor = MtrBin.ReadDouble
								SrcAlt = MtrBin.ReadDouble
								_PntLst.Add(New Point3d(SrcEas, SrcNor, SrcAlt))
							Next NdxRtr
							' Unlike the points, which get a new list, triangles are appended to
							' the existing list.
							NumTri = MtrBin.ReadInt32
							CurTri = Nothing
							For NdxRtr As Integer = 0 To NumTri - 1
								CurTri.Id1 = MtrBin.ReadUInt32
								CurTri.Id2 = MtrBin.ReadUInt32
								CurTri.Id3 = MtrBin.ReadUInt32
								_TriLst.Add(CurTri)
							Next NdxRtr
						End If
						MtrBin.Close()
						_ValSur = True
					Else
						'older record based version
						MtrBin.Close()
						Dim OldHed As TinSupport.OldHeader = Nothing
						Dim FleNum As Integer = FreeFile()
						FileOpen(FleNum, FilNam, Microsoft.VisualBasic.OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
						FileGet(FleNum, OldHed)
						SetVarsFromHeader(OldHed)
						If Not HdrOnl Then
							Dim CinPnt As Point3d = Nothing
							Dim CurEdg As TinSupport.TinEdge
							' Arrays are allocated only when the header tag matches and the three
							' counts are non-negative with a sum no larger than the file length in
							' bytes, which keeps a damaged header from sizing huge arrays.
							If OldHed.HdrStr = "TaltaZa Surface Tin" AndAlso OldHed.NumPts >= 0 AndAlso OldHed.NumEdg >= 0 AndAlso OldHed.NumTri >= 0 AndAlso CLng(OldHed.NumPts) + CLng(OldHed.NumEdg) + CLng(OldHed.NumTri) <= LOF(FleNum) Then
								Dim NewVtx(OldHed.NumPts - 1) As EntitySupp.PointX
								Dim OldEdg(OldHed.NumEdg - 1) As TinSupport.OldEdge
								Dim OldTri(OldHed.NumTri - 1) As TinSupport.OldTriangle
								' FileGet fills each array in turn from the current position, so
								' the vertex, edge and triangle blocks must follow the header in
								' that order.
								FileGet(FleNum, NewVtx, -1, False, False)
								FileGet(FleNum, OldEdg, -1, False, False)
								FileGet(FleNum, OldTri, -1, False, False)
								_PntLst = New List(Of Point3d)(OldHed.NumPts)
								For NxtPnt As Integer = 0 To OldHed.NumPts - 1
									CinPnt = New Point3d(NewVtx(NxtPnt).X, NewVtx(NxtPnt).Y, NewVtx(NxtPnt).Z)
									_PntLst.Add(CinPnt)
								Next NxtPnt
								_EdgLst = New List(Of TinSupport.TinEdge)(OldHed.NumEdg)
								For EdgNxt As Integer = 0 To OldHed.NumEdg - 1
									CurEdg.Id1 = CUInt(OldEdg(EdgNxt).Id1)
									CurEdg.Id2 = CUInt(OldEdg(EdgNxt).Id2)
									_EdgLst.Add(CurEdg)
								Next EdgNxt
								_TriLst = New List(Of TinSupport.TinTriangle)(OldHed.NumTri)
								For NxtPnt As Integer = 0 To OldHed.NumTri - 1
									CurTri.Id1 = CUInt(OldTri(NxtPnt).Id1)
									CurTri.Id2 = CUInt(OldTri(NxtPnt).Id2)
									CurTri.Id3 = CUInt(OldTri(NxtPnt).Id3)
									_TriLst.Add(CurTri)
								Next NxtPnt
							End If
						End If
						FileClose(FleNum)
						_ValSur = True
					End If
				End Using
			' Text file split by the section lines NODES, EDGES and TRIANGLES; each other line is
			' a record number followed by values for the current section. Nodes and edge endpoints
			' are 1-based in the file, and a triangle names three edge numbers, so edges must come
			' before the triangles that use them.
			Case ".NET"
				'
				'SurvCE .NET format
				'
				Dim CurDes As String
				Dim LinTmp As String
				Dim LinVal As List(Of String)
				Dim LinNum As Integer
				Dim SrcEas As Double
				Dim SrcNor As Double
				Dim SrcAlt As Double
				Dim SrcPnt As Point3d
				Dim EdgCur As TinSupport.TinEdge
				Dim EdgIdx As Integer
				Dim CurTri As TinSupport.TinTriangle
				CurDes = ""
				Dim DotVal As New List(Of String)({"NODES", "EDGES", "TRIANGLES"})
				Using DotTxt As New IO.StreamReader(FilNam, Text.Encoding.Default)
					While DotTxt.Peek >= 0
						LinTmp = DotTxt.ReadLine.Trim.ToUpper
						If DotVal.Contains(LinTmp) Then
							CurDes = LinTmp
						Else
							LinTmp = StripDouble(LinTmp)
							LinVal = New List(Of String)(LinTmp.Split(" "c))
							LinNum = CInt(LinVal(0))
							Select Case CurDes
								Case "NODES"
									SrcEas = CDbl(LinVal(1))
									SrcNor = CDbl(LinVal(2))
									SrcAlt = CDbl(LinVal(3))
									SrcPnt = New Point3d(SrcEas, SrcNor, SrcAlt)
									UpdateExtents(SrcPnt)
									_PntLst.Add(SrcPnt)
								Case "EDGES"
									EdgCur = Nothing
									EdgCur.Id1 = CUInt(CDbl(LinVal(1)) - 1)
									EdgCur.Id2 = CUInt(CDbl(LinVal(2)) - 1)
									' The third edge value is stored as 1 or 2; subtracting 1
									' gives 0 or 1, so 2 sets Int to True, matching the exporter,
									' which writes the flag plus 1.
									EdgCur.Int = CBool(CDbl(LinVal(3)) - 1)
									_EdgLst.Add(EdgCur)
								Case "TRIANGLES"
									Dim BndLst As New List(Of Integer)
									' Collects the distinct endpoints of the three listed edges;
									' three edges that form a triangle give exactly three nodes,
									' and a line yielding any other count is dropped.
									EdgIdx = 1
									Do
										EdgCur = _EdgLst(CInt(CDbl(LinVal(EdgIdx)) - 1))
										If Not BndLst.Contains(CInt(EdgCur.Id1)) Then
											BndLst.Add(CInt(EdgCur.Id1))
										End If
										If Not BndLst.Contains(CInt(EdgCur.Id2)) Then
											BndLst.Add(CInt(EdgCur.Id2))
										End If
										EdgIdx += 1
									Loop Until EdgIdx > 3
									If BndLst.Count = 3 Then
										Dim PntLst As New List(Of Point3d)
										PntLst.Add(_PntLst(BndLst(0)))
										PntLst.Add(_PntLst(BndLst(1)))
										PntLst.Add(_PntLst(BndLst(2)))
										' When Clockwise reports the corners as clockwise,
										' reversing the list flips their order, so the stored
										' triangles share the other winding.
										If SupExtPoint3d.Clockwise(PntLst) Then
											BndLst.Reverse()
										End If
										CurTri = Nothing
										CurTri.Id1 = CUInt(BndLst(0))
										CurTri.Id2 = CUInt(BndLst(1))
										CurTri.Id3 = CUInt(BndLst(2))
										_TriLst.Add(CurTri)
									End If
							End Select
						End If
					End While
					DotTxt.Close()
					_DesStr = "Imported .NET file " & FilNam
				End Using
				_ValSur = True
			' When a .PNT file of the same name sits beside it, triangles come from this file and
			' points from the .PNT file; without one, the file is read as a tagged record stream
			' instead.
			Case ".TIN"
				'
				'triangles file with separate points file
				'
				Dim FleNam As String
				Dim SvyNum As Integer
				Dim SvyLst As List(Of SvyPoint)
				Dim SvyPnt As SvyPoint
				Dim SvyEas As Double
				Dim SvyNor As Double
				Dim SvyAlt As Double
				Dim SvyPnm As Integer
				Dim SvyFnc As Short
				Dim FleNum As Integer
				Dim TinHdl As Integer
				Dim LinTmp As String
				Dim CinPnt As Point3d
				Dim CurTri As TinSupport.TinTriangle
				FleNam = IO.Path.ChangeExtension(FilNam, ".PNT")
				If IO.File.Exists(FleNam) Then
					' The .PNT file has a 30-byte header and 30-byte records (three doubles, an
					' Int32 point number and an Int16 code), so a 330-byte file gives 10 records.
					SvyNum = CInt((FileLen(FleNam) - 30) / 30)
					SvyLst = New List(Of SvyPoint)
					FleNum = FreeFile()
					FileOpen(FleNum, FleNam, Microsoft.VisualBasic.OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
					'throw away the first 30 bytes
					LinTmp = InputString(FleNum, 30)
					For TinNum As Integer = 0 To SvyNum - 1
						FileGet(FleNum, SvyEas)
						FileGet(FleNum, SvyNor)
						FileGet(FleNum, SvyAlt)
						FileGet(FleNum, SvyPnm)
						FileGet(FleNum, SvyFnc)
						SvyPnt = Nothing
						SvyPnt.Point = CStr(SvyPnm)
						SvyPnt.Northing = SvyNor
						SvyPnt.Easting = SvyEas
						SvyPnt.Elevation = SvyAlt
						SvyPnt.Description = SvyFnc.ToString
						SvyLst.Add(SvyPnt)
					Next TinNum
					FileClose(FleNum)
					For TinNum As Integer = 0 To SvyNum - 1
						' Points numbered 1 to 7 are skipped and triangle vertex numbers below
						' subtract 7, so point numbers must run on from 8 without gaps for the
						' indices to line up: point 8 becomes index 0, point 10 index 2.
						If CDbl(SvyLst(TinNum).Point) > 7 Then
							SvyPnt = SvyLst(TinNum)
							CinPnt = New Point3d(SvyPnt.Easting, SvyPnt.Northing, SvyPnt.Elevation)
							UpdateExtents(CinPnt)
							_PntLst.Add(CinPnt)
						End If
					Next TinNum
					'
					Dim DefEsp As Double
					Dim LstTri As Integer
					Dim FrtPnt As Integer
					Dim ColMid As Integer
					Dim ColMin As Integer
					LstTri = 0
					TinHdl = FreeFile()
					FileOpen(TinHdl, FilNam, Microsoft.VisualBasic.OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
					' Visual Basic file positions start at 1, so Seek 1 is the first byte; the
					' header holds a double, an Int32 and the six extents doubles in min E, min N,
					' max E, max N, min Z, max Z order.
					Seek(TinHdl, 1)
					FileGet(TinHdl, DefEsp)
					FileGet(TinHdl, LstTri)
					FileGet(TinHdl, _MinEas)
					FileGet(TinHdl, _MinNor)
					FileGet(TinHdl, _MaxEas)
					FileGet(TinHdl, _MaxNor)
					FileGet(TinHdl, _MinElv)
					FileGet(TinHdl, _MaxElv)
					' Triangle records start at byte 472 and are 31 bytes each: three Int32 vertex
					' numbers read here and 19 bytes discarded by InputString. The loop bound is
					' only a ceiling; the real stop is reaching the end of the file.
					Seek(TinHdl, 472)
					For TinNum As Integer = 1 To 1000000000
						FileGet(TinHdl, FrtPnt)
						FileGet(TinHdl, ColMid)
						FileGet(TinHdl, ColMin)
						' A triangle touching any of points 1 to 7 is left out; otherwise each
						' number is shifted down by 7 and then to 0-based.
						If FrtPnt > 7 And ColMid > 7 And ColMin > 7 Then
							CurTri = Nothing
							CurTri.Id1 = CUInt(FrtPnt - 7 - 1)
							CurTri.Id2 = CUInt(ColMid - 7 - 1)
							CurTri.Id3 = CUInt(ColMin - 7 - 1)
							_TriLst.Add(CurTri)
						End If
						LinTmp = InputString(TinHdl, 19)
						If Seek(TinHdl) >= LOF(TinHdl) Then Exit For
					Next TinNum
					FileClose(TinHdl)
					_ValSur = True
				Else
					'binary DTM record format
					Dim TinTxt As String
					Dim NdeVal As Integer
					Dim NdxRtr As Integer
					Dim LenVal As Integer
					Dim NxtAlt As Byte()
					Dim NewAlt As String
					Dim FleLen As Long
					Dim SrcEas As Double
					Dim SrcNor As Double
					Dim SrcAlt As Double
					Dim SrcPnt As Point3d
					Dim TriFlg As Byte
					Using MtrBin As New BinaryReader(IO.File.Open(FilNam, IO.FileMode.Open, IO.FileAccess.Read))
						With MtrBin
							Dim HdrByt As Byte() = .ReadBytes(4)
							TinTxt = Text.Encoding.ASCII.GetString(HdrByt)
							' Files that start with the 'TKPG' tag are not read, and the valid
							' flag is not set.
							If Not TinTxt.Equals("TKPG") Then
								.BaseStream.Seek(0, IO.SeekOrigin.Begin)
								While .PeekChar() <> -1
									NdeVal = .ReadByte
									NdxRtr = .ReadByte
									LenVal = .ReadByte
									Select Case NdeVal
										Case 0
											NxtAlt = .ReadBytes(254)
											NewAlt = Text.Encoding.ASCII.GetString(NxtAlt)
											NewAlt = NewAlt.Substring(0, LenVal).Replace(vbNullChar, "")
											If Not NewAlt.StartsWith("Carlson DTM") Then Exit While
										Case 1
											' Stepping back one byte makes the Int32 read cover
											' the length byte and the three after it; three
											' doubles then hold the coordinates.
											.BaseStream.Seek(-1, IO.SeekOrigin.Current)
											FleLen = .ReadInt32
											SrcEas = .ReadDouble
											SrcNor = .ReadDouble
											SrcAlt = .ReadDouble
											SrcPnt = New Point3d(SrcEas, SrcNor, SrcAlt)
											UpdateExtents(SrcPnt)
											_PntLst.Add(SrcPnt)
										Case 4
											.BaseStream.Seek(-1, IO.SeekOrigin.Current)
											CurTri = Nothing
											CurTri.Id1 = CUInt(.ReadInt32 - 1)
											CurTri.Id2 = CUInt(.ReadInt32 - 1)
											CurTri.Id3 = CUInt(.ReadInt32 - 1)
											TriFlg = .ReadByte
											_TriLst.Add(CurTri)
										Case Else
											' For other types the stream steps back one byte and
											' skips the number of bytes given by the second header
											' byte.
											.BaseStream.Seek(-1, IO.SeekOrigin.Current)
											.ReadBytes(NdxRtr)
									End Select
								End While
								_ValSur = True
							End If
							.Close()
						End With
					End Using
				End If
			' Only files whose first 256 characters begin with 'TIN TRIANGLES' in any case are
			' read. Each later line holds three vertices separated by spaces, each written as N, E
			' and Z values with apostrophes, which is the layout the .TN3 writer produces.
			Case ".TN3"
				'
				'ASCII triangles format
				'
				Dim FleNum As Integer
				Dim FirLin As String
				Dim HdrLin As String
				Dim LinTmp As String
				Dim LinVal As List(Of Point3d)
				Dim PrmDic As List(Of String)
				Dim PrmLst As List(Of String)
				Dim PrmVal As String
				Dim VtxNor As Double
				Dim VtxEas As Double
				Dim VtxElv As Double
				Dim NxtPnt As Point3d
				Dim CurTri As TinSupport.TinTriangle
				FleNum = FreeFile()
				FileOpen(FleNum, FilNam, Microsoft.VisualBasic.OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)
				FirLin = InputString(FleNum, 256)
				FileClose(FleNum)
				If FirLin.ToUpper.StartsWith("TIN TRIANGLES") Then
					Using TinTxt As New IO.StreamReader(FilNam, Text.Encoding.Default)
						HdrLin = TinTxt.ReadLine.Trim.ToUpper
						While TinTxt.Peek() >= 0
							LinVal = New List(Of Point3d)
							LinTmp = TinTxt.ReadLine.Trim.ToUpper
							' Removing the space after each N, E and Z joins the letter to its
							' number, so that splitting on spaces can give one token per vertex;
							' lines that give another token count are skipped.
							LinTmp = StripDouble(LinTmp.Replace("N ", "N").Replace("E ", "E").Replace("Z ", "Z"))
							PrmDic = New List(Of String)(LinTmp.Split(" "c))
							If PrmDic.Count = 3 Then
								For Each PrmPnt As String In PrmDic
									VtxNor = 0.0
									VtxEas = 0.0
									VtxElv = 0.0
									PrmLst = New List(Of String)(PrmPnt.ToUpper.Split(","c))
									For Each TriPnt As String In PrmLst
										TriPnt = TriPnt.Replace("'", "")
										PrmVal = TriPnt.Substring(0, 1)
										' Each comma-separated part is keyed by its first letter;
										' a coordinate missing from the line stays 0.
										Select Case PrmVal
											Case "N"
												VtxNor = GenStrings.ToDouble(TriPnt.Substring(1))
											Case "E"
												VtxEas = GenStrings.ToDouble(TriPnt.Substring(1))
											Case "Z"
												VtxElv = GenStrings.ToDouble(TriPnt.Substring(1))
										End Select
									Next TriPnt
									NxtPnt = New Point3d(VtxEas, VtxNor, VtxElv)
									UpdateExtents(NxtPnt)
									LinVal.Add(NxtPnt)
								Next PrmPnt
							End If
							' Vertices shared between triangles end up as one point, because each
							' triangle index is the position of the first equal point in the list.
							If LinVal.Count = 3 Then
								SupExtPoint3d.CheckAdd(_PntLst, LinVal(0))
								SupExtPoint3d.CheckAdd(_PntLst, LinVal(1))
								SupExtPoint3d.CheckAdd(_PntLst, LinVal(2))
								CurTri = Nothing
								CurTri.Id1 = CUInt(_PntLst.IndexOf(LinVal(0)))
								CurTri.Id2 = CUInt(_PntLst.IndexOf(LinVal(1)))
								CurTri.Id3 = CUInt(_PntLst.IndexOf(LinVal(2)))
								_TriLst.Add(CurTri)
							End If
						End While
						TinTxt.Close()
						_DesStr = "Imported ASCII .TN3 file " & FilNam
						_DatTim = Now
					End Using
					_ValSur = True
				ElseIf FirLin.ToUpper.StartsWith("TOPCON TN3") Then
				End If
			' Binary file tagged 'GEO_POINT TRMFIL,V1.0': counts at byte 80, records from byte
			' 100, 33-byte point records (type byte, two Int32 ids, then northing, easting and
			' elevation doubles) and 24-byte triangle records of six Int32 values whose last three
			' are 1-based vertex numbers.
			Case ".TRM"
				'
				'trimble TerraModel triangles format
				'
				Dim FleRad As Double
				Dim TmpStr As String
				Dim NewVtx As Integer
				Dim NewTri As Integer
				Dim LnTpVl As Integer
				Dim TnPntC As Integer
				Dim TxtRout As Integer
				Dim TnSvyC As Double
				Dim SrcEas As Double
				Dim SrcAlt As Double
				Dim CharCnt As Integer
				Dim LnPntC As Integer
				Dim PntNxt As Integer
				Dim CurTri As TinSupport.TinTriangle
				' Coordinates are multiplied by FleRad, which is 1.0 when the project unit value
				' is 6 and the other constant otherwise.
				FleRad = CDbl(IIf(Project.SystemDetails("").UniVal = 6, 1.0, 3.28083333))
				Using TrmBin As New BinaryReader(IO.File.Open(FilNam, IO.FileMode.Open, IO.FileAccess.Read))
					With TrmBin
						.BaseStream.Seek(0, IO.SeekOrigin.Begin)
						TmpStr = New String(.ReadChars(32))
						If TmpStr.StartsWith("GEO_POINT TRMFIL,V1.0") Then
							.BaseStream.Seek(80, IO.SeekOrigin.Begin)
							NewVtx = .ReadInt32		'number of vertices
							NewTri = .ReadInt32		'number of triangles
							.BaseStream.Seek(100, IO.SeekOrigin.Begin)	'skip header
							_PntLst = New List(Of Point3d)(RecordCapacity(NewVtx, 33, .BaseStream))
							_TriLst = New List(Of TinSupport.TinTriangle)(RecordCapacity(NewTri, 24, .BaseStream))
							For NdxRtr As Integer = 0 To NewVtx - 1
								LnTpVl = .ReadByte				'point type
								TnPntC = .ReadInt32				'id number
								TxtRout = .ReadInt32			'more id numbers
								TnSvyC = .ReadDouble * FleRad	'northing value
								SrcEas = .ReadDouble * FleRad	'easting value
								SrcAlt = .ReadDouble * FleRad	'elevation value
								_PntLst.Add(New Point3d(SrcEas, TnSvyC, SrcAlt))
								_MinEas = Min(_MinEas, SrcEas)
								_MinNor = Min(_MinNor, TnSvyC)
								_MinElv = Min(_MinElv, SrcAlt)
								_MaxEas = Max(_MaxEas, SrcEas)
								_MaxNor = Max(_MaxNor, TnSvyC)
								_MaxElv = Max(_MaxElv, SrcAlt)
							Next NdxRtr
							For NdxRtr As Integer = 0 To NewTri - 1
								LnTpVl = .ReadInt32			'line type
								TnPntC = .ReadInt32			'id number
								TxtRout = .ReadInt32
								CharCnt = .ReadInt32 - 1	'vertex points
								LnPntC = .ReadInt32 - 1		'vertex points
								PntNxt = .ReadInt32 - 1		'vertex points
								CurTri = Nothing
								Dim NewPnt As New List(Of Point3d)
								NewPnt.Add(_PntLst(CharCnt))
								NewPnt.Add(_PntLst(LnPntC))
								NewPnt.Add(_PntLst(PntNxt))
								' Triangles that Clockwise reports as clockwise get their first
								' and third vertex swapped, so for those the stored order is the
								' reverse of the file order.
								If Not SupExtPoint3d.Clockwise(NewPnt) Then
									CurTri.Id1 = CUInt(CharCnt)
									CurTri.Id2 = CUInt(LnPntC)
									CurTri.Id3 = CUInt(PntNxt)
								Else
									CurTri.Id1 = CUInt(PntNxt)
									CurTri.Id2 = CUInt(LnPntC)
									CurTri.Id3 = CUInt(CharCnt)
								End If
								_TriLst.Add(CurTri)
							Next NdxRtr
							_ValSur = True
						End If
						.Close()
					End With
				End Using
			' Text file whose first line carries the tag tested below; VRTX lines give an id
			' followed by X, Y and Z, and TRGL lines give three vertex ids.
			Case ".TS"
				'
				'GoCAD TSURF format
				'
				Dim LinTmp As String
				Dim LinVal As String
				Dim TmpVal As String
				Dim TmpLst As List(Of String)
				Dim SrcPnt As Point3d
				Dim CurTri As TinSupport.TinTriangle
				Using GcdTxt As New IO.StreamReader(FilNam, Text.Encoding.Default)
					GcdTxt.BaseStream.Seek(0, IO.SeekOrigin.Begin)
					LinTmp = GcdTxt.ReadLine.Trim.ToUpper
					If LinTmp.StartsWith("GOCAD TSURF") Then
						' Maps each file vertex id to its list index, so ids need not be
						' consecutive; a repeated VRTX id makes Add throw, and a TRGL id with no
						' VRTX line makes the lookup throw.
						Dim CnvLst As New Dictionary(Of Integer, Integer)
						Do While GcdTxt.Peek() >= 0
							LinVal = GcdTxt.ReadLine.Trim.ToUpper
							If LinVal.StartsWith("VRTX") Then
								TmpVal = LinVal.Substring(4).Trim
								TmpLst = New List(Of String)(TmpVal.Split(" "c))
								SrcPnt = New Point3d(CDbl(TmpLst(1)), CDbl(TmpLst(2)), CDbl(TmpLst(3)))
								CnvLst.Add(GenStrings.ToInteger(TmpLst(0)), _PntLst.Count)
								_PntLst.Add(SrcPnt)
								UpdateExtents(SrcPnt)
							ElseIf LinVal.StartsWith("TRGL") Then
								TmpVal = LinVal.Substring(4).Trim
								TmpLst = New List(Of String)(TmpVal.Split(" "c))
								CurTri = Nothing
								CurTri.Id1 = CUInt(CnvLst(GenStrings.ToInteger(TmpLst(0))))
								CurTri.Id2 = CUInt(CnvLst(GenStrings.ToInteger(TmpLst(1))))
								CurTri.Id3 = CUInt(CnvLst(GenStrings.ToInteger(TmpLst(2))))
								_TriLst.Add(CurTri)
							End If
						Loop
						GcdTxt.Close()
						_DesStr = "Imported GoCAD .TS file " & FilNam
						_DatTim = Now
						_ValSur = True
					End If
				End Using
			' Header: two version bytes, a 20-character type and a 32-character description, three
			' flag bytes, north and east offsets, the plan extents, four size bytes, then offset,
			' count and record length for the point, triangle, edge and extra blocks. Each block
			' is reached by seeking to its stored offset.
			Case ".TTM"
				'
				'TTM binary triangles format
				'
				Dim VerMaj As Byte
				Dim VerMin As Byte
				Dim FilTyp As String
				Dim DesTxt As String
				Dim HdrFl1 As Byte
				Dim HdrFl2 As Byte
				Dim HdrFl3 As Byte
				Dim NorOff As Double
				Dim EasOff As Double
				Dim CrdSiz As Byte
				Dim ElvSiz As Byte
				Dim TriSiz As Byte
				Dim NbrSiz As Byte
				Dim PntOff As Integer
				Dim PntCnt As Integer
				Dim PntRec As Integer
				Dim TriOff As Integer
				Dim TriCnt As Integer
				Dim TriRec As Integer
				Dim EdgOff As Integer
				Dim EdgCnt As Integer
				Dim EdgRec As Integer
				Dim ExtOff As Integer
				Dim ExtCnt As Integer
				Dim ExtRec As Integer
				Dim PntNor As Double
				Dim PntEas As Double
				Dim PntElv As Double
				Dim Vtx1 As Integer
				Dim Vtx2 As Integer
				Dim Vtx3 As Integer
				Dim Nbr1 As Integer
				Dim Nbr2 As Integer
				Dim Nbr3 As Integer
				Dim CurTri As TinSupport.TinTriangle
				Dim CurEdg As TinSupport.TinEdge
				Using TtmBin As New BinaryReader(IO.File.Open(FilNam, IO.FileMode.Open, IO.FileAccess.Read))
					With TtmBin
						VerMaj = .ReadByte
						VerMin = .ReadByte
						FilTyp = New String(.ReadChars(20))
						DesTxt = New String(.ReadChars(32))
						HdrFl1 = .ReadByte
						HdrFl2 = .ReadByte
						HdrFl3 = .ReadByte
						NorOff = .ReadDouble
						EasOff = .ReadDouble
						_MinNor = .ReadDouble
						_MinEas = .ReadDouble
						_MaxNor = .ReadDouble
						_MaxEas = .ReadDouble
						CrdSiz = .ReadByte
						ElvSiz = .ReadByte
						TriSiz = .ReadByte
						NbrSiz = .ReadByte
						PntOff = .ReadInt32
						PntCnt = .ReadInt32
						PntRec = .ReadInt16
						TriOff = .ReadInt32
						TriCnt = .ReadInt32
						TriRec = .ReadInt16
						EdgOff = .ReadInt32
						EdgCnt = .ReadInt32
						EdgRec = .ReadInt16
						ExtOff = .ReadInt32
						ExtCnt = .ReadInt32
						ExtRec = .ReadInt16
						' The header has no elevation range, so it is rebuilt from the points read
						' below.
						_MinElv = Double.MaxValue
						_MaxElv = Double.MinValue
						If Not HdrOnl Then
							'points
							.BaseStream.Seek(PntOff, IO.SeekOrigin.Begin)
							For PntIdx As Integer = 1 To PntCnt
								' CrdSiz picks singles or doubles for the stored north and east
								' values, which are relative to the header offsets; elevations are
								' absolute.
								Select Case CrdSiz
									Case 4
										PntNor = NorOff + .ReadSingle
										PntEas = EasOff + .ReadSingle
									Case 8
										PntNor = NorOff + .ReadDouble
										PntEas = EasOff + .ReadDouble
								End Select
								Select Case ElvSiz
									Case 4
										PntElv = .ReadSingle
									Case 8
										PntElv = .ReadDouble
								End Select
								_PntLst.Add(New Point3d(PntEas, PntNor, PntElv))
								_MinElv = Min(_MinElv, PntElv)
								_MaxElv = Max(_MaxElv, PntElv)
							Next PntIdx
							'triangles
							.BaseStream.Seek(TriOff, IO.SeekOrigin.Begin)
							For TriIdx As Integer = 1 To TriCnt
								Select Case TriSiz
									' Each triangle record has three vertex numbers and three
									' neighbour numbers of the same width; the neighbours are read
									' only to move the stream forward.
									Case 2
										Vtx1 = .ReadInt16
										Vtx2 = .ReadInt16
										Vtx3 = .ReadInt16
										Nbr1 = .ReadInt16
										Nbr2 = .ReadInt16
										Nbr3 = .ReadInt16
									Case 4
										Vtx1 = .ReadInt32
										Vtx2 = .ReadInt32
										Vtx3 = .ReadInt32
										Nbr1 = .ReadInt32
										Nbr2 = .ReadInt32
										Nbr3 = .ReadInt32
								End Select
								CurTri = Nothing
								CurTri.Id1 = CUInt(Vtx1 - 1)
								CurTri.Id2 = CUInt(Vtx2 - 1)
								CurTri.Id3 = CUInt(Vtx3 - 1)
								_TriLst.Add(CurTri)
							Next TriIdx
							'edges
							.BaseStream.Seek(EdgOff, IO.SeekOrigin.Begin)
							For EdgIdx As Integer = 1 To EdgCnt
								' Edge records are chosen by record length: 2 means two bytes and
								' 4 means two Int16 values.
								Select Case EdgRec
									Case 2
										Vtx1 = .ReadByte
										Vtx2 = .ReadByte
									Case 4
										Vtx1 = .ReadInt16
										Vtx2 = .ReadInt16
								End Select
								CurEdg = Nothing
								CurEdg.Id1 = CUInt(Vtx1 - 1)
								CurEdg.Id2 = CUInt(Vtx2 - 1)
								_EdgLst.Add(CurEdg)
							Next EdgIdx
							'extra records
							.BaseStream.Seek(ExtOff, IO.SeekOrigin.Begin)
							' Extra records are read only to move past them; their values are not
							' stored.
							For ExtIdx As Integer = 1 To ExtCnt
								Select Case ExtRec
									Case 16
										PntNor = NorOff + .ReadDouble
										PntEas = EasOff + .ReadDouble
									Case 18
										PntNor = NorOff + .ReadDouble
										PntEas = EasOff + .ReadDouble
										Vtx1 = .ReadInt16
								End Select
							Next ExtIdx
						End If
						.Close()
						_DatTim = Now
						_ValSur = True
					End With
				End Using
			' LandXML: the document element must be LandXML with exactly one Surfaces element, and
			' the points and faces of every Surface inside it are appended.
			Case ".XML"
				'
				'LandXML format
				'
				Dim XmlDoc As New XmlDocument
				' Clearing the resolver stops the loader from fetching external resources the
				' document refers to.
				XmlDoc.XmlResolver = Nothing
				XmlDoc.Load(FilNam)
				XmlDoc.Normalize()
				Dim XmlElm As XmlElement = XmlDoc.DocumentElement
				If XmlElm.Name = "LandXML" Then
					Dim XmlMgr As New XmlNamespaceManager(XmlDoc.NameTable)
					' The prefix 'lx' is bound to the document's own namespace so the XPath
					' queries work whatever default namespace the file declares.
					XmlMgr.AddNamespace("lx", XmlDoc.DocumentElement.NamespaceURI)
					Dim XmlNdeSur As XmlNodeList = XmlElm.SelectNodes(".//lx:Surfaces", XmlMgr)
					If XmlNdeSur.Count = 1 Then
						' Maps each point id attribute to its list index; one dictionary serves
						' every surface, so an id repeated across surfaces makes Add throw.
						Dim XmlGrp As New Dictionary(Of UInteger, UInteger)
						Dim XmlNdeNdx As UInteger
						Dim NewPnt As Point3d
						Dim CurTri As TinSupport.TinTriangle
						For Each XmlNsur As XmlNode In XmlNdeSur
							Dim XmlNdeRtr As XmlNodeList = XmlNsur.SelectNodes(".//lx:Surface", XmlMgr)
							For Each XmlNdeRot As XmlNode In XmlNdeRtr
								Dim XmlNpts As XmlNode = XmlNdeRot.SelectSingleNode(".//lx:Pnts", XmlMgr)
								For Each XmlPnt As XmlNode In XmlNpts
									XmlNdeNdx = CUInt(XmlPnt.Attributes.GetNamedItem("id").Value)
									Dim XmlLst As New List(Of String)(XmlPnt.InnerText.Trim.Split(" "c))
									' Point text is northing, easting, elevation, so items 1 and 0
									' are swapped into X and Y.
									NewPnt = New Point3d(CDbl(XmlLst(1)), CDbl(XmlLst(0)), CDbl(XmlLst(2)))
									XmlGrp.Add(XmlNdeNdx, CUInt(_PntLst.Count))
									UpdateExtents(NewPnt)
									_PntLst.Add(NewPnt)
								Next XmlPnt
								Dim XmlNfac As XmlNode = XmlNdeRot.SelectSingleNode(".//lx:Faces", XmlMgr)
								For Each XmlTri As XmlNode In XmlNfac
									Dim XmlTmp As String = XmlTri.InnerText.Trim
									Dim FacLst As New List(Of String)(XmlTmp.Split(" "c))
									CurTri = Nothing
									CurTri.Id1 = XmlGrp(CUInt(GenStrings.ToInteger(FacLst(0))))
									CurTri.Id2 = XmlGrp(CUInt(GenStrings.ToInteger(FacLst(1))))
									CurTri.Id3 = XmlGrp(CUInt(GenStrings.ToInteger(FacLst(2))))
									_TriLst.Add(CurTri)
								Next XmlTri
							Next XmlNdeRot
						Next XmlNsur
						_DatTim = Now
						_ValSur = True
					End If
				End If
		End Select
		Threading.Thread.CurrentThread.CurrentCulture = CurCul
		If _ValSur Then
			If _EchRes Then
				SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Reading TIN File ... " & Now.Subtract(TmpTim).TotalSeconds.ToString("0.000 Seconds"), True)
				GenSystem.DoEvents()
			End If
		ElseIf _EchRes Then
			SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Reading TIN File ... Error Occurred!", True)
			GenSystem.DoEvents()
		End If
	End Sub
	''' <summary>
	''' Chooses a writer by extension and returns True when one ran; an unknown extension writes
	''' nothing and returns False. Triangle indices are written 1-based where the matching reader
	''' subtracts 1 (.IFC, .NET, .TS, .TTM) and 0-based for .ITF, .MST and .XML.
	''' </summary>
	Public Function Export(FilNam As String, Optional FilOpt As Integer = 0) As Boolean
		Dim TmpTim As Date
		Dim ExpRes As Boolean = False
		TmpTim = Now
		If _EchRes Then
			SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Writing TIN Surface File ... ", False)
		End If
		Dim CurCul As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
		Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
		Select Case IO.Path.GetExtension(FilNam).ToUpper
			' One line per point as X,Y,Z; triangles are not written.
			Case ".CSV"
				Using CsvTxt As New IO.StreamWriter(FilNam, False, Text.Encoding.Default)
					For Each CurPnt As Point3d In _PntLst
						CsvTxt.WriteLine(String.Format("{0},{1},{2}", CurPnt.X, CurPnt.Y, CurPnt.Z))
					Next CurPnt
					CsvTxt.Close()
					ExpRes = True
				End Using
			' Minimal file: an empty HEADER section and one 3DFACE per triangle on layer 0. The
			' fourth corner (codes 13, 23, 33) repeats the third, which is how a three-sided face
			' is written.
			Case ".DXF"
				Using DxfTxt As New IO.StreamWriter(FilNam, False, Text.Encoding.Default)
					DxfTxt.WriteLine("  0")
					DxfTxt.WriteLine("SECTION")
					DxfTxt.WriteLine("  2")
					DxfTxt.WriteLine("HEADER")
					DxfTxt.WriteLine("  0")
					DxfTxt.WriteLine("ENDSEC")
					DxfTxt.WriteLine("  0")
					DxfTxt.WriteLine("SECTION")
					DxfTxt.WriteLine("  2")
					DxfTxt.WriteLine("ENTITIES")
					For Each CurTri As TinSupport.TinTriangle In _TriLst
						DxfTxt.WriteLine("  0")
						DxfTxt.WriteLine("3DFACE")
						DxfTxt.WriteLine("  8")
						DxfTxt.WriteLine("0")
						DxfTxt.WriteLine(" 10")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id1)).X.ToString)
						DxfTxt.WriteLine(" 20")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id1)).Y.ToString)
						DxfTxt.WriteLine(" 30")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id1)).Z.ToString)
						DxfTxt.WriteLine(" 11")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id2)).X.ToString)
						DxfTxt.WriteLine(" 21")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id2)).Y.ToString)
						DxfTxt.WriteLine(" 31")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id2)).Z.ToString)
						DxfTxt.WriteLine(" 12")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id3)).X.ToString)
						DxfTxt.WriteLine(" 22")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id3)).Y.ToString)
						DxfTxt.WriteLine(" 32")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id3)).Z.ToString)
						DxfTxt.WriteLine(" 13")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id3)).X.ToString)
						DxfTxt.WriteLine(" 23")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id3)).Y.ToString)
						DxfTxt.WriteLine(" 33")
						DxfTxt.WriteLine(_PntLst(CInt(CurTri.Id3)).Z.ToString)
					Next CurTri
					DxfTxt.WriteLine("  0")
					DxfTxt.WriteLine("ENDSEC")
					DxfTxt.WriteLine("  0")
					DxfTxt.WriteLine("EOF")
					DxfTxt.Close()
					ExpRes = True
				End Using
			' Writes an ISO 10303-21 file with IFC4 entities numbered from #1 upward; each index
			' variable records an entity's number so that later entities can refer to it, so
			' reordering the writes means updating those references.
			Case ".IFC"
				Dim EntNum As Integer
				Dim PrjGid As String
				Dim SitGid As String
				Dim RelGid As String
				Dim DatStr As String
				Dim UsrNam As String
				Dim AppStr As String
				Dim SrfNam As String
				Dim OrgIdx, AppIdx, Pt2Idx, Pt3Idx, Ax2Idx, Ax3Idx, CtxIdx, AxsIdx, BdyIdx As Integer
				Dim PsnIdx, Org2Idx, PaoIdx, OwnIdx, PrjIdx, UnaIdx As Integer
				Dim PntIdx, FacIdx, ShpIdx, PdsIdx, LocIdx, SitIdx, RelIdx As Integer
				EntNum = 1
				PrjGid = GenDateTime.GuidKey(False)
				SitGid = GenDateTime.GuidKey(False)
				RelGid = GenDateTime.GuidKey(False)
				DatStr = Now.ToString("yyyy-MM-dd")
				' The current user name from the host application goes into the IFCPERSON entity.
				UsrNam = CStr(Bricscad.ApplicationServices.Application.GetSystemVariable("USERNAME"))
				AppStr = "AlreMex TaltaZa " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & " (" & SupExtEditor.BitDepth(SupExtEditor.ActEdt()).ToString & "bit) for TaltaZa"
				SrfNam = IO.Path.GetFileNameWithoutExtension(FilNam).Replace(" ", "")
				Using IfcTxt As New IO.StreamWriter(FilNam, False, Text.Encoding.Default)
					IfcTxt.WriteLine("ISO-10303-21;")
					IfcTxt.WriteLine("HEADER;")
					IfcTxt.WriteLine("FILE_DESCRIPTION(('" & _DesStr & "'),'2;1');")
					IfcTxt.WriteLine("FILE_NAME('" & SrfNam & "','" & DatStr & "',(''),(''),'" & AppStr & "','','');")
					IfcTxt.WriteLine("FILE_SCHEMA(('IFC4'));")
					IfcTxt.WriteLine("ENDSEC;")
					IfcTxt.WriteLine("DATA;")
					OrgIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCORGANIZATION($,'AlreMex LLC',$,$,$);")
					EntNum += 1
					AppIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCAPPLICATION(#" & CStr(OrgIdx) & ",'TaltaZa','TaltaZa','');")
					EntNum += 1
					Pt2Idx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCCARTESIANPOINT((0.,0.));")
					EntNum += 1
					Pt3Idx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCCARTESIANPOINT((0.,0.,0.));")
					EntNum += 1
					Ax2Idx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCAXIS2PLACEMENT2D(#" & CStr(Pt2Idx) & ",$);")
					EntNum += 1
					Ax3Idx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCAXIS2PLACEMENT3D(#" & CStr(Pt3Idx) & ",$,$);")
					EntNum += 1
					CtxIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCGEOMETRICREPRESENTATIONCONTEXT($,'Model',3,1.E-05,#" & CStr(Ax3Idx) & ",$);")
					EntNum += 1
					AxsIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCGEOMETRICREPRESENTATIONSUBCONTEXT('Axis','Model',*,*,*,*,#" & CStr(CtxIdx) & ",$,.MODEL_VIEW.,$);")
					EntNum += 1
					BdyIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCGEOMETRICREPRESENTATIONSUBCONTEXT('Body','Model',*,*,*,*,#" & CStr(CtxIdx) & ",$,.MODEL_VIEW.,$);")
					EntNum += 1
					PsnIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCPERSON('" & UsrNam & "',$,$,$,$,$,$,$);")
					EntNum += 1
					Org2Idx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCORGANIZATION($,'AlreMex LLC',$,$,$);")
					EntNum += 1
					PaoIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCPERSONANDORGANIZATION(#" & CStr(PsnIdx) & ",#" & CStr(Org2Idx) & ",$);")
					EntNum += 1
					OwnIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCOWNERHISTORY(#" & CStr(PaoIdx) & ",#" & CStr(AppIdx) & ",$,$,$,$,$,1682076052);")
					EntNum += 1
					' InsUnits values 2 and 21 select a unit assignment built from
					' conversion-based foot, square foot, cubic foot, degree and pound units; any
					' other value gets metres and degrees.
					If SupExtEditor.InsUnits(SupExtEditor.ActEdt()) = 2 OrElse SupExtEditor.InsUnits(SupExtEditor.ActEdt()) = 21 Then
						Dim DimLen, SiLen, MsrLen, CnvLen As Integer
						Dim DimAra, SiAra, MsrAra, CnvAra As Integer
						Dim DimVol, SiVol, MsrVol, CnvVol As Integer
						Dim DimAng, SiAng, MsrAng, CnvAng As Integer
						Dim SiTim, DimMas, SiMas, MsrMas, CnvMas As Integer
						DimLen = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCDIMENSIONALEXPONENTS(1,0,0,0,0,0,0);")
						EntNum += 1
						SiLen = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSIUNIT(*,.LENGTHUNIT.,.MILLI.,.METRE.);")
						EntNum += 1
						MsrLen = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCMEASUREWITHUNIT(IFCREAL(304.8),#" & CStr(SiLen) & ");")
						EntNum += 1
						CnvLen = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCCONVERSIONBASEDUNIT(#" & CStr(DimLen) & ",.LENGTHUNIT.,'foot',#" & CStr(MsrLen) & ");")
						EntNum += 1
						DimAra = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCDIMENSIONALEXPONENTS(2,0,0,0,0,0,0);")
						EntNum += 1
						SiAra = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSIUNIT(*,.AREAUNIT.,.MILLI.,.SQUARE_METRE.);")
						EntNum += 1
						MsrAra = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCMEASUREWITHUNIT(IFCREAL(92903.04000000001),#" & CStr(SiAra) & ");")
						EntNum += 1
						CnvAra = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCCONVERSIONBASEDUNIT(#" & CStr(DimAra) & ",.AREAUNIT.,'square foot',#" & CStr(MsrAra) & ");")
						EntNum += 1
						DimVol = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCDIMENSIONALEXPONENTS(3,0,0,0,0,0,0);")
						EntNum += 1
						SiVol = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSIUNIT(*,.VOLUMEUNIT.,.MILLI.,.CUBIC_METRE.);")
						EntNum += 1
						MsrVol = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCMEASUREWITHUNIT(IFCREAL(28316846.592),#" & CStr(SiVol) & ");")
						EntNum += 1
						CnvVol = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCCONVERSIONBASEDUNIT(#" & CStr(DimVol) & ",.VOLUMEUNIT.,'cubic foot',#" & CStr(MsrVol) & ");")
						EntNum += 1
						DimAng = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCDIMENSIONALEXPONENTS(0,0,0,0,0,0,0);")
						EntNum += 1
						SiAng = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSIUNIT(*,.PLANEANGLEUNIT.,$,.RADIAN.);")
						EntNum += 1
						MsrAng = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCMEASUREWITHUNIT(IFCREAL(0.0174532925199433),#" & CStr(SiAng) & ");")
						EntNum += 1
						CnvAng = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCCONVERSIONBASEDUNIT(#" & CStr(DimAng) & ",.PLANEANGLEUNIT.,'degree',#" & CStr(MsrAng) & ");")
						EntNum += 1
						SiTim = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSIUNIT(*,.TIMEUNIT.,$,.SECOND.);")
						EntNum += 1
						DimMas = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCDIMENSIONALEXPONENTS(0,1,0,0,0,0,0);")
						EntNum += 1
						SiMas = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSIUNIT(*,.MASSUNIT.,$,.GRAM.);")
						EntNum += 1
						MsrMas = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCMEASUREWITHUNIT(IFCREAL(454.),#" & CStr(SiMas) & ");")
						EntNum += 1
						CnvMas = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCCONVERSIONBASEDUNIT(#" & CStr(DimMas) & ",.MASSUNIT.,'pound',#" & CStr(MsrMas) & ");")
						EntNum += 1
						UnaIdx = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCUNITASSIGNMENT((#" & CStr(CnvLen) & ",#" & CStr(CnvAra) & ",#" & CStr(CnvVol) & ",#" & CStr(CnvAng) & ",#" & CStr(SiTim) & ",#" & CStr(CnvMas) & "));")
						EntNum += 1
						PrjIdx = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCPROJECT('" & PrjGid & "',#" & CStr(OwnIdx) & ",'" & SrfNam & "',$,$,$,$,(#" & CStr(CtxIdx) & "),#" & CStr(UnaIdx) & ");")
						EntNum += 1
					Else
						Dim SiAng, DimAng, MsrAng, CnvAng, SiLen As Integer
						SiAng = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSIUNIT(*,.PLANEANGLEUNIT.,$,.RADIAN.);")
						EntNum += 1
						DimAng = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCDIMENSIONALEXPONENTS(0,0,0,0,0,0,0);")
						EntNum += 1
						MsrAng = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCMEASUREWITHUNIT(IFCRATIOMEASURE(0.0174532925199433),#" & CStr(SiAng) & ");")
						EntNum += 1
						CnvAng = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCCONVERSIONBASEDUNIT(#" & CStr(DimAng) & ",.PLANEANGLEUNIT.,'DEGREE',#" & CStr(MsrAng) & ");")
						EntNum += 1
						SiLen = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSIUNIT(*,.LENGTHUNIT.,$,.METRE.);")
						EntNum += 1
						UnaIdx = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCUNITASSIGNMENT((#" & CStr(CnvAng) & ",#" & CStr(SiLen) & "));")
						EntNum += 1
						PrjIdx = EntNum
						IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCPROJECT('" & PrjGid & "',#" & CStr(OwnIdx) & ",'" & SrfNam & "',$,$,$,$,(#" & CStr(CtxIdx) & "),#" & CStr(UnaIdx) & ");")
						EntNum += 1
					End If
					PntIdx = EntNum
					' Points go out in list order, so list position N is index N+1 in the face set
					' below; coordinates are absolute, and no map conversion is written.
					IfcTxt.Write("#" & CStr(EntNum) & "=IFCCARTESIANPOINTLIST3D((")
					For NdeIdx As Integer = 0 To _PntLst.Count - 1
						IfcTxt.Write("(")
						IfcTxt.Write(_PntLst(NdeIdx).X.ToString)
						IfcTxt.Write(",")
						IfcTxt.Write(_PntLst(NdeIdx).Y.ToString)
						IfcTxt.Write(",")
						IfcTxt.Write(_PntLst(NdeIdx).Z.ToString)
						IfcTxt.Write(")")
						If NdeIdx < _PntLst.Count - 1 Then
							IfcTxt.Write(",")
						End If
					Next NdeIdx
					IfcTxt.WriteLine("));")
					EntNum += 1
					FacIdx = EntNum
					' The face set takes the shape the .IFC reader expects after renaming: the
					' point list reference, two '$' fields, the triangle list, then a final '$'.
					IfcTxt.Write("#" & CStr(EntNum) & "=IFCTRIANGULATEDFACESET(#" & CStr(PntIdx) & ",$,$,(")
					For TriIdx As Integer = 0 To _TriLst.Count - 1
						IfcTxt.Write("(")
						IfcTxt.Write(_TriLst(TriIdx).Id1 + 1)
						IfcTxt.Write(",")
						IfcTxt.Write(_TriLst(TriIdx).Id2 + 1)
						IfcTxt.Write(",")
						IfcTxt.Write(_TriLst(TriIdx).Id3 + 1)
						IfcTxt.Write(")")
						If TriIdx < _TriLst.Count - 1 Then
							IfcTxt.Write(",")
						End If
					Next TriIdx
					IfcTxt.WriteLine("),$);")
					EntNum += 1
					ShpIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSHAPEREPRESENTATION(#" & CStr(BdyIdx) & ",'Body','Tessellation',(#" & CStr(FacIdx) & "));")
					EntNum += 1
					PdsIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCPRODUCTDEFINITIONSHAPE($,$,(#" & CStr(ShpIdx) & "));")
					EntNum += 1
					LocIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCLOCALPLACEMENT($,#" & CStr(Ax3Idx) & ");")
					EntNum += 1
					SitIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCSITE('" & SitGid & "',#" & CStr(OwnIdx) & ",'" & SrfNam & "',$,$,#" & CStr(LocIdx) & ",#" & CStr(PdsIdx) & ",$,$,$,$,$,$,$);")
					EntNum += 1
					RelIdx = EntNum
					IfcTxt.WriteLine("#" & CStr(EntNum) & "=IFCRELAGGREGATES('" & RelGid & "',#" & CStr(OwnIdx) & ",$,$,#" & CStr(PrjIdx) & ",(#" & CStr(SitIdx) & "));")
					EntNum += 1
					IfcTxt.WriteLine("ENDSEC;")
					IfcTxt.WriteLine("END-ISO-10303-21;")
					IfcTxt.Close()
					ExpRes = True
				End Using
			' Writes version tag 'tin02', which the reader upper-cases to TIN02; the data offset
			' is 21 plus the project length because the tag takes 5 bytes and the four Int32
			' fields 16. Example: project code 'ABC' gives offset 24.
			Case ".ITF"
				Using ItfBin As New BinaryWriter(IO.File.Open(FilNam, IO.FileMode.Create), Text.Encoding.ASCII)
					GenBinary.WriteString(ItfBin, "tin02", 5, False)
					GenBinary.WriteInt32(ItfBin, _PntLst.Count, 1)
					GenBinary.WriteInt32(ItfBin, _TriLst.Count, 1)
					GenBinary.WriteInt32(ItfBin, 21 + _PrjCod.Length, 1)
					GenBinary.WriteInt32(ItfBin, _PrjCod.Length, 1)
					GenBinary.WriteString(ItfBin, _PrjCod, 0, False)
					GenBinary.WriteDouble(ItfBin, _MinEas, 1)
					GenBinary.WriteDouble(ItfBin, _MaxNor, 1)
					GenBinary.WriteDouble(ItfBin, _MaxEas, 1)
					GenBinary.WriteDouble(ItfBin, _MinNor, 1)
					' Elevations are narrowed to singles here and in each point record, so
					' precision beyond a single does not survive a round trip.
					GenBinary.WriteSingle(ItfBin, CSng(_MinElv), 1)
					GenBinary.WriteSingle(ItfBin, CSng(_MaxElv), 1)
					For Each CurPnt As Point3d In _PntLst
						GenBinary.WriteDouble(ItfBin, CurPnt.X, 1)
						GenBinary.WriteDouble(ItfBin, CurPnt.Y, 1)
						GenBinary.WriteSingle(ItfBin, CSng(CurPnt.Z), 1)
					Next CurPnt
					For Each CurTri As TinSupport.TinTriangle In _TriLst
						GenBinary.WriteInt32(ItfBin, CInt(CurTri.Id1), 1)
						GenBinary.WriteInt32(ItfBin, CInt(CurTri.Id2), 1)
						GenBinary.WriteInt32(ItfBin, CInt(CurTri.Id3), 1)
					Next CurTri
					ItfBin.Close()
				End Using
				ExpRes = True
			' Mirror of the MST02 reader; the description length goes out as an Int16 and the date
			' as the 14 characters of the yyyyMMddHHmmss pattern.
			Case ".MST"
				Using MtrBin As New BinaryWriter(IO.File.Open(FilNam, IO.FileMode.Create), Text.Encoding.ASCII)
					MtrBin.Write(Text.Encoding.ASCII.GetBytes("MST02"))
					MtrBin.Write(GenConvert.CInt16(_DesStr.Length))
					MtrBin.Write(Text.Encoding.ASCII.GetBytes(_DesStr))
					MtrBin.Write(Text.Encoding.ASCII.GetBytes(_DatTim.ToString("yyyyMMddHHmmss")))
					MtrBin.Write(_MinEas)
					MtrBin.Write(_MinNor)
					MtrBin.Write(_MinElv)
					MtrBin.Write(_MaxEas)
					MtrBin.Write(_MaxNor)
					MtrBin.Write(_MaxElv)
					MtrBin.Write(GenConvert.CInt32(_PntLst.Count))
					For Each CurPnt As Point3d In _PntLst
						MtrBin.Write(CurPnt.X)
						MtrBin.Write(CurPnt.Y)
						MtrBin.Write(CurPnt.Z)
					Next CurPnt
					MtrBin.Write(GenConvert.CInt32(_TriLst.Count))
					For Each CurTri As TinSupport.TinTriangle In _TriLst
						MtrBin.Write(CurTri.Id1)
						MtrBin.Write(CurTri.Id2)
						MtrBin.Write(CurTri.Id3)
					Next CurTri
					MtrBin.Close()
				End Using
				ExpRes = True
			' Nodes and edges are numbered from 1, and each triangle line lists the numbers of the
			' edges along its sides; a side with no matching stored edge is written as 0, which
			' happens for every side when the edge list is empty.
			Case ".NET"
				Dim Lo1, Lo2, Lo3, Hi1, Hi2, Hi3 As Integer
				Dim EdgOne, EdgTwo, EdgThr, EdgLo, EdgHi As Integer
				Using NetTxt As New IO.StreamWriter(FilNam, False, Text.Encoding.Default)
					NetTxt.WriteLine("NODES")
					For NdeIdx As Integer = 0 To _PntLst.Count - 1
						NetTxt.WriteLine(String.Format("{0} {1} {2} {3}", NdeIdx + 1, _PntLst(NdeIdx).X, _PntLst(NdeIdx).Y, _PntLst(NdeIdx).Z))
					Next NdeIdx
					NetTxt.WriteLine("EDGES")
					For EdgIdx As Integer = 0 To _EdgLst.Count - 1
						' The edge flag is written as 1 for False and 2 for True, the inverse of
						' the reader's subtraction.
						NetTxt.WriteLine(String.Format("{0} {1} {2} {3}", EdgIdx + 1, _EdgLst(EdgIdx).Id1 + 1, _EdgLst(EdgIdx).Id2 + 1, GenBoolean.ToByte(_EdgLst(EdgIdx).Int) + 1))
					Next EdgIdx
					NetTxt.WriteLine("TRIANGLES")
					For TriIdx As Integer = 0 To _TriLst.Count - 1
						EdgOne = 0
						EdgTwo = 0
						EdgThr = 0
						' Each side is put in low-high order so it matches an edge whichever way
						' round its ends are stored. Example: triangle (7,3,5) gives sides 3-7,
						' 3-5 and 5-7.
						Lo1 = CInt(_TriLst(TriIdx).Id1)
						Hi1 = CInt(_TriLst(TriIdx).Id2)
						If Lo1 > Hi1 Then
							GenSystem.SwapWith(Lo1, Hi1)
						End If
						Lo2 = CInt(_TriLst(TriIdx).Id2)
						Hi2 = CInt(_TriLst(TriIdx).Id3)
						If Lo2 > Hi2 Then
							GenSystem.SwapWith(Lo2, Hi2)
						End If
						Lo3 = CInt(_TriLst(TriIdx).Id3)
						Hi3 = CInt(_TriLst(TriIdx).Id1)
						If Lo3 > Hi3 Then
							GenSystem.SwapWith(Lo3, Hi3)
						End If
						' A side matches an edge stored either way round; edges are numbered from
						' 1 as the reader takes them.
						For EdgIdx As Integer = 0 To _EdgLst.Count - 1
							EdgLo = Math.Min(_EdgLst(EdgIdx).Id1, _EdgLst(EdgIdx).Id2)
							EdgHi = Math.Max(_EdgLst(EdgIdx).Id1, _EdgLst(EdgIdx).Id2)
							If EdgLo = Lo1 Then
								If EdgHi = Hi1 Then
									EdgOne = EdgIdx + 1
								End If
							End If
							If EdgLo = Lo2 Then
								If EdgHi = Hi2 Then
									EdgTwo = EdgIdx + 1
								End If
							End If
							If EdgLo = Lo3 Then
								If EdgHi = Hi3 Then
									EdgThr = EdgIdx + 1
								End If
							End If
						Next EdgIdx
						NetTxt.WriteLine(String.Format("{0} {1} {2} {3}", TriIdx + 1, EdgOne, EdgTwo, EdgThr))
					Next TriIdx
					NetTxt.Close()
				End Using
				ExpRes = True
			Case ".TN3"
				Dim FmtStr As String
				Dim Pnt1, Pnt2, Pnt3 As Point3d
				' Matches the .TN3 reader: a header line, then one line per triangle with each
				' vertex written as N (Y), E (X) and Z followed by apostrophes.
				Using Tn3Txt As New IO.StreamWriter(FilNam, False, Text.Encoding.ASCII)
					Tn3Txt.WriteLine("TIN triangles")
					FmtStr = " N {0}',E {1}',Z {2}'    N {3}',E {4}',Z {5}'    N {6}',E {7}',Z {8}'    "
					For TriIdx As UInteger = 0 To CUInt(_TriLst.Count - 1)
						Pnt1 = _PntLst(CInt(_TriLst(CInt(TriIdx)).Id1))
						Pnt2 = _PntLst(CInt(_TriLst(CInt(TriIdx)).Id2))
						Pnt3 = _PntLst(CInt(_TriLst(CInt(TriIdx)).Id3))
						Tn3Txt.WriteLine(String.Format(FmtStr, Pnt1.Y, Pnt1.X, Pnt1.Z, Pnt2.Y, Pnt2.X, Pnt2.Z, Pnt3.Y, Pnt3.X, Pnt3.Z))
					Next TriIdx
					Tn3Txt.Close()
					ExpRes = True
				End Using
			' Writes the layout the .TTM reader expects: a header padded to byte 152, points as
			' north, east and elevation doubles relative to the extents centre, triangles as six
			' Int16 values (three 1-based vertices and three neighbour numbers from
			' TinGetNeighbors), edges as two Int16 values, and one 18-byte extra record.
			Case ".TTM"
				Dim CenPnt As Point3d = SupExtExtents3d.Center(Extents)
				Dim NeiLst As List(Of ComSurFileIO.TinNeighbor) = ComSurFileIO.TinGetNeighbors(_TriLst.ToArray)
				Dim FilTyp As String = ("TNL TIN DTM FILE" & StrDup(20, " ")).Substring(0, 20)
				If IsInvalid(_DesStr) Then
					_DesStr = IO.Path.GetFileNameWithoutExtension(FilNam)
				End If
				Dim DesTxt As String = (_DesStr & StrDup(32, " ")).Substring(0, 32)
				' Block offsets follow from the record sizes: with 100 points and 50 triangles,
				' triangles start at 152 + 2400 = 2552, edges at 2552 + 600 = 3152, and the extra
				' record at 3152 plus 4 bytes per edge.
				Dim TriOff As Integer = 152 + 24 * _PntLst.Count
				Dim EdgOff As Integer = TriOff + 12 * _TriLst.Count
				Dim ExtOff As Integer = EdgOff + 4 * _EdgLst.Count
				Dim NbrIdx As Integer
				Dim PadLen As Integer
				Using TtmBin As New BinaryWriter(IO.File.Open(FilNam, IO.FileMode.Create), Text.Encoding.ASCII)
					GenBinary.WriteByte(TtmBin, CByte(1), 1)
					GenBinary.WriteByte(TtmBin, CByte(0), 1)
					GenBinary.WriteString(TtmBin, FilTyp, 0, False)
					GenBinary.WriteString(TtmBin, DesTxt, 0, False)
					GenBinary.WriteByte(TtmBin, CByte(1), 1)
					GenBinary.WriteByte(TtmBin, CByte(1), 1)
					GenBinary.WriteByte(TtmBin, CByte(1), 1)
					' The header offsets are the centre of the current extents, and each point
					' below is written relative to it; the reader adds them back.
					GenBinary.WriteDouble(TtmBin, CenPnt.Y, 1)
					GenBinary.WriteDouble(TtmBin, CenPnt.X, 1)
					GenBinary.WriteDouble(TtmBin, _MinNor, 1)
					GenBinary.WriteDouble(TtmBin, _MinEas, 1)
					GenBinary.WriteDouble(TtmBin, _MaxNor, 1)
					GenBinary.WriteDouble(TtmBin, _MaxEas, 1)
					GenBinary.WriteByte(TtmBin, CByte(8), 1)
					GenBinary.WriteByte(TtmBin, CByte(8), 1)
					GenBinary.WriteByte(TtmBin, CByte(2), 1)
					GenBinary.WriteByte(TtmBin, CByte(2), 1)
					GenBinary.WriteInt32(TtmBin, 152, 1)
					GenBinary.WriteInt32(TtmBin, _PntLst.Count, 1)
					GenBinary.WriteInt16(TtmBin, CShort(24), 1)
					GenBinary.WriteInt32(TtmBin, TriOff, 1)
					GenBinary.WriteInt32(TtmBin, _TriLst.Count, 1)
					GenBinary.WriteInt16(TtmBin, CShort(12), 1)
					GenBinary.WriteInt32(TtmBin, EdgOff, 1)
					GenBinary.WriteInt32(TtmBin, _EdgLst.Count, 1)
					GenBinary.WriteInt16(TtmBin, CShort(4), 1)
					GenBinary.WriteInt32(TtmBin, ExtOff, 1)
					GenBinary.WriteInt32(TtmBin, 1, 1)
					GenBinary.WriteInt16(TtmBin, CShort(18), 1)
					' Pads from wherever the header ended up to byte 152, so the point block
					' starts at the offset written in the header.
					PadLen = CInt(152 - TtmBin.BaseStream.Position)
					GenBinary.WriteString(TtmBin, StrDup(PadLen, ControlChars.NullChar), 0, False)
					For Each CurPnt As Point3d In _PntLst
						GenBinary.WriteDouble(TtmBin, CurPnt.Y - CenPnt.Y, 1)
						GenBinary.WriteDouble(TtmBin, CurPnt.X - CenPnt.X, 1)
						GenBinary.WriteDouble(TtmBin, CurPnt.Z, 1)
					Next CurPnt
					NbrIdx = 0
					For Each CurTri As TinSupport.TinTriangle In _TriLst
						GenBinary.WriteInt16(TtmBin, CShort(CurTri.Id1 + 1), 1)
						GenBinary.WriteInt16(TtmBin, CShort(CurTri.Id2 + 1), 1)
						GenBinary.WriteInt16(TtmBin, CShort(CurTri.Id3 + 1), 1)
						GenBinary.WriteInt16(TtmBin, CShort(NeiLst(NbrIdx).Id1), 1)
						GenBinary.WriteInt16(TtmBin, CShort(NeiLst(NbrIdx).Id2), 1)
						GenBinary.WriteInt16(TtmBin, CShort(NeiLst(NbrIdx).Id3), 1)
						NbrIdx += 1
					Next CurTri
					For Each CurEdg As TinSupport.TinEdge In _EdgLst
						GenBinary.WriteInt16(TtmBin, CShort(CurEdg.Id1 + 1), 1)
						GenBinary.WriteInt16(TtmBin, CShort(CurEdg.Id2 + 1), 1)
					Next CurEdg
					' The extra record is built from the first triangle: the point TriObj(-1)
					' returns, relative to the centre, then the value 1; this needs at least one
					' triangle in the list.
					Dim FstTri As TinSupport.TinTriangle = _TriLst(0)
					Dim Pnt1 As Point3d = _PntLst(CInt(_TriLst(0).Id1))
					Dim Pnt2 As Point3d = _PntLst(CInt(_TriLst(0).Id2))
					Dim Pnt3 As Point3d = _PntLst(CInt(_TriLst(0).Id3))
					Dim TriObj As New Triangle(Pnt1, Pnt2, Pnt3, 0)
					Dim CtrPnt As Point3d = TriObj(-1)
					GenBinary.WriteDouble(TtmBin, CtrPnt.Y - CenPnt.Y, 1)
					GenBinary.WriteDouble(TtmBin, CtrPnt.X - CenPnt.X, 1)
					GenBinary.WriteInt16(TtmBin, CShort(1), 1)
					TtmBin.Close()
				End Using
				ExpRes = True
			Case ".TS"
				Using GcdTxt As New IO.StreamWriter(FilNam, False, Text.Encoding.Default)
					' Vertex ids are written as list position plus 1 and TRGL lines use the same
					' numbering, which the reader maps back through its id table.
					GcdTxt.WriteLine("GOCAD TSurf 1")
					GcdTxt.WriteLine("HEADER {")
					GcdTxt.WriteLine("name:" & IO.Path.GetFileNameWithoutExtension(FilNam))
					GcdTxt.WriteLine("}")
					GcdTxt.WriteLine("TFACE")
					For NdeIdx As Long = 0 To _PntLst.Count - 1
						GcdTxt.WriteLine(String.Format("VRTX {0} {1} {2} {3}", NdeIdx + 1, _PntLst(CInt(NdeIdx)).X, _PntLst(CInt(NdeIdx)).Y, _PntLst(CInt(NdeIdx)).Z))
					Next NdeIdx
					For TriIdx As Long = 0 To _TriLst.Count - 1
						GcdTxt.WriteLine(String.Format("TRGL {0} {1} {2}", _TriLst(CInt(TriIdx)).Id1 + 1, _TriLst(CInt(TriIdx)).Id2 + 1, _TriLst(CInt(TriIdx)).Id3 + 1))
					Next TriIdx
					GcdTxt.WriteLine("END")
					GcdTxt.Close()
					ExpRes = True
				End Using
			Case ".XML"
				Using XmlTxt As New IO.StreamWriter(FilNam, False, Text.Encoding.Default)
					' Point ids are the 0-based list positions and faces use the same positions,
					' so a reread through the id dictionary restores the same indices; point text
					' is Y, X, Z to match the reader's northing-first order.
					XmlTxt.WriteLine("<?xml version='1.0'?>")
					XmlTxt.WriteLine("<LandXML xmlns='http://www.landxml.org/schema/LandXML-1.2' xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xsi:schemaLocation='http://www.landxml.org/schema/LandXML-1.2 http://www.landxml.org/schema/LandXML-1.2/LandXML-1.2.xsd' date='2020-06-29' time='18:14:22' version='1.2' language='English' readOnly='false'>")
					XmlTxt.WriteLine("  <Project name='" & MarkupScan(IO.Path.GetFileNameWithoutExtension(FilNam)) & "'/>")
					' Units are written only for a positive _InsUni; 2 writes the imperial element
					' and 6 the metric one, and any other positive value leaves the Units element
					' empty.
					If _InsUni > 0 Then
						XmlTxt.WriteLine("  <Units>")
						Select Case _InsUni
							Case 2
								XmlTxt.WriteLine(StrDup(4, " ") & "<Imperial linearUnit='foot' areaUnit='squareFoot' volumeUnit='cubicYard' angularUnit='decimal degrees' directionUnit='decimal degrees' temperatureUnit='fahrenheit' pressureUnit='inHG'/>")
							Case 6
								XmlTxt.WriteLine(StrDup(4, " ") & "<Metric linearUnit='meter' areaUnit='squareMeter' volumeUnit='cubicMeter' angularUnit='decimal degrees' directionUnit='decimal degrees' temperatureUnit='fahrenheit' pressureUnit='inHG'/>")
						End Select
						XmlTxt.WriteLine("  </Units>")
					End If
					XmlTxt.WriteLine("  <Application name='TaltaZa' version='" & My.Application.Info.Version.ToString & "' manufacturer='AlreMex LLC' manufacturerURL='www.alremex.com'/>")
					XmlTxt.WriteLine("  <Surfaces>")
					' The surface name and description pass through MarkupScan before being placed
					' in attributes.
					XmlTxt.WriteLine("    <Surface name=" & InQuotes(MarkupScan(IO.Path.GetFileNameWithoutExtension(FilNam)), """") & " desc=" & InQuotes(MarkupScan(_DesStr), """") & ">")
					XmlTxt.WriteLine("      <Definition surfType=" & InQuotes("TIN", """") & ">")
					XmlTxt.WriteLine("        <Pnts>")
					For PntIdx As Long = 0 To _PntLst.Count - 1
						XmlTxt.WriteLine(String.Format("          <P id='{0}'>{1} {2} {3}</P>".Replace("'", """"), PntIdx, _PntLst(CInt(PntIdx)).Y, _PntLst(CInt(PntIdx)).X, _PntLst(CInt(PntIdx)).Z))
					Next PntIdx
					XmlTxt.WriteLine("        </Pnts>")
					XmlTxt.WriteLine("        <Faces>")
					For TriIdx As Long = 0 To _TriLst.Count - 1
						XmlTxt.WriteLine(String.Format("          <F>{0} {1} {2}</F>", _TriLst(CInt(TriIdx)).Id1, _TriLst(CInt(TriIdx)).Id2, _TriLst(CInt(TriIdx)).Id3))
					Next TriIdx
					XmlTxt.WriteLine("        </Faces>")
					XmlTxt.WriteLine("      </Definition>")
					XmlTxt.WriteLine("    </Surface>")
					XmlTxt.WriteLine("  </Surfaces>")
					XmlTxt.WriteLine("</LandXML>")
					XmlTxt.Close()
				End Using
				ExpRes = True
		End Select
		If _EchRes Then
			SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Writing TIN Surface File ... " & Now.Subtract(TmpTim).TotalSeconds.ToString("0.0000 Seconds"), True)
			GenSystem.DoEvents()
		End If
		Threading.Thread.CurrentThread.CurrentCulture = CurCul
		_ValSur = True
		Return ExpRes
	End Function
	Private Sub SetVarsFromHeader(UseHed As TinSupport.OldHeader)
		' Copies description, project code, date and the six extents from the old record header,
		' overwriting any values set before.
		_DesStr = UseHed.DesStr
		_PrjCod = UseHed.PrjCod.ToString
		_DatTim = UseHed.DatTim
		_MinEas = UseHed.EasMin
		_MinNor = UseHed.NorMin
		_MinElv = UseHed.ElvMin
		_MaxEas = UseHed.EasMax
		_MaxNor = UseHed.NorMax
		_MaxElv = UseHed.ElvMax
	End Sub
	Private Sub UpdateExtents(AddPnt As Point3d)
		' Widens each bound to include the point. Example: with the bounds still at their start
		' values, a first point (10,20,5) sets both minimum and maximum to 10, 20 and 5; a second
		' point (4,30,5) then moves min easting to 4 and max northing to 30.
		_MinNor = Min(_MinNor, AddPnt.Y)
		_MaxNor = Max(_MaxNor, AddPnt.Y)
		_MinEas = Min(_MinEas, AddPnt.X)
		_MaxEas = Max(_MaxEas, AddPnt.X)
		_MinElv = Min(_MinElv, AddPnt.Z)
		_MaxElv = Max(_MaxElv, AddPnt.Z)
	End Sub
	Private Shared Function RecordCapacity(RecCnt As Integer, RecLen As Integer, SrcStm As Stream) As Integer
		' Gives an initial list capacity: the record count, but no more than the whole records of
		' RecLen bytes left in the stream, and 0 for a non-positive count or an exhausted stream.
		' Example: 1,000,000 claimed points of 20 bytes with 200 bytes left gives 10. It only
		' sizes the list; callers still loop over the full count.
		Dim RemLen As Long = SrcStm.Length - SrcStm.Position
		If RecCnt <= 0 OrElse RemLen <= 0 Then Return 0
		Return CInt(Min(CLng(RecCnt), RemLen \ RecLen))
	End Function
End Class
