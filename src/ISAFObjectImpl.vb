' Presents an ISAFObject to COM that forwards nearly every call to an inner ISAFObject held in
' mData, so callers work with the inner object through this one. It runs in two modes. Before
' proxy mode, setting SAFConnect asks the connection for a new inner object and wires it back to
' this wrapper, while Parent and SAFConnect stay local. Assigning the Container attribute swaps in
' a caller-supplied inner object and switches to proxy mode, after which SAFType, SAFConnect and
' Parent are forwarded too. One of those two setters must run before any forwarding member,
' because mData starts as Nothing.
Imports System.Runtime.InteropServices
Imports Mellaria.SAF.ServFunctions.SAFServFunctions
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib

<ProgId("ISAFObjectImpl_NET.ISAFObjectImpl"), ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(Mellaria.SAF.SAFTypeLibNET.ISAFObject)), ComVisible(True)> Public Class ISAFObjectImpl
	Implements ISAFObject
	''' <summary>
	''' Connection kept only outside proxy mode; in proxy mode the SAFConnect property reads and
	''' writes the inner object's connection instead.
	''' </summary>
	Private mSAFConnect As ISAFConnect
	''' <summary>
	''' Inner object that receives the forwarded calls: built by the SAFConnect setter, or replaced
	''' through the Container attribute.
	''' </summary>
	Private mData As ISAFObject
	Private mParent As ISAFObject
	''' <summary>
	''' Becomes True when the Container attribute is assigned, and nothing in this class sets it
	''' back to False.
	''' </summary>
	Private mProxyActive As Boolean

	Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
		Get
			' In proxy mode the wrapped object's own type name is reported; otherwise a fixed
			' name.
			If mProxyActive Then
				SAFType = mData.SAFType
			Else
				SAFType = "ISAFObject"
			End If
		End Get
	End Property

	Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
		Get
			' Like most members here this reads mData directly, so it requires SAFConnect or the
			' Container attribute to have been set first.
			Count = mData.Count
		End Get
	End Property

	Private ReadOnly Property LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
		Get
			LinkProperty = mData.LinkProperty
		End Get
	End Property

	Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
		Get
			Fields = mData.Fields
		End Get
	End Property

	Private Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
		Get
			Field = mData.Field(pIndex)
		End Get
		Set(value As Object)
			' Object references other than strings go through the property setter, so the inner
			' object receives the reference itself; strings and value types take the branches
			' below.
			If IsReference(value) And TypeOf value IsNot String Then
				mData.Field(pIndex) = value
			Else
				' Character code 64 is "@", so names starting with "@" skip the dotted-path split
				' even when they contain a dot.
				If AscW(pIndex) = 64 Then
					mData.let_Field(pIndex, value)
				Else
					' A dotted name is a path: for "A.B" the value is set on field "B" of the
					' object stored in field "A".
					If InStr(1, pIndex, ".") > 0 Then
						Dim vCutPoint As Integer
						Dim vObject As ISAFObject

						' The path flag is set on this object's inner data, not on the object
						' reached through the path, and it stays set afterwards.
						mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
						vCutPoint = InStr(1, pIndex, ".")
						vObject = mData.Field(Left(pIndex, vCutPoint - 1))
						' Only the first dot is split, so for "A.B.C" the object from "A" receives
						' the name "B.C" and handles the rest itself.
						vObject.Field(Mid(pIndex, vCutPoint + 1)) = value
					Else
						mData.let_Field(pIndex, value)
					End If
				End If
			End If
		End Set
	End Property

	Private Property Order() As String Implements ISAFObject.Order
		Get
			Order = mData.Order
		End Get
		Set(ByVal Value As String)
			mData.Order = Value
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

	Private Property Filter() As String Implements ISAFObject.Filter
		Get
			Filter = mData.Filter
		End Get
		Set(ByVal Value As String)
			mData.Filter = Value
		End Set
	End Property

	Private ReadOnly Property BOF() As Boolean Implements ISAFObject.BOF
		Get
			BOF = mData.BOF
		End Get
	End Property

	Private ReadOnly Property EOF() As Boolean Implements ISAFObject.EOF
		Get
			EOF = mData.EOF
		End Get
	End Property

	Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
		Get
			IsValid = mData.IsValid
		End Get
	End Property

	Private Property Bookmark() As Object Implements ISAFObject.Bookmark
		Get
			Bookmark = mData.Bookmark
		End Get
		Set(ByVal Value As Object)
			mData.Bookmark = Value
		End Set
	End Property

	Private Property Attributes(ByVal pIndex As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
		Get
			Select Case pIndex
				Case ISAFObjectAttributeEnum.SAFOA_Container
					' Hands out the inner object so callers can reach it past this wrapper.
					Attributes = mData

				Case ISAFObjectAttributeEnum.SAFOA_InLocal
					' Reported as True here without asking the inner object.
					Attributes = True

				Case Else
					Attributes = mData.Attributes(pIndex)
			End Select
		End Get
		Set(value As Object)
			Select Case pIndex
				Case ISAFObjectAttributeEnum.SAFOA_Container
					' The previous inner object is dropped and proxy mode starts; the value is not
					' checked before use.
					mData = value
					mProxyActive = True

				Case Else
					mData.Attributes(pIndex) = value
			End Select
		End Set
	End Property

	Private Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
		Get
			If mProxyActive Then
				SAFConnect = mData.SAFConnect
			Else
				SAFConnect = mSAFConnect
			End If
		End Get
		Set(ByVal Value As ISAFConnect)
			If mProxyActive Then
				mData.SAFConnect = Value
			Else
				mSAFConnect = Value
				' Each set outside proxy mode asks the connection for a brand-new inner object, so
				' any state in the previous one is lost.
				mData = mSAFConnect.GetISAFObjectImpl
				With mData
					.SAFConnect = mSAFConnect
					' The inner object points back to this wrapper, is marked embedded, and has
					' its field list emptied so it starts with no fields.
					.Parent = Me
					.Attributes(ISAFObjectAttributeEnum.SAFOA_Embedded) = True
					With .Fields
						.Clear()
					End With
				End With
			End If
		End Set
	End Property

	Private Property Parent() As ISAFObject Implements ISAFObject.Parent
		Get
			If mProxyActive Then
				Parent = mData.Parent
			Else
				Parent = mParent
			End If
		End Get
		Set(ByVal Value As ISAFObject)
			If mProxyActive Then
				mData.Parent = Value
			Else
				mParent = Value
			End If
		End Set
	End Property

	Private Property Tag() As Object Implements ISAFObject.Tag
		Get
			Tag = mData.Tag
		End Get
		Set(ByVal Value As Object)
			mData.Tag = Value
		End Set
	End Property

	Private Function Execute(ByVal pName As String, Optional ByRef pParams As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
		' With no params the method creates them; because pParams is ByRef, the caller receives
		' the new object. pID is used only in this case.
		If pParams Is Nothing Then
			pParams = SAFConnect.Parent.newISAFParams
			If pID <> 0 Then ParamsValue(pParams, {"ID", "1"}) = pID
		End If

		Execute = mData.Execute(pName, pParams)
	End Function

	Private Function Init() As Boolean Implements ISAFObject.Init
		Init = mData.Init
	End Function

	Private Function AddNew() As Boolean Implements ISAFObject.AddNew
		AddNew = mData.AddNew
	End Function

	Private Function Update() As Boolean Implements ISAFObject.Update
		Update = mData.Update
	End Function

	Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
		CancelUpdate = mData.CancelUpdate
	End Function

	Private Function Delete() As Boolean Implements ISAFObject.Delete
		Delete = mData.Delete
	End Function

	Private Function Move(ByVal pOff As Integer, Optional ByVal pStart As Object = Nothing) As Boolean Implements ISAFObject.Move
		Move = mData.Move(pOff, pStart)
	End Function

	Private Function FirstRec() As Boolean Implements ISAFObject.FirstRec
		FirstRec = mData.FirstRec
	End Function

	Private Function LastRec() As Boolean Implements ISAFObject.LastRec
		LastRec = mData.LastRec
	End Function

	Private Function PrevRec() As Boolean Implements ISAFObject.PrevRec
		PrevRec = mData.PrevRec
	End Function

	Private Function NextRec() As Boolean Implements ISAFObject.NextRec
		NextRec = mData.NextRec
	End Function

	Private Function Requery(Optional ByVal pMemberQuery As Boolean = True, Optional ByVal pDeep As Boolean = False, Optional ByVal pLocalQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
		Requery = mData.Requery(pMemberQuery, pDeep, pLocalQuery)
	End Function

	Private Function Find(ByVal pFind As String, Optional ByVal pDirection As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
		Find = mData.Find(pFind, pDirection)
	End Function

	Private Function ChangeStructure(ByVal pFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
		ChangeStructure = mData.ChangeStructure(pFields)
	End Function

	Private Function GetRows(Optional ByVal pRows As Integer = -1, Optional ByVal pStart As Object = Nothing, Optional ByVal pFields As Object = Nothing, Optional ByVal pIncludeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
		GetRows = mData.GetRows(pRows, pStart, pFields, pIncludeBookmarks)
	End Function
End Class
