' Wraps a generic data object supplied by the connection and gives it the layout of the SAFFILE
' table, forwarding almost every ISAFObject member to it unchanged. The inner object is created
' and its fields defined only when SAFConnect is first assigned, so every member that reads mData
' needs that assignment first. IsValid adds a FileGUID check and Execute routes "UpdateTableStruc"
' through a one-time schema change before delegating. Attributes answers cluster settings, the
' dependent-object list, the error text and the translation flags itself and passes every other
' index to the inner object. Option Compare Text makes string comparisons such as Select Case name
' case-insensitive.
Option Compare Text
Option Explicit On
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions


<System.Runtime.InteropServices.ProgId("SAFFile_NET.SAFFile"),
 System.Runtime.InteropServices.ComVisible(True),
 System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject)),
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class SAFFile
	Implements ISAFObject


	''' <summary>
	''' Connection used for options, raw SQL, translations and new parameter sets; it is assigned
	''' only through the SAFConnect property.
	''' </summary>
	Private mSAFConnect As ISAFConnect
	''' <summary>
	''' Inner object that does the record work; created once in the SAFConnect setter with this
	''' wrapper as its Parent.
	''' </summary>
	Private mData As ISAFObject
	''' <summary>
	''' Only stored and returned by Parent; it is never passed to the inner object.
	''' </summary>
	Private mParent As ISAFObject

	''' <summary>
	''' This is set only by IsValid and read back through SAFErrorDescription.
	''' </summary>
	Private mErrorDescription As String = ""

	''' <summary>
	''' Checks run in order: inner validity first, then the EOF shortcut, then the FileGUID value. A
	''' failure stores its reason in mErrorDescription for the SAFErrorDescription attribute.
	''' </summary>
	Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
		Get
			If Not mData.IsValid Then
				' Copies the inner object's reason so that reading SAFErrorDescription through
				' this wrapper reports it.
				mErrorDescription = CStr(mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
				Return False
			End If
			' With no current record there is no FileGUID to check, so the record counts as valid.
			If mData.EOF = True Then
				Return True
			End If
			' OrElse short-circuits, so CStr never receives DBNull, which would throw
			' InvalidCastException.
			If IsDBNull(mData.Field("FileGUID")) OrElse CStr(mData.Field("FileGUID")) = "" Then
				' The message is the translated field name joined directly to the translated rule
				' text, with no separator added.
				mErrorDescription = mSAFConnect.Parent.Translate("FileGUID", SAFLanguageEnum.langCurrent, SAFLanguageEnum.langEnglish) & mSAFConnect.Parent.Translate("Err_MustHaveAValue", SAFLanguageEnum.langCurrent, SAFLanguageEnum.langEnglish)
				Return False
			End If
			Return True
		End Get
	End Property

	''' <summary>
	''' Runs a one-time FileGUID migration when Action is "Update_View" and the LastStrucChange
	''' option is below 43059. For example, a stored value of 0 runs it and 43059 or more skips it.
	''' The inner UpdateTableStruc runs afterwards in every case.
	''' </summary>
	Private Function UpdateTableStruc(ByRef params As ISAFParams) As Object
		Dim lastStrucChange As Integer
		lastStrucChange = mSAFConnect.GetOption(0, "Database", "LastStrucChange", 0, False)
		If CStr(SAFServFunctions.ParamsValue(params, "Action")) = "Update_View" AndAlso lastStrucChange < 43059 Then

			' The index is dropped first because SQL Server refuses ALTER COLUMN on a column that
			' an index depends on. It is not recreated in this method.
			mSAFConnect.ExecuteSQL("IF EXISTS (SELECT *  FROM sys.indexes  WHERE name='I_SAFFile_FILEGUID' AND object_id = OBJECT_ID('dbo.SAFFile')) DROP INDEX I_SAFFile_FILEGUID ON dbo.SAFFile", SQLExecuteEnum.SQLExecuteNormal)
			' Gives existing null rows a value first; otherwise the NOT NULL change below would
			' fail.
			mSAFConnect.ExecuteSQL("update dbo.SAFFile set FileGUID=newid() where FileGUID is null", SQLExecuteEnum.SQLExecuteNormal)
			mSAFConnect.ExecuteSQL("ALTER TABLE dbo.SAFFile ALTER COLUMN FileGUID uniqueidentifier NOT NULL", SQLExecuteEnum.SQLExecuteNormal)

		End If
		Return mData.Execute("UpdateTableStruc", params, 0)
	End Function

	'''Executa un stored procedure din baza de date
	'''Numele stored procedure-ului
	'''Obiect ISAFParams cu ajutorul caruia se pot face legaturile cu parametrii stored procedure-ului
	'''ID-ul obiectului
	'''Rezultatul stored procedure-ului
	Private Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
		' params is ByRef, so a set built here is also handed back to the caller. When the caller
		' supplies params, pID is ignored.
		If params Is Nothing Then
			params = mSAFConnect.Parent.newISAFParams()
			If pID <> 0 Then
				' Only a nonzero pID is stored; the inner call below always gets 0. For example,
				' Execute("X", Nothing, 5) sends params with ID = 5 and pID 0.
				SAFServFunctions.ParamsValue(params, "ID", "1") = pID
			End If
		End If
		Select Case name
			Case "UpdateTableStruc"
				Return UpdateTableStruc(params)
			Case Else
				Return mData.Execute(name, params, 0)
		End Select
	End Function

	''' <summary>
	''' Clears and rebuilds the whole field list, then sets the query. ID is the required primary
	''' key, FILEGUID defaults to newid(), and most data columns are read-only.
	''' </summary>
	Private Sub InitFields()
		Dim fld As ISAFField
		With mData.Fields
			.Clear()
			fld = .newField()
			With fld
				.Name = "ID"
				.FType = SAFDataType.[Long]
				.Attributes(ISAFFieldAttributeEnum.Required) = True
				.Attributes(ISAFFieldAttributeEnum.Selectable) = True
				.IndexType = IndexTypeEnum.IndexPrimary
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "SYS_FLAGS"
				.FType = SAFDataType.[Integer]
				.Attributes(ISAFFieldAttributeEnum.Selectable) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "WIDTH"
				.FType = SAFDataType.[Long]
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "TS"
				.FType = SAFDataType.[Date]
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)


			fld = .newField()
			With fld
				.Name = "SAFINDEX"
				.FType = SAFDataType.Text
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.NotNull) = True
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "NAME"
				.FType = SAFDataType.Text
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.NotNull) = True
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "HEIGHT"
				.FType = SAFDataType.[Long]
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "FILEPATH"
				.FType = SAFDataType.Text
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.NotNull) = True
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "FILENAME"
				.FType = SAFDataType.Text
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.NotNull) = True
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "FILEGUID"
				.FType = SAFDataType.guid
				.DefaultValue = "newid()"
				.Attributes(ISAFFieldAttributeEnum.Selectable) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "FILEDATA"
				.FType = SAFDataType.Image
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)

			fld = .newField()
			With fld
				.Name = "DESCRIPTION"
				.FType = SAFDataType.Clob
				.Attributes(ISAFFieldAttributeEnum.[ReadOnly]) = True
			End With
			.Add(fld)

			' Collection field whose link property pairs the child column IDSAFFILE with this
			' record's ID, filtered by the LinkQuery with its <?> placeholder.
			fld = .newField()
			With fld
				.Name = "GRCOMMENT"
				.FType = SAFDataType.Collection
				.LinkObject = "GRCOMMENT"
				.LinkAttributes = LinkAttributeEnum.lnkIsMember
				.LinkQuery = "IDSAFFILE=<?>"
				With .LinkProperty
					.Name = "IDSAFFILE"
					.Value = "ID"
				End With
			End With
			.Add(fld)


		End With
		' Set after the fields so the query belongs to the finished field list.
		mData.Query = "SELECT * FROM SAFFILE"
	End Sub

	Public ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
		Get
			SAFType = "SAFFile"
		End Get
	End Property

	''' <summary>
	''' Init and the record operations below pass straight through to the inner object and return
	''' its result.
	''' </summary>
	Private Function Init() As Boolean Implements ISAFObject.Init
		Init = mData.Init()
	End Function
	Private Function AddNew() As Boolean Implements ISAFObject.AddNew
		AddNew = mData.AddNew()
	End Function
	Private Function Update() As Boolean Implements ISAFObject.Update
		Update = mData.Update
	End Function
	Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
		CancelUpdate = mData.CancelUpdate
	End Function
	Private Function Delete() As Boolean Implements ISAFObject.Delete
		Delete = mData.Delete()
	End Function

	''' <summary>
	''' The start value, including its vbNullString default, is passed on as given.
	''' </summary>
	Private Function Move(ByVal off As Integer, Optional ByVal start As Object = vbNullString) As Boolean Implements ISAFObject.Move
		Move = mData.Move(off, start)
	End Function

	Private Function FirstRec() As Boolean Implements ISAFObject.FirstRec
		FirstRec = mData.FirstRec()
	End Function
	Private Function LastRec() As Boolean Implements ISAFObject.LastRec
		LastRec = mData.LastRec()
	End Function
	Private Function PrevRec() As Boolean Implements ISAFObject.PrevRec
		PrevRec = mData.PrevRec()
	End Function
	Private Function NextRec() As Boolean Implements ISAFObject.NextRec
		NextRec = mData.NextRec()
	End Function

	Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
		Get
			Count = mData.Count
		End Get
	End Property

	Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
		Requery = mData.Requery(memberQuery, deep, localQuery)
	End Function

	Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
		Find = mData.Find(vFind, direction)
	End Function

	Private Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
		ChangeStructure = mData.ChangeStructure(newFields)
	End Function

	Private ReadOnly Property LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
		Get
			Return mData.LinkProperty
		End Get
	End Property

	''' <summary>
	''' Defaults are passed through unchanged, such as rows = -1.
	''' </summary>
	Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = vbNullString, Optional ByVal fields As Object = vbNullString, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
		GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
	End Function

	Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
		Get
			Fields = mData.Fields
		End Get
	End Property

	''' <summary>
	''' Reads always come from the inner object. Writes choose a path by value kind and by whether
	''' the name holds a dot.
	''' </summary>
	Private Property Item(ByVal pIndex As String) As Object Implements ISAFObject.Field
		Get
			Item = mData.Field(pIndex)
		End Get
		Set(ByVal value As Object)
			' IsReference is also True for String, so strings are excluded here and take the value
			' path.
			If IsReference(value) AndAlso Not (TypeOf value Is String) Then
				mData.Field(pIndex) = value
			Else
				' A dotted name such as "GRCOMMENT.TEXT" is split at the first dot only. For that
				' name locInd is 10, the nested field is "GRCOMMENT" and "TEXT" is assigned on it.
				' Object values never reach this split.
				If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
					' SAFOA_LetFieldByPath is set on mData, not on the nested object that
					' receives the value.
					mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
					Dim locInd As Integer
					locInd = InStr(1, pIndex, ".", CompareMethod.Binary)
					' CType throws InvalidCastException if the named field does not hold an
					' ISAFObject.
					CType(mData.Field(Left(pIndex, locInd - 1)), ISAFObject).Field(Mid(pIndex, locInd + 1)) = value
				Else
					' Plain values go through let_Field rather than the reference-assigning
					' setter.
					mData.let_Field(pIndex, value)
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' Order, Filter and Query read and write the inner object directly; no copy is kept here.
	''' </summary>
	Private Property Order() As String Implements ISAFObject.Order
		Get
			Order = mData.Order
		End Get
		Set(ByVal Value As String)
			mData.Order = Value
		End Set
	End Property

	Private Property Filter() As String Implements ISAFObject.Filter
		Get
			Filter = mData.Filter
		End Get
		Set(ByVal Value As String)
			mData.Filter = Value
		End Set
	End Property

	Private Property Query() As String Implements ISAFObject.Query
		Get
			Query = mData.Query
		End Get
		Set(ByVal Value As String)
			mData.Query = Value
		End Set
	End Property

	Private ReadOnly Property BOF() As Boolean Implements ISAFObject.BOF
		Get
			Return mData.BOF
		End Get
	End Property

	Private ReadOnly Property EOF() As Boolean Implements ISAFObject.EOF
		Get
			Return mData.EOF
		End Get
	End Property

	''' <summary>
	''' Bookmarks are whatever the inner object issues and accepts.
	''' </summary>
	Private Property Bookmark() As Object Implements ISAFObject.Bookmark
		Get
			Return mData.Bookmark
		End Get
		Set(ByVal Value As Object)
			mData.Bookmark = Value
		End Set
	End Property

	''' <summary>
	''' Get answers five indexes locally and sends the rest to the inner object. Set always writes
	''' to the inner object.
	''' </summary>
	Private Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
		Get
			Select Case index
				Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
					Dim params As ISAFParams
					' A new parameter set is built on every read, with both the clustered and the
					' primary key on ID.
					params = mSAFConnect.Parent.newISAFParams
					SAFServFunctions.ParamsValue(params, "Clustered") = "ID"
					SAFServFunctions.ParamsValue(params, "Primary") = "ID"
					Attributes = params
				Case ISAFObjectAttributeEnum.SAFOA_DependentObjects
					Dim referedBy As Object(,)
					' ReDim(21, 2) gives 22 rows of three columns: object name, referencing column
					' and a flag that is True on every row.
					ReDim referedBy(21, 2)
					referedBy(0, 0) = "GDocument" : referedBy(0, 1) = "IDSAFFILE" : referedBy(0, 2) = True
					referedBy(1, 0) = "GRArticle" : referedBy(1, 1) = "IDSAFFILE" : referedBy(1, 2) = True
					referedBy(2, 0) = "GRComment" : referedBy(2, 1) = "IDSAFFILE" : referedBy(2, 2) = True
					referedBy(3, 0) = "EREmployee" : referedBy(3, 1) = "IDSAFFILE" : referedBy(3, 2) = True
					referedBy(4, 0) = "WRPerson" : referedBy(4, 1) = "IDSAFFILE" : referedBy(4, 2) = True
					referedBy(5, 0) = "SAFNoteRow" : referedBy(5, 1) = "IDSAFFILE" : referedBy(5, 2) = True
					referedBy(6, 0) = "SAFNote" : referedBy(6, 1) = "IDSAFFILE" : referedBy(6, 2) = True
					referedBy(7, 0) = "CRCapitalAssets" : referedBy(7, 1) = "IDSAFFILE" : referedBy(7, 2) = True
					referedBy(8, 0) = "GDContract" : referedBy(8, 1) = "IDSAFFILE" : referedBy(8, 2) = True
					referedBy(9, 0) = "GRReport" : referedBy(9, 1) = "IDSAFFILE" : referedBy(9, 2) = True
					referedBy(10, 0) = "WRPersonWork" : referedBy(10, 1) = "IDSAFFILE" : referedBy(10, 2) = True
					referedBy(11, 0) = "WRPersonDependent" : referedBy(11, 1) = "IDSAFFILE" : referedBy(11, 2) = True
					referedBy(12, 0) = "ERPersonSanction" : referedBy(12, 1) = "IDSAFFILE" : referedBy(12, 2) = True
					referedBy(13, 0) = "ERPersonLanguage" : referedBy(13, 1) = "IDSAFFILE" : referedBy(13, 2) = True
					referedBy(14, 0) = "ERPersonActivity" : referedBy(14, 1) = "IDSAFFILE" : referedBy(14, 2) = True
					referedBy(15, 0) = "ERPersonDocument" : referedBy(15, 1) = "IDSAFFILE" : referedBy(15, 2) = True
					referedBy(16, 0) = "ERPersonTraining" : referedBy(16, 1) = "IDSAFFILE" : referedBy(16, 2) = True
					referedBy(17, 0) = "ERPersonSupplies" : referedBy(17, 1) = "IDSAFFILE" : referedBy(17, 2) = True
					referedBy(18, 0) = "WRPersonEducation" : referedBy(18, 1) = "IDSAFFILE" : referedBy(18, 2) = True
					referedBy(19, 0) = "WRPersonDisability" : referedBy(19, 1) = "IDSAFFILE" : referedBy(19, 2) = True
					referedBy(20, 0) = "WRPersonVacation" : referedBy(20, 1) = "IDSAFFILE" : referedBy(20, 2) = True
					referedBy(21, 0) = "WRPersonAuto" : referedBy(21, 1) = "IDSAFFILE" : referedBy(21, 2) = True
					Attributes = referedBy
				Case ISAFObjectAttributeEnum.SAFErrorDescription
					' Returns the wrapper's own text, which changes only when IsValid fails, not
					' the inner object's current text.
					Return mErrorDescription
				Case ISAFObjectAttributeEnum.soaTranslateIsActive
					' Both translation attributes are fixed at False whatever the inner object
					' holds.
					Return False
				Case ISAFObjectAttributeEnum.soaTranslateOwner
					Return False
				Case Else
					Return mData.Attributes(index)
			End Select
		End Get
		Set(ByVal Value As Object)
			' Objects are assigned by reference and strings or values go through let_Attributes.
			' Writing an index that Get answers locally does not change what Get returns.
			If IsReference(Value) AndAlso Not TypeOf Value Is String Then
				mData.Attributes(index) = Value
			Else
				mData.let_Attributes(index, Value)
			End If
		End Set
	End Property

	Private Property Tag() As Object Implements ISAFObject.Tag
		Get
			Return mData.Tag
		End Get
		Set(ByVal Value As Object)
			mData.Tag = Value
		End Set
	End Property

	''' <summary>
	''' Only the first assignment creates the inner object. Later assignments replace mSAFConnect
	''' here, but the inner object keeps the first connection.
	''' </summary>
	Private Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
		Get
			Return mSAFConnect
		End Get
		Set(ByVal Value As ISAFConnect)
			mSAFConnect = Value
			If mData Is Nothing Then
				mData = mSAFConnect.GetISAFObjectImpl()
				' Parent and connection are set on the inner object before InitFields, which works
				' on its field list.
				mData.Parent = Me
				mData.SAFConnect = mSAFConnect
				InitFields()
			End If
		End Set
	End Property

	Private Property Parent() As ISAFObject Implements ISAFObject.Parent
		Get
			Return mParent
		End Get
		Set(ByVal Value As ISAFObject)
			mParent = Value
		End Set
	End Property
End Class
