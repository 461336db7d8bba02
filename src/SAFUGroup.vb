' Group membership records are exposed to COM clients by wrapping an engine-supplied ISAFObject
' (mData) and forwarding nearly every ISAFObject member to it. The first assignment to SAFConnect
' creates that inner object, sets its Parent to this wrapper and runs InitFields to define the
' columns and base query. Until SAFConnect has been set, mData and mSAFConnect are Nothing, so any
' other member fails. Each row pairs two integer IDs, IDGROUP and IDGROUPMEMBER, and each is also
' exposed as a link field aimed at SAFUSER. The wrapper adds behaviour only in Execute's parameter
' defaults, dotted field paths, IsValid's error capture and a few Attributes answered locally.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' With ClassInterfaceType.None and ISAFObject as the default interface, COM clients reach the
''' members only through ISAFObject, which is why every member below can be Private.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("SAFUGroup_NET.SAFUGroup")>
<ComVisible(True)>
<ComDefaultInterface(GetType(SAFTypeLibNET.ISAFObject))>
Public Class SAFUGroup : Implements SAFTypeLibNET.ISAFObject

    ''' <summary>
    ''' Set only through the SAFConnect property, and used to create both the inner object and new
    ''' parameter collections.
    ''' </summary>
    Private mSAFConnect As SAFTypeLibNET.ISAFConnect
    ''' <summary>
    ''' Inner engine object that does the real data work; it is created once and never replaced.
    ''' </summary>
    Private mData As ISAFObject
    Private mParent As ISAFObject
    ''' <summary>
    ''' Starts empty, so SAFErrorDescription reads as an empty string until IsValid first fails.
    ''' </summary>
    Private mErrorDescription As String = ""


    ''' <summary>
    ''' Every name goes through the Case Else branch to mData; params is ByRef, so a collection
    ''' created here is handed back to the caller.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            ' For example, Execute("X", , 5) sends fresh params with ID set to 5; with pID 0 the
            ' new collection stays empty, and pID is ignored whenever the caller supplies params.
            If pID <> 0 Then SAFServFunctions.ParamsValue(params, "ID", "1") = pID
        End If
        Select Case name
            Case Else
                Execute = mData.Execute(name, params)
        End Select
    End Function

    ''' <summary>
    ''' Runs only from the SAFConnect setter; clearing first means the field list is rebuilt rather
    ''' than appended to.
    ''' </summary>
    Private Sub InitFields()
        Dim parentFields As SAFTypeLibNET.ISAFFields
        Dim field As SAFTypeLibNET.ISAFField

        parentFields = mData.Fields
        parentFields.Clear()

        With parentFields
            ' ID is the required primary key and gets the primary index, which
            ' Attributes(SAFOA_ClusterSettings) also names as clustered and primary.
            field = .newField
            With field
                .Name = "ID"
                .FType = SAFDataType.sdInteger
                .Attributes(ISAFFieldAttributeEnum.Required) = True
                .Attributes(ISAFFieldAttributeEnum.PrimaryKey) = True
                .IndexType = IndexTypeEnum.IndexPrimary
            End With
            .Add(field)

            ' SYS_FLAGS is a byte that is also marked as part of the primary key, but it has no
            ' index.
            field = .newField
            With field
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.sdByte
                .Attributes(ISAFFieldAttributeEnum.PrimaryKey) = True
            End With
            .Add(field)

            ' CAMPOS PARA SQL
            field = .newField
            ' The two ID columns are each given a secondary index, matching the
            ' I_SAFUGroup_IDGROUP and I_SAFUGroup_IDGROUPMEMBER entries returned by Attributes.
            With field
                .Name = "IDGROUP"
                .FType = SAFDataType.sdInteger
                .Attributes(ISAFFieldAttributeEnum.PrimaryKey) = True
                .Attributes(ISAFFieldAttributeEnum.Indexed) = True
                .IndexType = IndexTypeEnum.IndexSecondary
            End With
            .Add(field)

            field = .newField
            With field
                .Name = "IDGROUPMEMBER"
                .FType = SAFDataType.sdInteger
                .Attributes(ISAFFieldAttributeEnum.PrimaryKey) = True
                .Attributes(ISAFFieldAttributeEnum.Indexed) = True
                .IndexType = IndexTypeEnum.IndexSecondary
            End With
            .Add(field)

            ' VINCULOS
            field = .newField
            ' Link field aimed at SAFUSER with query "ID=<?>" and a link property pairing ID with
            ' the IDGROUP column; GROUPMEMBER below has the same shape over IDGROUPMEMBER.
            With field
                .Name = "GROUP"
                .FType = SAFDataType.sdLink
                .LinkObject = "SAFUSER"
                .LinkAttributes = LinkAttributeEnum.LiveID
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDGROUP"
                End With
            End With
            .Add(field)

            field = .newField
            With field
                .Name = "GROUPMEMBER"
                .FType = SAFDataType.sdLink
                .LinkObject = "SAFUSER"
                .LinkAttributes = LinkAttributeEnum.LiveID
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDGROUPMEMBER"
                End With
            End With
            .Add(field)
        End With

        ' Assigned after the fields are defined, so the inner object has its full column list
        ' whenever the query is read.
        mData.Query = "SELECT * FROM SAFUGROUP"
    End Sub

    ''' <summary>
    ''' Fixed type name, independent of mData.
    ''' </summary>
    Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
        Get
            SAFType = "SAFUGroup"
        End Get
    End Property

    ''' <summary>
    ''' This and the following navigation and editing members pass straight through to mData and
    ''' return its result unchanged.
    ''' </summary>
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

    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Move = mData.Move(off, start)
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

    Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
        Get
            Count = mData.Count
        End Get
    End Property

    ''' <summary>
    ''' The defaults shown are what mData receives when a caller omits these arguments.
    ''' </summary>
    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        Find = mData.Find(vFind, direction)
    End Function

    Private Function ChangeStructure(ByVal newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As SAFTypeLibNET.ISAFProperty Implements ISAFObject.LinkProperty
        Get
            LinkProperty = mData.LinkProperty
        End Get
    End Property

    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property Fields() As SAFTypeLibNET.ISAFFields Implements ISAFObject.Fields
        Get
            Fields = mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Reads forward any index, dotted or not, directly to mData.
    ''' </summary>
    Private Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            Dim foreignObj As SAFTypeLibNET.ISAFObject

            ' Strings are reference types, so they are excluded here and go to the value branches;
            ' a non-string object is stored by reference even when pIndex contains a dot.
            If IsReference(Value) AndAlso Not TypeOf (Value) Is String Then
                ' OBJETOS
                mData.Field(pIndex) = Value
            ElseIf InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                ' The path flag is switched on before the split and nothing here resets it. For
                ' "GROUP.NAME", pos is 6, the foreign object comes from field "GROUP" and "NAME"
                ' is set on it. Only the first dot splits, so "A.B.C" passes "B.C" on to field A's
                ' object.
                mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                Dim pos As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                foreignObj = mData.Field(Left(pIndex, pos - 1))
                foreignObj.Field(Mid(pIndex, pos + 1)) = Value
            Else
                ' Plain values such as numbers and strings take this let_Field route.
                mData.let_Field(pIndex, Value)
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
            ' On failure the engine's error text is kept so Attributes(SAFErrorDescription) can report it.
            Dim res As Boolean = mData.IsValid
            If Not res Then
                ' mErrorDescription is only written here and is never cleared, so SAFErrorDescription keeps
                ' the last failure text until another failure replaces it.
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)
                Return False
            End If
            ' Past the last record a valid object reports True, which matches what res holds at
            ' this point.
            If mData.EOF Then
                Return True
            End If
            Return res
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

    Private Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Dim params As ISAFParams

            Select Case index
                ' Built as a new collection on every read: ID is clustered and primary, and each
                ' secondary index lists its single column as Field_1.
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    params = mSAFConnect.Parent.newISAFParams
                    SAFServFunctions.ParamsValue(params, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(params, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(params, "I_SAFUGroup_IDGROUP", "Field_1") = "IDGROUP"
                    SAFServFunctions.ParamsValue(params, "I_SAFUGroup_IDGROUPMEMBER", "Field_1") = "IDGROUPMEMBER"
                    Attributes = params
                ' Returns the text cached by IsValid, not mData's current error text.
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    Attributes = mErrorDescription
                ' IsDirty and IsNew always read False and Read always reads True, whatever state
                ' mData is in.
                Case ISAFObjectAttributeEnum.IsDirty
                    Attributes = False
                Case ISAFObjectAttributeEnum.IsNew
                    Attributes = False
                Case ISAFObjectAttributeEnum.Read
                    Attributes = True
                Case Else
                    ' Any other attribute is answered by mData.
                    Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            ' As in the Field setter, non-string objects are stored by reference and everything
            ' else goes through let_Attributes. Writes to the locally answered indices still reach
            ' mData, but reads keep returning the local values.
            If IsReference(Value) AndAlso Not TypeOf (Value) Is String Then
                ' OBJETOS
                mData.Attributes(index) = Value
            Else
                mData.let_Attributes(index, Value)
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

    Private Property SAFConnect() As SAFTypeLibNET.ISAFConnect Implements ISAFObject.SAFConnect
        Get
            SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFConnect)
            mSAFConnect = Value
            ' The inner object is built only on the first assignment. A later assignment replaces
            ' mSAFConnect, but mData keeps the connection it was given first.
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' Parent is set before InitFields, so mData already refers to this wrapper when
                ' its fields and query are defined.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only stored and returned here; it is separate from mData.Parent, which is set to this
    ''' wrapper in the SAFConnect setter.
    ''' </summary>
    Private Property Parent() As SAFTypeLibNET.ISAFObject Implements SAFTypeLibNET.ISAFObject.Parent
        Get
            Parent = mParent
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFObject)
            mParent = Value
        End Set
    End Property

End Class
