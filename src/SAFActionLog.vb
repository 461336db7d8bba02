' Defines an action-log record set exposed to COM as an ISAFObject, storing user, host,
' application, timestamp and action entries in the SAFACTIONLOG table. Behaviour comes from an
' inner ISAFObject obtained from the connection. Setting SAFConnect for the first time creates
' that inner object, links it back to this instance and builds its field schema and query through
' InitFields. Most members then forward to it unchanged. The exceptions are a fixed SAFType, a
' Parent kept locally, cluster and index settings served from the Attributes getter, and an error
' text captured when IsValid fails. SAFConnect must be set before any other member is used.
Imports Mellaria.SAF.ServFunctions.SAFServFunctions
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports System.Runtime.InteropServices

<ProgId("SAFActionLog_NET.SAFActionLog"), ComVisible(True), ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(ISAFObject))> Public Class SAFActionLog
	Implements ISAFObject
	Private mSAFConnect As ISAFConnect
	Private mData As ISAFObject
	Private mParent As ISAFObject
	''' <summary>
	''' Holds the inner object's error text from the most recent failed IsValid check; the
	''' SAFErrorDescription attribute returns it.
	''' </summary>
	Private mErrorDescription As String = ""

	Private Function Execute(ByVal name As String, Optional ByRef [params] As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements SAFTypeLibNET.ISAFObject.Execute
		If [params] Is Nothing Then
			' Params are built from the stored connection field, not the property. A non-zero pID
			' is written under the path ID/1 only when the caller passed no params; supplied
			' params are sent on unchanged.
			[params] = mSAFConnect.Parent.newISAFParams
			If pID <> 0 Then ParamsValue([params], {"ID", "1"}) = pID
		End If
		Dim vName As String = name
		Return mData.Execute(name, [params])
	End Function

	''' <summary>
	''' Replaces the inner object's fields with the log schema and sets its query. It is called only
	''' from the first SAFConnect assignment, so the schema is built once per instance.
	''' </summary>
	Private Sub InitFields()
		Dim vField As SAFTypeLibNET.ISAFField

		With mData.Fields
			' Clearing first means the fields added below are the whole schema, with nothing left
			' over from the inner object.
			.Clear()

			' ID is the identity key with the primary index; the cluster settings in Attributes
			' name it as both the clustered and the primary column.
			vField = .newField
			With vField
				.Name = "ID"
				.FType = SAFDataType.SAFDT_Integer
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Identity) = True
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Key) = True
				.IndexType = IndexTypeEnum.IndexPrimary
			End With
			.Add(vField)

			' SYS_FLAGS is a byte that is marked as a key but given no index.
			vField = .newField
			With vField
				.Name = "SYS_FLAGS"
				.FType = SAFDataType.SAFDT_Byte
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Key) = True
			End With
			.Add(vField)

			' All text columns here share a size of 127 and are marked Basic and Persistent.
			vField = .newField
			With vField
				.Name = "USERNAME"
				.FType = SAFDataType.SAFDT_String
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Basic) = True
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Persistent) = True
			End With
			.Add(vField)

			vField = .newField
			With vField
				' TS gets a secondary index that matches the I_SAFActionLog_TS entry in the
				' cluster settings, so the two must be changed together.
				.Name = "TS"
				.FType = SAFDataType.SAFDT_Date
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Persistent) = True
				.IndexType = IndexTypeEnum.IndexSecondary
			End With
			.Add(vField)

			vField = .newField
			With vField
				.Name = "SAFTYPE"
				.FType = SAFDataType.SAFDT_String
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Basic) = True
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Persistent) = True
			End With
			.Add(vField)


			vField = .newField
			With vField
				.Name = "MIN_ID"
				.FType = SAFDataType.SAFDT_Integer
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Persistent) = True
			End With
			.Add(vField)

			vField = .newField
			With vField
				.Name = "MAX_ID"
				.FType = SAFDataType.SAFDT_Integer
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Persistent) = True
			End With
			.Add(vField)

			vField = .newField
			With vField
				.Name = "HOSTNAME"
				.FType = SAFDataType.SAFDT_String
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Basic) = True
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Persistent) = True
			End With
			.Add(vField)

			vField = .newField
			With vField
				.Name = "APPNAME"
				.FType = SAFDataType.SAFDT_String
				.Size = 127
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Basic) = True
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Persistent) = True
			End With
			.Add(vField)

			vField = .newField
			With vField
				.Name = "ACTION"
				.FType = SAFDataType.SAFDT_Integer
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Persistent) = True
			End With
			.Add(vField)

			vField = .newField
			With vField
				' IDSAFUSER is a filterable key with a secondary index, matching
				' I_SAFActionLog_IDSAFUSER in the cluster settings; the SAFUSER link below pairs
				' ID with it.
				.Name = "IDSAFUSER"
				.FType = SAFDataType.SAFDT_Integer
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Key) = True
				.Attributes(ISAFFieldAttributeEnum.SAFFA_Filterable) = True
				.IndexType = IndexTypeEnum.IndexSecondary
			End With
			.Add(vField)

			vField = .newField
			With vField
				.Name = "SAFUSER"
				' A lookup link to SAFUSER rather than a stored column: its link property pairs
				' the name ID with the value IDSAFUSER, and LinkQuery is "ID=<?>".
				.FType = SAFDataType.SAFDT_Link
				.LinkObject = "SAFUSER"
				.LinkAttributes = LinkAttributeEnum.SAFLKA_Lookup
				.LinkQuery = "ID=<?>"
				With .LinkProperty
					.Name = "ID"
					.Value = "IDSAFUSER"
				End With
			End With
			.Add(vField)

		End With

		' The query reads every column of the table, so any field added above must exist in
		' SAFACTIONLOG.
		mData.Query = "SELECT * FROM SAFACTIONLOG"
	End Sub

	Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
		Get
			' Always this fixed name, whatever the inner object reports.
			SAFType = "SAFActionLog"
		End Get
	End Property

	Private Function Init() As Boolean Implements ISAFObject.Init
		Return mData.Init
	End Function

	Private Function AddNew() As Boolean Implements ISAFObject.AddNew
		AddNew = mData.AddNew
	End Function

	Private Function Update() As Boolean Implements ISAFObject.Update
		Update = mData.Update
	End Function

	Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
		Return mData.CancelUpdate
	End Function

	Private Function Delete() As Boolean Implements ISAFObject.Delete
		Return mData.Delete
	End Function

	Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
		Return mData.Move(off, start)
	End Function

	Private Function FirstRec() As Boolean Implements ISAFObject.FirstRec
		Return mData.FirstRec
	End Function

	Private Function LastRec() As Boolean Implements ISAFObject.LastRec
		Return mData.LastRec
	End Function

	Private Function PrevRec() As Boolean Implements ISAFObject.PrevRec
		Return mData.PrevRec()
	End Function

	Private Function NextRec() As Boolean Implements ISAFObject.NextRec
		Return mData.NextRec
	End Function

	Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
		Get
			Return mData.Count
		End Get
	End Property

	Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
		Return mData.Requery(memberQuery, deep, localQuery)
	End Function

	Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
		Return mData.Find(vFind, direction)
	End Function

	Private Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
		Return mData.ChangeStructure(newFields)
	End Function

	Private ReadOnly Property LinkProperty() As SAFTypeLibNET.ISAFProperty Implements SAFTypeLibNET.ISAFObject.LinkProperty
		Get
			Return mData.LinkProperty
		End Get
	End Property

	Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
		Return mData.GetRows(rows, start, fields, includeBookmarks)
	End Function

	Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
		Get
			Return mData.Fields
		End Get
	End Property

	Private Property [Field](ByVal pIndex As String) As Object Implements ISAFObject.Field
		Get
			Return mData.Field(pIndex)
		End Get
		Set(value As Object)
			' Non-string object references are passed by reference; strings and values take the
			' let path. Unlike ISAFObjectImpl, a leading "@" gets no special case here.
			If IsReference(value) AndAlso TypeOf value IsNot String Then
				mData.Field(pIndex) = value
			Else
				' Only the first dot splits the name: "A.B.C" sets "B.C" on the object held in
				' field "A", after the path flag is set on the inner object.
				If InStr(1, pIndex, ".") > 0 Then
					Dim vCutPoint As Integer
					Dim vObject As ISAFObject

					mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
					vCutPoint = InStr(1, pIndex, ".")
					vObject = mData.Field(Left(pIndex, vCutPoint - 1))
					vObject.Field(Mid(pIndex, vCutPoint + 1)) = value
				Else
					mData.let_Field(pIndex, value)
				End If
			End If
		End Set
	End Property

	Private Property Order() As String Implements ISAFObject.Order
		Get
			Return mData.Order
		End Get
		Set(ByVal Value As String)
			mData.Order = Value
		End Set
	End Property

	Private Property Filter() As String Implements ISAFObject.Filter
		Get
			Return mData.Filter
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

	Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
		Get
			' On failure the error text is copied and False returned; on success the result is
			' True whether or not the record set is at EOF, since both branches below give True.
			Dim vRes As Boolean = mData.IsValid

			If Not vRes Then
				' The inner object's error text is copied so the SAFErrorDescription
				' attribute can return it. A successful check does not clear it, so the last
				' failure's text remains.
				mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)
				Return False
			Else
				If mData.EOF Then
					Return True
				Else
					Return vRes
				End If
			End If
		End Get
	End Property


	Private Property Bookmark() As Object Implements ISAFObject.Bookmark
		Get
			Return mData.Bookmark
		End Get
		Set(ByVal Value As Object)
			mData.Bookmark = Value
		End Set
	End Property

	Private Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
		Get
			Select Case index
				' Built fresh on each read: clustering and the primary index go on ID, and each
				' secondary index names its first field under Field_1.
				Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
					Dim vParams As ISAFParams

					vParams = mSAFConnect.Parent.newISAFParams
					ParamsValue(vParams, {"Clustered"}) = "ID"
					ParamsValue(vParams, {"Primary"}) = "ID"
					ParamsValue(vParams, {"I_SAFActionLog_TS", "Field_1"}) = "TS"
					ParamsValue(vParams, {"I_SAFActionLog_IDSAFUSER", "Field_1"}) = "IDSAFUSER"
					Attributes = vParams

				Case ISAFObjectAttributeEnum.SAFErrorDescription
					' Returns the text saved by the last failed IsValid; it is empty until a check
					' fails.
					Attributes = mErrorDescription

				Case ISAFObjectAttributeEnum.SAFOA_IsValidErrorNumber
					' This attribute and SAFOA_IsAborted are answered with False here, and
					' SAFOA_InLocal with True, without asking the inner object.
					Attributes = False

				Case ISAFObjectAttributeEnum.SAFOA_IsAborted
					Attributes = False

				Case ISAFObjectAttributeEnum.SAFOA_InLocal
					Attributes = True

				Case Else
					Attributes = mData.Attributes(index)
			End Select
		End Get
		Set(value As Object)
			' Object references use the property setter and strings or values use let_Attributes,
			' so the inner object receives each kind the way it expects. Unlike ISAFObjectImpl, no
			' attribute is handled locally.
			If IsReference(value) AndAlso TypeOf value IsNot String Then
				mData.Attributes(index) = value
			Else
				mData.let_Attributes(index, value)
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

	Private Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
		Get
			' Returns the stored connection, which may differ from the inner object's if the
			' property was set more than once.
			Return mSAFConnect
		End Get
		Set(ByVal Value As ISAFConnect)
			mSAFConnect = Value
			' Only the first assignment creates and configures the inner object; later ones
			' replace the stored connection but leave the inner object on the old one.
			If mData Is Nothing Then
				mData = mSAFConnect.GetISAFObjectImpl
				mData.Parent = Me
				mData.SAFConnect = mSAFConnect
				InitFields()
			End If
		End Set
	End Property

	Private Property Parent() As ISAFObject Implements ISAFObject.Parent
		Get
			' Kept locally and never passed to the inner object, whose Parent is always this
			' instance.
			Return mParent
		End Get
		Set(ByVal Value As ISAFObject)
			mParent = Value
		End Set
	End Property
End Class
