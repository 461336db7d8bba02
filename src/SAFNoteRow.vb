' Wraps an engine row object (mData) as a COM-visible SAF object for the SAFNOTEROW table,
' forwarding nearly every ISAFObject member to it while adding a field schema, cluster settings, a
' path-aware field setter and an AfterUpdate action. The first assignment of SAFConnect creates
' mData from the connection, makes this object its parent and builds the fields, so that
' assignment must come before any other member is used. Execute sends "AfterUpdate" to a local
' handler that closes the owning note once none of its rows is unfinished, and sends every other
' name to mData. IsValid keeps the engine's error text so a later read of the SAFErrorDescription
' attribute returns it. Option Compare Text makes string comparisons here, including the Select
' Case in Execute, case-insensitive.
Option Compare Text

Imports Mellaria.SAF.SAFTypeLibNET
Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

	
''' <summary>
''' With ClassInterfaceType.None no class interface is generated, so COM clients reach this class
''' only through ISAFObject, its default interface, under the ProgId given here.
''' </summary>
<ClassInterface(ClassInterfaceType.None), ProgId("SAFNoteRow_NET.SAFNoteRow"), ComDefaultInterface(GetType(ISAFObject)), ComVisible(True)> Public Class SAFNoteRow
	Implements ISAFObject
	
	''' <summary>
	''' Assigned only through the SAFConnect property; AfterUpdate uses it to run SQL, and Execute
	''' and the cluster settings use its Parent to create params objects.
	''' </summary>
	Dim mSAFConnect As ISAFConnect
	''' <summary>
	''' Engine object created once, on the first SAFConnect assignment; until then every forwarding
	''' member throws NullReferenceException.
	''' </summary>
	Dim mData As ISAFObject
	
	''' <summary>
	''' Only stored and returned by the Parent property; mData's own parent is this object, not this
	''' value.
	''' </summary>
	Dim mParent As ISAFObject
	
	''' <summary>
	''' Filled only when IsValid fails and returned by the SAFErrorDescription attribute. Until then
	''' it stays empty.
	''' </summary>
	Dim mErrorDescription As String = ""
	
	''' <summary>
	''' Reads the row ID from the params and, if it is non-zero, sets the owning SAFNote to Status
	''' 'F' with today's EndDate when the note's Type is not '1' and no row of that note has Status
	''' other than 'F'. Example: note 7 has rows 10 (F) and 11 (P); the subquery counts 1, so
	''' nothing changes. Once row 11 is 'F', a call with ID 11 counts 0 and closes note 7. Rows
	''' whose Status is NULL fail the &lt;&gt; test and are not counted. The ID is then written back
	''' as ReturnID. The function's own result is never assigned.
	''' </summary>
	Public Function AfterUpdate(ByRef pParams As ISAFParams) As Object
		' Any error, such as a non-numeric ID or a failing ExecuteSQL, jumps to Err_, which ends
		' the function silently with ReturnID left unset.
		On Error GoTo Err_
		
		'locals...
		Dim mSAFNoteRow As Integer
		
		'get the row id...
1:		mSAFNoteRow = SAFServFunctions.ParamsValue(pParams, "ID", "1")
		
		'do we have a valid row?...
2:		If mSAFNoteRow Then
			
			'update the associated SAFNote...
3:			mSAFConnect.ExecuteSQL("UPDATE N " & " SET Status=N'F'" & ", EndDate=" & SAFServFunctions.SQLDate(Today, False, False) & " from SAFNote N, SAFNoteRow R WHERE N.ID=R.IDSAFNote AND R.ID=" & mSAFNoteRow & " AND N.Type<>'1' AND (SELECT COUNT(*) FROM SAFNoteRow X WHERE N.ID=X.IDSAFNote AND X.Status<>'F')=0", SQLExecuteEnum.SQLExecuteNormal)
			
			'update the returning params...
4:			SAFServFunctions.ParamsValue(pParams, "ReturnID") = mSAFNoteRow
		End If
		
' The normal path ends here, so execution never falls through into Err_.
Exit_: 
		'exit point...
		Exit Function
		
' The handler is empty, so an error simply ends the function and returns Nothing.
Err_: 
		
	End Function
	
	''' <summary>
	''' A params object is created only when none is passed. Because params is ByRef, the caller's
	''' variable receives it. pID is used only in that case and is ignored when the caller supplies
	''' params.
	''' </summary>
	Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
		If params Is Nothing Then
			params = mSAFConnect.Parent.newISAFParams
			' A pID of zero leaves ID unset in the new params.
			If pID Then SAFServFunctions.ParamsValue(params, "ID", "1") = pID
		End If
		
		' Under Option Compare Text, "afterupdate" in any letter case also reaches the local
		' handler.
		Select Case name
			Case "AfterUpdate"
				ISAFObject_Execute = AfterUpdate(params)
				
			Case Else
				' Every other name goes to the engine with the same params; pID is not forwarded.
				ISAFObject_Execute = mData.Execute(name, params)
		End Select
	End Function
	
	''' <summary>
	''' Rebuilds the field list from scratch. The three IndexSecondary fields must match the index
	''' names listed in the SAFOA_ClusterSettings attribute.
	''' </summary>
	Private Sub InitFields()
		Dim oField As ISAFField
		
		' Called only from the SAFConnect setter, right after mData is created. Each field is
		' created with newField, configured, then added, so the order of the Add calls is the
		' column order.
		With mData.Fields
			.Clear()
			
			' ID is the only key field and the primary index; the cluster settings name it as
			' "Primary".
			oField = .newField
			With oField
				.Name = "ID"
				.FType = SAFDataType.sqlInteger
				.Attributes(ISAFFieldAttributeEnum.fldKey) = True
				.Attributes(ISAFFieldAttributeEnum.fldFixed) = True
				.IndexType = IndexTypeEnum.IndexPrimary
			End With
			.Add(oField)
			
			'El camp de sistema...
			oField = .newField
			With oField
				.Name = "SYS_FLAGS"
				.FType = SAFDataType.sqlSmallInt
				.Attributes(ISAFFieldAttributeEnum.fldFixed) = True
			End With
			.Add(oField)
			
			' TS through DESCRIPTION are all flagged calculated. STATUS, FILESOURCE and APPROLE
			' also carry the display flag with a size of 127.
			oField = .newField
			With oField
				.Name = "TS"
				.FType = SAFDataType.sqlDate
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "TERM"
				.FType = SAFDataType.sqlDate
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "STATUS"
				.FType = SAFDataType.sqlChar
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.fldDisplay) = True
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "SORT"
				.FType = SAFDataType.sqlInteger
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "FILESOURCE"
				.FType = SAFDataType.sqlChar
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.fldDisplay) = True
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "EXPLANATION"
				.FType = SAFDataType.sqlText
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "ENDDATE"
				.FType = SAFDataType.sqlDate
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "DESCRIPTION"
				.FType = SAFDataType.sqlText
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "APPROLE"
				.FType = SAFDataType.sqlChar
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.fldDisplay) = True
				.Attributes(ISAFFieldAttributeEnum.fldCalculated) = True
			End With
			.Add(oField)
			
			' IDSAFNOTE is the column AfterUpdate's SQL joins on and the "Clustered" column in the
			' cluster settings, yet it has no secondary index.
			oField = .newField
			With oField
				.Name = "IDSAFNOTE"
				.FType = SAFDataType.sqlInteger
				.Attributes(ISAFFieldAttributeEnum.fldFixed) = True
				.Attributes(ISAFFieldAttributeEnum.fldNoSort) = True
			End With
			.Add(oField)
			
			' IDSAFUSER, IDGDOCUMENT and IDSAFFILE are the only secondary indexes, and each pairs
			' with one I_SAFNoteRow_* entry in SAFOA_ClusterSettings.
			oField = .newField
			With oField
				.Name = "IDSAFUSER"
				.FType = SAFDataType.sqlInteger
				.Attributes(ISAFFieldAttributeEnum.fldFixed) = True
				.Attributes(ISAFFieldAttributeEnum.fldNoSort) = True
				.IndexType = IndexTypeEnum.IndexSecondary
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "IDEREMPLOYEE"
				.FType = SAFDataType.sqlInteger
				.Attributes(ISAFFieldAttributeEnum.fldFixed) = True
				.Attributes(ISAFFieldAttributeEnum.fldNoSort) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "IDGDOCUMENT"
				.FType = SAFDataType.sqlInteger
				.Attributes(ISAFFieldAttributeEnum.fldFixed) = True
				.Attributes(ISAFFieldAttributeEnum.fldNoSort) = True
				.IndexType = IndexTypeEnum.IndexSecondary
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "IDEREMPLOYEECAT"
				.FType = SAFDataType.sqlInteger
				.Attributes(ISAFFieldAttributeEnum.fldFixed) = True
				.Attributes(ISAFFieldAttributeEnum.fldNoSort) = True
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "IDSAFFILE"
				.FType = SAFDataType.sqlInteger
				.Attributes(ISAFFieldAttributeEnum.fldFixed) = True
				.Attributes(ISAFFieldAttributeEnum.fldNoSort) = True
				.IndexType = IndexTypeEnum.IndexSecondary
			End With
			.Add(oField)
			
			' Each of the six link fields names a target object, shares the same link flags, and
			' queries "ID=<?>" with its LinkProperty mapping ID to one of the integer columns
			' above. Renaming such a column means changing the matching LinkProperty.Value as
			' well.
			oField = .newField
			With oField
				.Name = "SAFNOTE"
				.FType = SAFDataType.sqlInternalID
				.LinkObject = "SAFNOTE"
				.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.linkOneToOne Or SAFTypeLibNET.LinkAttributeEnum.linkRefresh Or SAFTypeLibNET.LinkAttributeEnum.linkCopy
				.LinkQuery = "ID=<?>"
				With .LinkProperty
					.Name = "ID"
					.Value = "IDSAFNOTE"
				End With
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "SAFUSER"
				.FType = SAFDataType.sqlInternalID
				.LinkObject = "SAFUSER"
				.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.linkOneToOne Or SAFTypeLibNET.LinkAttributeEnum.linkRefresh Or SAFTypeLibNET.LinkAttributeEnum.linkCopy
				.LinkQuery = "ID=<?>"
				With .LinkProperty
					.Name = "ID"
					.Value = "IDSAFUSER"
				End With
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "EREMPLOYEE"
				.FType = SAFDataType.sqlInternalID
				.LinkObject = "EREMPLOYEE"
				.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.linkOneToOne Or SAFTypeLibNET.LinkAttributeEnum.linkRefresh Or SAFTypeLibNET.LinkAttributeEnum.linkCopy
				.LinkQuery = "ID=<?>"
				With .LinkProperty
					.Name = "ID"
					.Value = "IDEREMPLOYEE"
				End With
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "GDOCUMENT"
				.FType = SAFDataType.sqlInternalID
				.LinkObject = "GDOCUMENT"
				.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.linkOneToOne Or SAFTypeLibNET.LinkAttributeEnum.linkRefresh Or SAFTypeLibNET.LinkAttributeEnum.linkCopy
				.LinkQuery = "ID=<?>"
				With .LinkProperty
					.Name = "ID"
					.Value = "IDGDOCUMENT"
				End With
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "EREMPLOYEECAT"
				.FType = SAFDataType.sqlInternalID
				.LinkObject = "EREMPLOYEECAT"
				.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.linkOneToOne Or SAFTypeLibNET.LinkAttributeEnum.linkRefresh Or SAFTypeLibNET.LinkAttributeEnum.linkCopy
				.LinkQuery = "ID=<?>"
				With .LinkProperty
					.Name = "ID"
					.Value = "IDEREMPLOYEECAT"
				End With
			End With
			.Add(oField)
			
			oField = .newField
			With oField
				.Name = "SAFFILE"
				.FType = SAFDataType.sqlInternalID
				.LinkObject = "SAFFILE"
				.LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.linkOneToOne Or SAFTypeLibNET.LinkAttributeEnum.linkRefresh Or SAFTypeLibNET.LinkAttributeEnum.linkCopy
				.LinkQuery = "ID=<?>"
				With .LinkProperty
					.Name = "ID"
					.Value = "IDSAFFILE"
				End With
			End With
			.Add(oField)
		End With
		
		' The query is set after the fields are built and reads every column of SAFNOTEROW.
		mData.Query = "SELECT * FROM SAFNOTEROW"
	End Sub
	
	Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
		Get
			' The constant type name reported to the engine and callers.
			ISAFObject_SAFType = "SAFNoteRow"
		End Get
	End Property
	
	''' <summary>
	''' This and the members below forward straight to mData and return its results unchanged.
	''' </summary>
	Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
		ISAFObject_Init = mData.Init
	End Function
	
	Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
		ISAFObject_AddNew = mData.AddNew
	End Function
	
	Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
		ISAFObject_Update = mData.Update
	End Function
	
	Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
		ISAFObject_CancelUpdate = mData.CancelUpdate
	End Function
	
	Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
		ISAFObject_Delete = mData.Delete
	End Function
	
	Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
		ISAFObject_Move = mData.Move(off, start)
	End Function
	
	Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
		ISAFObject_FirstRec = mData.FirstRec
	End Function
	
	Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
		ISAFObject_LastRec = mData.LastRec
	End Function
	
	Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
		ISAFObject_PrevRec = mData.PrevRec
	End Function
	
	Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
		ISAFObject_NextRec = mData.NextRec
	End Function
	
	Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
		Get
			ISAFObject_Count = mData.Count
		End Get
	End Property
	
	Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
		ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
	End Function
	
	Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
		ISAFObject_Find = mData.Find(vFind, direction)
	End Function
	
	Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
		ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
	End Function
	
	Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
		Get
			ISAFObject_LinkProperty = mData.LinkProperty
		End Get
	End Property
	
	Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = - 1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
		ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
	End Function
	
	Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
		Get
			ISAFObject_Fields = mData.Fields
		End Get
	End Property
	
	''' <summary>
	''' The getter passes pIndex unchanged, so it handles dotted names only as far as mData does;
	''' only the setter splits them.
	''' </summary>
	Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
		Get
			ISAFObject_Field = mData.Field(pIndex)
		End Get
		Set(ByVal Value As Object)
			' Object references, other than strings, are passed by reference. Plain values and
			' strings go through let_Field.
			If IsReference(Value) AndAlso Not TypeOf Value Is String Then
				mData.Field(pIndex) = Value
			Else
				' A dotted name writes into a linked row. Example: "SAFNOTE.Status" gives pos 8,
				' reads mData.Field("SAFNOTE") and sets that row's "Status". Only the first dot
				' splits, so "A.B.C" passes "B.C" on to the row from field A.
				If InStr(1, pIndex, ".") > 0 Then
					' Writing by path is switched on before the linked row is
					' changed.
					mData.let_Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
					Dim pos As Integer = InStr(1, pIndex, ".")
					' The part before the dot must name a link field whose value is an ISAFObject,
					' such as SAFNOTE; otherwise the cast or the next call fails.
					Dim clusteredRow As ISAFObject = mData.Field(Left(pIndex, pos - 1))
					clusteredRow.Field(Mid(pIndex, pos + 1)) = Value
				Else
					mData.let_Field(pIndex, Value)
				End If
			End If
		End Set
	End Property
	
	Private Property ISAFObject_Order() As String Implements ISAFObject.Order
		Get
			ISAFObject_Order = mData.Order
		End Get
		Set(ByVal Value As String)
			mData.Order = Value
		End Set
	End Property
	
	Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
		Get
			ISAFObject_Filter = mData.Filter
		End Get
		Set(ByVal Value As String)
			mData.Filter = Value
		End Set
	End Property
	
	Private Property ISAFObject_Query() As String Implements ISAFObject.Query
		Get
			ISAFObject_Query = mData.Query
		End Get
		Set(ByVal Value As String)
			mData.Query = Value
		End Set
	End Property
	
	Private ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
		Get
			ISAFObject_BOF = mData.BOF
		End Get
	End Property
	
	Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
		Get
			ISAFObject_EOF = mData.EOF
		End Get
	End Property
	
	''' <summary>
	''' After a successful check both inner branches return True, so the result always equals
	''' mData.IsValid.
	''' </summary>
	Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
		Get
			Dim bValid As Boolean = mData.IsValid
			' The engine's error text is kept so the SAFErrorDescription attribute can return it
			' after validation fails.
			If Not bValid Then
				' Overwritten only on failure, so after a later successful check the field still
				' holds the earlier failure text.
				mErrorDescription = mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription)
				ISAFObject_IsValid = False
			Else
				If mData.EOF Then
					ISAFObject_IsValid = True
				Else
					ISAFObject_IsValid = bValid
				End If
			End If
		End Get
	End Property
	
	Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
		Get
			ISAFObject_Bookmark = mData.Bookmark
		End Get
		Set(ByVal Value As Object)
			mData.Bookmark = Value
		End Set
	End Property
	
	Private Property ISAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
		Get
			Select Case index
				' A fresh params object is built on each read. Clustered and Primary name this
				' table's columns, and the index entries must match the IndexSecondary fields in
				' InitFields.
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_ClusterSettings
					Dim linkParams As ISAFParams
					linkParams = mSAFConnect.Parent.newISAFParams
					' "Clustered" and "Primary" are column names of this table, IDSAFNote and ID.
					SAFServFunctions.ParamsValue(linkParams, "Clustered") = "IDSAFNote"
					SAFServFunctions.ParamsValue(linkParams, "Primary") = "ID"
					' Each index entry maps its "Field_1" key to the indexed column, using the
					' same names as the IndexSecondary fields.
					SAFServFunctions.ParamsValue(linkParams, "I_SAFNoteRow_IDSAFUSER", "Field_1") = "IDSAFUSER"
					SAFServFunctions.ParamsValue(linkParams, "I_SAFNoteRow_IDGDOCUMENT", "Field_1") = "IDGDOCUMENT"
					SAFServFunctions.ParamsValue(linkParams, "I_SAFNoteRow_IDSAFFILE", "Field_1") = "IDSAFFILE"
					ISAFObject_Attributes = linkParams
					
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription
					ISAFObject_Attributes = mErrorDescription
					
				' objCancel and objAsyncStatus always read False here without consulting mData.
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.objCancel
					ISAFObject_Attributes = False
					
				Case SAFTypeLibNET.ISAFObjectAttributeEnum.objAsyncStatus
					ISAFObject_Attributes = False
					
				Case Else
					' Every attribute not handled above is read from the engine object.
					ISAFObject_Attributes = mData.Attributes(index)
			End Select
		End Get
		Set(ByVal Value As Object)
			' Set uses the same split as Field: references are assigned, and plain values go
			' through let_Attributes.
			If IsReference(Value) AndAlso Not TypeOf Value Is String Then
				mData.Attributes(index) = Value
			Else
				mData.let_Attributes(index, Value)
			End If
		End Set
	End Property
	
	Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
		Get
			ISAFObject_Tag = mData.Tag
		End Get
		Set(ByVal Value As Object)
			mData.Tag = Value
		End Set
	End Property
	
	''' <summary>
	''' The first assignment fixes which engine object this wrapper uses.
	''' </summary>
	Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
		Get
			ISAFObject_SAFConnect = mSAFConnect
		End Get
		Set(ByVal Value As ISAFConnect)
			mSAFConnect = Value
			' Later assignments replace only mSAFConnect; mData keeps the connection it received
			' here. mData's Parent and SAFConnect are set before InitFields builds the fields on
			' it.
			If mData Is Nothing Then
				mData = mSAFConnect.GetISAFObjectImpl
				mData.Parent = Me
				mData.SAFConnect = mSAFConnect
				InitFields()
			End If
		End Set
	End Property
	
	''' <summary>
	''' Stored and returned only; it is not passed on to mData.
	''' </summary>
	Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
		Get
			ISAFObject_Parent = mParent
		End Get
		Set(ByVal Value As ISAFObject)
			mParent = Value
		End Set
	End Property
End Class
