' Stores and edits per-entity attribute records in the drawing's extended data under one
' registered application name, and presents them as DataTable rows keyed by entity handle. Each
' field is one string entry "name¦value". A data key such as "XD¦DSMW_XDATA" holds a two-letter
' store type, a separator character and a name, and every routine splits it at fixed positions, so
' keys must be at least three characters long. Readers parse those entries into columns; writers
' read an entity's fields into a dictionary through SupExtEntity, change it and write it back.
' Only the "XD" type is acted on; other types fall through to empty or False results.
Imports System.Runtime.InteropServices
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Runtime

Public Module EntityData
	''' <summary>
	''' Registered application name under which records are written and read. GetObjectIds and
	''' FieldList filter by the name part of the data key instead, so that name has to match this
	''' one for them to find the records.
	''' </summary>
	Private XdaNam As String = "DSMW_XDATA"
	'================================================================================================================================================================================================================================================================================================
	Public Function GetDataDict(ObjOid As ObjectId, DatKey As String) As Dictionary(Of String, String)
		' Builds a one-object table through GetDataTable and turns its only row into a
		' case-insensitive dictionary, including the Handle column, with DBNull cells as empty
		' strings. An object without a record gives a table with no rows, so the dictionary comes
		' back empty.
		Dim DatDic As Dictionary(Of String, String)
		Dim DbsTbl As DataTable
		Dim DbsRow As DataRow
		Dim DbsCol As DataColumn
		Dim ObjLst As List(Of ObjectId)
		DatDic = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
		ObjLst = New List(Of ObjectId) From {ObjOid}
		DbsTbl = GetDataTable(DatKey, ObjLst)
		If DbsTbl.Rows.Count = 1 Then
			DbsRow = DbsTbl.Rows(0)
			For Each DbsCol In DbsTbl.Columns
				If IsDBNull(DbsRow(DbsCol.ColumnName)) = False Then
					DatDic.Add(DbsCol.ColumnName, CStr(DbsRow(DbsCol.ColumnName)))
				Else
					DatDic.Add(DbsCol.ColumnName, "")
				End If
			Next
		End If
		Return DatDic
	End Function
	Public Function GetDataSet(Optional OidLst As List(Of ObjectId) = Nothing) As DataSet
		Dim DbsTbl As DataTable
		Dim DbsSet As DataSet
		Dim TypFil As SelectionFilter
		Dim TypLst As List(Of TypedValue)
		Dim SelRes As PromptSelectionResult
		Dim XdaRec As RegAppTable
		' The DataSet is named after the active drawing with ".dwg" removed. Matching ids are
		' appended to OidLst, so a list the caller passes is modified, and its own entries are
		' read as well.
		DbsSet = New DataSet With {.DataSetName = SupExtEditor.DwgName(SupExtEditor.ActEdt).Replace(".dwg", "")}
		If OidLst Is Nothing Then OidLst = New List(Of ObjectId)
		DbsTbl = Nothing
		XdaRec = SupExtDatabase.ActDbs.RegAppTableId.GetObject(OpenMode.ForRead)
		If XdaRec.Has(XdaNam) = True Then
			TypLst = New List(Of TypedValue)
			TypLst.Add(New TypedValue(1001, XdaNam))
			TypFil = New SelectionFilter(TypLst.ToArray)
			' A 1001 filter matches entities whose extended data includes this application name;
			' Value is Nothing when no entity does, and then no table is added.
			SelRes = SupExtEditor.ActEdt.SelectAll(New SelectionFilter(TypLst.ToArray))
			If SelRes.Value Is Nothing = False Then
				OidLst.AddRange(SelRes.Value.GetObjectIds)
				DbsTbl = GetDataTable("XD¦" & XdaNam.ToUpper, OidLst, False)
				DbsSet.Tables.Add(DbsTbl)
			End If
		End If
		Return DbsSet
	End Function
	Public Function GetDataTable(DatKey As String, OidLst As List(Of ObjectId), Optional ExiOnl As Boolean = False) As DataTable
		' Reads the record of each object in OidLst into a table with a Handle column plus one
		' string column per field name seen, then hands it to GenDataTable.FieldAnalyze for the
		' returned table. Objects without the record add no row. A type other than "XD", or an
		' unregistered application, gives an empty, unnamed table.
		Dim DbsTbl As DataTable
		Dim XdaTbl As DataTable
		Dim XdaRec As RegAppTable
		Dim XdaObj As Entity
		Dim XdaRes As Object
		Dim XdaArr As Array
		Dim XdaKey As String
		' Characters 0–1 are the type, character 2 is the separator and the rest is the name, e.g.
		' "XD¦DSMW_XDATA" gives "XD" and "DSMW_XDATA".
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		DbsTbl = New DataTable      ' NOTE: Return empty Table if no Contents
		Select Case DbsTyp
			Case "XD"
				XdaRec = SupExtDatabase.ActDbs.RegAppTableId.GetObject(OpenMode.ForRead)
				If XdaRec.Has(XdaNam) = True Then
					XdaTbl = New DataTable
					XdaTbl.Columns.Add("Handle", GetType(String))
					For Each XdaOid As ObjectId In OidLst
						Dim ColVal2 As String
						Dim DbsCel As DataRow
						Dim ColNam2 As String
						Dim XdaLen As Integer
						XdaObj = XdaOid.GetObject(OpenMode.ForRead)
						XdaRes = XdaObj.GetXDataForApplication(XdaNam)
						If XdaRes Is Nothing = False Then
							XdaArr = XdaObj.GetXDataForApplication(XdaNam).AsArray
							If XdaArr.Length > 0 Then
								' The first pass adds any new column this object brings, so the
								' row added next can hold all its fields. Columns accumulate
								' across objects, and earlier rows hold DBNull in columns added
								' later.
								For Each XdaBuf As TypedValue In XdaArr
									If XdaBuf.TypeCode = 1000 Then
										XdaKey = CStr(XdaBuf.Value)
										XdaLen = XdaKey.IndexOf("¦")
										' An index above zero needs a non-empty name before the
										' first separator, so entries without one, or starting
										' with one, are skipped. The value is everything after the
										' first separator: "WIDTH¦10¦A" gives column WIDTH and
										' value "10¦A".
										If XdaLen > 0 Then
											ColNam2 = XdaKey.Substring(0, XdaLen).ToUpper
											If XdaTbl.Columns.Contains(ColNam2) = False Then XdaTbl.Columns.Add(ColNam2, GetType(String))
										End If
									End If
								Next
								DbsCel = XdaTbl.Rows.Add
								' The handle is stored as uppercase hex without leading zeros, the
								' same form SetDataTable searches for.
								DbsCel("Handle") = CStr(XdaOid.Handle.Value.ToString("X"))
								For Each XdaBuf As TypedValue In XdaArr
									If XdaBuf.TypeCode = 1000 Then
										XdaKey = CStr(XdaBuf.Value)
										XdaLen = XdaKey.IndexOf("¦")
										If XdaLen > 0 Then
											' This name is not uppercased. DataRow lookup by name
											' falls back to a case-insensitive match, so it still
											' finds the column created in upper case above.
											ColNam2 = XdaKey.Substring(0, XdaLen)
											ColVal2 = XdaKey.Substring(XdaLen + 1)
											DbsCel(ColNam2) = ColVal2
										End If
									End If
								Next
							End If
						End If
					Next
					DbsTbl = GenDataTable.FieldAnalyze(XdaTbl)
					DbsTbl.TableName = "XD¦" & DbsKey
					XdaTbl.Clear()
					XdaTbl = Nothing
				End If
		End Select
		Return DbsTbl
	End Function
	''' <summary>
	''' Lists the one table key the drawing offers, mapped to an empty description, or nothing when
	''' the application name is not registered.
	''' </summary>
	Public Function GetDescriptions() As Dictionary(Of String, String)
		Dim XdaRec As RegAppTable
		Dim DbsDic As Dictionary(Of String, String)
		DbsDic = New Dictionary(Of String, String)
		XdaRec = SupExtDatabase.ActDbs.RegAppTableId.GetObject(OpenMode.ForRead)
		If XdaRec.Has(XdaNam) = True Then DbsDic.Add("XD¦" & XdaNam.ToUpper, "")
		Return DbsDic
	End Function
	Public Function GetObjectIds(DatKey As String) As List(Of ObjectId)
		Dim ObjLst As List(Of ObjectId)
		Dim TypFil As SelectionFilter
		Dim TypLst As List(Of TypedValue)
		Dim SelRes As PromptSelectionResult
		' Finds every entity whose extended data carries the application named by the key's name
		' part; an unknown type yields an empty list.
		ObjLst = New List(Of ObjectId)
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		Select Case DbsTyp
			Case "XD"
				TypLst = New List(Of TypedValue)
				TypLst.Add(New TypedValue(1001, DbsKey))
				TypFil = New SelectionFilter(TypLst.ToArray)
				SelRes = SupExtEditor.ActEdt.SelectAll(New SelectionFilter(TypLst.ToArray))
				If SelRes.Value Is Nothing = False Then ObjLst.AddRange(SelRes.Value.GetObjectIds)
		End Select
		Return ObjLst
	End Function
	Public Sub FieldAdd(DatKey As String, ColNam As String, ColTyp As String, ColDes As String, Optional OidLst As List(Of ObjectId) = Nothing)
		' Adds the field with an empty value to each listed object that lacks it, and writes the
		' record back only when it changed. Existing values are kept, and a missing list does
		' nothing.
		Dim XdaObj As Entity
		Dim XdaDic As Dictionary(Of String, String)
		Dim ObjOid As ObjectId
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		Select Case DbsTyp
			Case "XD"
				If OidLst Is Nothing = False Then
					For Each ObjOid In OidLst
						XdaObj = ObjOid.GetObject(OpenMode.ForWrite)
						XdaDic = SupExtEntity.GetExtended(XdaObj, "DSMW_XDATA")
						If XdaDic.ContainsKey(ColNam) = False Then
							XdaDic.Add(ColNam, "")
							SupExtEntity.SetExtended(XdaObj, XdaDic, "DSMW_XDATA")
						End If
					Next
				End If
		End Select
	End Sub
	Public Sub FieldDelete(DatKey As String, ColNam As String, Optional OidLst As List(Of ObjectId) = Nothing)
		' Removes the field from each listed object that has it; objects without the field are not
		' rewritten.
		Dim XdaObj As Entity
		Dim XdaDic As Dictionary(Of String, String)
		Dim ObjOid As ObjectId
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		Select Case DbsTyp
			Case "XD"
				If OidLst Is Nothing = False Then
					For Each ObjOid In OidLst
						XdaObj = ObjOid.GetObject(OpenMode.ForWrite)
						XdaDic = SupExtEntity.GetExtended(XdaObj, "DSMW_XDATA")
						If XdaDic.ContainsKey(ColNam) = True Then
							XdaDic.Remove(ColNam)
							SupExtEntity.SetExtended(XdaObj, XdaDic, "DSMW_XDATA")
						End If
					Next
				End If
		End Select
	End Sub
	Public Function FieldList(DatKey As String) As List(Of DataColumn)
		' Collects the distinct field names across all entities carrying the application, in the
		' order first met, as string columns. Unlike GetDataTable, names are not uppercased and
		' duplicates are detected case-sensitively, so "Width" and "WIDTH" both appear.
		Dim ColToo As List(Of String)
		Dim ColLst As List(Of DataColumn)
		Dim TypFil As SelectionFilter
		Dim TypLst As List(Of TypedValue)
		Dim SelRes As PromptSelectionResult
		Dim XdaObj As Entity
		Dim XdaArr As Array
		Dim XdaKey As String
		Dim ColNam As String
		ColLst = New List(Of DataColumn)
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		Select Case DbsTyp
			Case "XD"
				ColToo = New List(Of String)
				TypLst = New List(Of TypedValue)
				TypLst.Add(New TypedValue(1001, DbsKey))
				TypFil = New SelectionFilter(TypLst.ToArray)
				SelRes = SupExtEditor.ActEdt.SelectAll(New SelectionFilter(TypLst.ToArray))
				If SelRes.Value Is Nothing = False Then
					For Each XdaOid As ObjectId In SelRes.Value.GetObjectIds
						XdaObj = XdaOid.GetObject(OpenMode.ForRead)
						XdaArr = XdaObj.GetXDataForApplication(DbsKey).AsArray
						If XdaArr.Length > 0 Then
							For Each XdaBuf As TypedValue In XdaArr
								If XdaBuf.TypeCode = 1000 Then
									XdaKey = CStr(XdaBuf.Value)
									Dim XdaLen As Integer = XdaKey.IndexOf("¦")
									If XdaLen > 0 Then
										ColNam = XdaKey.Substring(0, XdaLen)
										If ColToo.Contains(ColNam) = False Then
											ColLst.Add(New DataColumn(ColNam, GetType(String)))
											ColToo.Add(ColNam)
										End If
									End If
								End If
							Next
						End If
					Next
				End If
		End Select
		Return ColLst
	End Function
	Public Sub FieldRename(DatKey As String, OldNam As String, NewNam As String, Optional OidLst As List(Of ObjectId) = Nothing)
		' Renames the field through SupGenDictionary.Rename on each listed object that has OldNam,
		' then writes the record back.
		Dim XdaObj As Entity
		Dim XdaDic As Dictionary(Of String, String)
		Dim ObjOid As ObjectId
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		Select Case DbsTyp
			Case "XD"
				If OidLst Is Nothing = False Then
					For Each ObjOid In OidLst
						XdaObj = ObjOid.GetObject(OpenMode.ForWrite)
						XdaDic = SupExtEntity.GetExtended(XdaObj, "DSMW_XDATA")
						If XdaDic.ContainsKey(OldNam) = True Then
							SupGenDictionary.Rename(XdaDic, OldNam, NewNam)
							SupExtEntity.SetExtended(XdaObj, XdaDic, "DSMW_XDATA")
						End If
					Next
				End If
		End Select
	End Sub
	Public Function Initialize(ObjOid As ObjectId, DatKey As String) As Boolean
		' Gives an entity that has no record yet one holding every field already used in the
		' drawing, each with an empty value, so it lines up with the other rows of GetDataTable.
		' Returns True only when the record was created; an entity that already has one is left
		' alone.
		Dim RetVal As Boolean = False
		Dim DbsTyp As String
		Dim EntObj As Entity = ObjOid.GetObject(OpenMode.ForWrite)
		DbsTyp = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		Select Case DbsTyp
			Case "XD"
				Dim XdaObj As Object = EntObj.GetXDataForApplication(XdaNam)
				If XdaObj Is Nothing = True Then
					' The application has to be registered before extended data under its name is
					' assigned to an entity.
					SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, XdaNam)
					Dim ColLst As List(Of DataColumn)
					Dim ColNamLst As List(Of String)
					Dim ColNam As String
					Dim ColKey As String
					Dim ResBuf As ResultBuffer
					' Field names come from the entities already carrying the record. For the
					' first entity in a drawing the list is empty, and only the application name
					' is written.
					ColLst = FieldList(DatKey)
					ColNamLst = GenDataTable.Names(ColLst)
					ResBuf = New ResultBuffer()
					Try
						ResBuf.Add(New TypedValue(1001, XdaNam))      ' Group Code for the Application Name
						For Each ColNam In ColNamLst
							' An entry "name¦" is a field with an empty value, in the form
							' GetDataTable parses.
							ColKey = ColNam & "¦"
							ResBuf.Add(New TypedValue(1000, ColKey))
						Next
						EntObj.UpgradeOpen()
						EntObj.XData = ResBuf
						RetVal = True
					Finally
						If ResBuf IsNot Nothing Then TryCast(ResBuf, IDisposable).Dispose()
					End Try
				End If
		End Select
		Return RetVal
	End Function
	''' <summary>
	''' Writes DatDic into the object's record and returns True for the "XD" type. Other types leave
	''' the record untouched and return False.
	''' </summary>
	Public Function SetDataDict(ObjOid As ObjectId, DatKey As String, DatDic As Dictionary(Of String, String)) As Boolean
		Dim IsOk As Boolean = False
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		Dim EntOne As Entity = ObjOid.GetObject(OpenMode.ForWrite)
		Select Case DbsTyp
			Case "XD"
				Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(EntOne, "DSMW_XDATA")
				' Values are merged: keys in DatDic are added or overwritten, and keys already on
				' the object that DatDic lacks are kept. The Handle entry GetDataDict returns names
				' the source object and is not a field, as in SetDataTable.
				For Each Dat As KeyValuePair(Of String, String) In DatDic
					If Dat.Key.Equals("Handle") Then Continue For
					If XdaDic.ContainsKey(Dat.Key) = False Then
						XdaDic.Add(Dat.Key, Dat.Value)
					Else
						XdaDic(Dat.Key) = DatDic(Dat.Key)
					End If
				Next
				SupExtEntity.SetExtended(EntOne, XdaDic, "DSMW_XDATA")
				IsOk = True
		End Select
		Return IsOk
	End Function
	''' <summary>
	''' Only builds "XD¦" plus the name part, so the type is ignored: "AB¦X" also gives "XD¦X".
	''' </summary>
	Public Function SetDataInit(DatKey As String, Optional ObjLst As List(Of String) = Nothing) As String
		Dim RetKey As String = ""
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		RetKey = "XD¦" & DbsKey
		Return RetKey
	End Function
	Public Function SetDataTable(DatKey As String, DatTbl As DataTable) As Boolean
		' Writes edited rows back to the entities named in their Handle column, and returns False
		' for a table without that column. Every other column is copied into the object's record,
		' adding missing fields and overwriting existing ones, with DBNull written as an empty
		' string.
		Dim IsOk As Boolean = False
		Dim ObjKey As String = "Handle"
		Dim DbsTyp As String
		Dim DbsKey As String
		Dim DatRow As DataRow
		Dim DbsRow As DataRow()
		Dim DbsKol As DataColumn
		Dim HndVal As String
		Dim DbsDic As Dictionary(Of String, String)
		Dim DatVal As String
		Dim DatNam As String
		Dim EntOne As Entity
		Dim ObjOid As ObjectId
		Dim OidLst As List(Of ObjectId)
		If DatTbl.Columns.Contains(ObjKey) = False Then Return IsOk
		DbsTyp = DatKey.Substring(0, 2)
		DbsKey = DatKey.Substring(3)
		OidLst = New List(Of ObjectId)
		For Each DatRow In DatTbl.Rows
			HndVal = CStr(DatRow(ObjKey))
			' ObjMix2Oid turns the handle text of each row back into an object id, which is then
			' opened below.
			ObjOid = SupExtObjectId.ObjMix2Oid(HndVal)
			OidLst.Add(ObjOid)
		Next
		Select Case DbsTyp
			Case "XD"
				For Each DbsOid As ObjectId In OidLst
					' Rows are matched by formatting the id's handle as hex; for example, handle
					' 10815 becomes "2A3F". The row's Handle text must equal that form, though the
					' table's default comparison ignores case. Zero or several matching rows leave
					' the record unchanged.
					HndVal = DbsOid.Handle.Value.ToString("X")
					EntOne = DbsOid.GetObject(OpenMode.ForWrite)
					DbsDic = SupExtEntity.GetExtended(EntOne, "DSMW_XDATA")
					DbsRow = DatTbl.Select("Handle = '" & HndVal & "'")
					If DbsRow.Length = 1 Then
						For Each DbsKol In DatTbl.Columns
							If DbsKol.ColumnName.Equals("Handle") = False Then
								DatNam = DbsKol.ColumnName
								DatVal = ""
								If IsDBNull(DbsRow(0)(DatNam)) = False Then DatVal = CStr(DbsRow(0)(DatNam))
								If DbsDic.ContainsKey(DatNam) = False Then
									DbsDic.Add(DatNam, DatVal)
								Else
									DbsDic(DatNam) = DatVal
								End If
							End If
						Next
					End If
					' The record is written back even when no row matched.
					SupExtEntity.SetExtended(EntOne, DbsDic, "DSMW_XDATA")
				Next
				IsOk = True
		End Select
		Return IsOk
	End Function
	''' <summary>
	''' Builds a data key from a table name: "dsmw_xdata" gives "XD¦DSMW_XDATA", the same key that
	''' GetDescriptions and TableList return.
	''' </summary>
	Public Function TableKey(TblNam As String) As String
		' NOTE: Create Database Key
		Dim RetKey As String = ""
		RetKey = "XD¦" & TblNam.ToUpper
		Return RetKey
	End Function
	Public Sub TableCheck(DatKey As String, OidLst As List(Of ObjectId))
	End Sub
	Public Function TableList(ObjOid As ObjectId) As List(Of String)
		' Returns the single table key when the given object carries the record or, for an invalid
		' id such as ObjectId.Null, when any entity in the drawing does. Otherwise the list is
		' empty.
		Dim TblLst As List(Of String)
		Dim XdaObj As Entity
		Dim XdaRes As Object
		Dim TypFil As SelectionFilter
		Dim TypLst As List(Of TypedValue)
		Dim SelRes As PromptSelectionResult
		Dim XdaRec As RegAppTable
		TblLst = New List(Of String)
		XdaRec = SupExtDatabase.ActDbs.RegAppTableId.GetObject(OpenMode.ForRead)
		If XdaRec.Has(XdaNam) = True Then
			If ObjOid.IsValid = False Then
				TypLst = New List(Of TypedValue)
				TypLst.Add(New TypedValue(1001, XdaNam))
				TypFil = New SelectionFilter(TypLst.ToArray)
				SelRes = SupExtEditor.ActEdt.SelectAll(New SelectionFilter(TypLst.ToArray))
				If SelRes.Value Is Nothing = False Then
					TblLst.Add("XD¦" & XdaNam.ToUpper)
				End If
			Else
				XdaObj = ObjOid.GetObject(OpenMode.ForRead)
				XdaRes = XdaObj.GetXDataForApplication(XdaNam)
				If XdaRes Is Nothing = False Then
					TblLst.Add("XD¦" & XdaNam.ToUpper)
				End If
			End If
		End If
		Return TblLst
	End Function
	Public Function TableRemove(DatKey As String, ObjOid As ObjectId) As Boolean
		' With a valid id, strips the record from that one entity. With an invalid id, strips it
		' from every entity and then tries to delete the application registration itself.
		Dim IsOk As Boolean = False
		Dim DbsTyp As String = DatKey.Substring(0, 2)
		Dim DbsKey As String = DatKey.Substring(3)
		Select Case DbsTyp
			Case "XD"
				If ObjOid.IsValid = True Then
					Dim XdaObj As Entity
					XdaObj = ObjOid.GetObject(OpenMode.ForWrite)
					' Assigning a buffer that holds only the application name removes that
					' application's extended data from the entity and leaves other applications'
					' data in place.
					XdaObj.XData = New ResultBuffer(New TypedValue() {New TypedValue(1001, XdaNam)})
					IsOk = True
				Else
					Dim XdaRec As RegAppTable
					XdaRec = SupExtDatabase.ActDbs.RegAppTableId.GetObject(OpenMode.ForRead)
					If XdaRec.Has(XdaNam) = True Then
						Dim TypFil As SelectionFilter
						Dim TypLst As List(Of TypedValue)
						Dim SelRes As PromptSelectionResult
						Dim ResBuf As ResultBuffer
						Dim XdrObj As Entity
						TypLst = New List(Of TypedValue)
						TypLst.Add(New TypedValue(1001, XdaNam))
						TypFil = New SelectionFilter(TypLst.ToArray)
						SelRes = SupExtEditor.ActEdt.SelectAll(New SelectionFilter(TypLst.ToArray))
						If SelRes.Value Is Nothing = False Then
							ResBuf = New ResultBuffer
							ResBuf.Add(New TypedValue(1001, XdaNam))
							For Each XdaOid As ObjectId In SelRes.Value.GetObjectIds
								XdrObj = XdaOid.GetObject(OpenMode.ForWrite)
								XdrObj.XData = ResBuf
							Next
						End If
						Dim ObjCol As New ObjectIdCollection(New ObjectId() {XdaRec(XdaNam)})
						Dim XdaOne As RegAppTableRecord
						XdaOne = XdaRec(XdaNam).GetObject(OpenMode.ForWrite)
						' Purge leaves in the collection only the ids that nothing references any
						' more, so the registration is erased only once no entity still uses it.
						SupExtDatabase.ActDbs.Purge(ObjCol)
						If ObjCol.Count > 0 Then
							For Each Oid As ObjectId In ObjCol
								Dim XdaDpo As DBObject = Oid.GetObject(OpenMode.ForWrite)
								XdaDpo.Erase()
							Next
						End If
						' True is returned once the registration existed, whether or not Purge
						' allowed it to be erased.
						IsOk = True
					End If
				End If
		End Select
		Return IsOk
	End Function
	Public Function TableRename(OldKey As String, NewKey As String) As Boolean
		' Always returns False, whether or not the key types match: renaming the table would mean
		' renaming the registered application, which is not done.
		Dim IsOk As Boolean = False
		Dim OldTyp As String = OldKey.Substring(0, 2)
		Dim OldNam As String = OldKey.Substring(3)
		Dim NewTyp As String = NewKey.Substring(0, 2)
		Dim NewNam As String = NewKey.Substring(3)
		If OldTyp.Equals(NewTyp) = True Then
			Select Case OldTyp
				Case "XD"
					IsOk = False	' Name change not allowed
			End Select
		End If
		Return IsOk
	End Function
	Public Function CopyData(SrcOid As ObjectId, TarOid As ObjectId) As Boolean
		' Copies the source entity's fields onto the target for each table key the source has,
		' merging into any fields the target already holds. SetDataDict skips the Handle entry
		' read from the source. Returns True even when the source has no record.
		Dim IsOk As Boolean = False
		Dim SrcTbl As List(Of String) = TableList(SrcOid)
		For Each DatKey As String In SrcTbl
			TableCheck(DatKey, New List(Of ObjectId) From {SrcOid, TarOid})
			Dim DatDic As Dictionary(Of String, String)
			DatDic = GetDataDict(SrcOid, DatKey)
			SetDataDict(TarOid, DatKey, DatDic)
		Next
		IsOk = True
		Return IsOk
	End Function
End Module
