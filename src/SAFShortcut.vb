' Wraps an inner ISAFObject as a COM-visible object of type SAFShortcut and forwards nearly every
' member to it. The SAFConnect setter must run before anything else, because it creates the inner
' object (mData) and builds its field layout with InitFields. Until then every forwarding member
' dereferences Nothing. The wrapper adds its own behaviour in four places: Update fills an empty
' SAFIndex with a new GUID, and Execute intercepts UpdateTableStruc to purge Type 4 rows on older
' databases. The Field setter resolves dotted paths through link fields, and Attributes answers
' cluster, dependent-object, error and several fixed settings itself. Option Compare Text makes
' the string tests below case-insensitive, so "update_view" or "updatetablestruc" match as well.
Option Compare Text
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.ServFunctions
Imports sParams = Mellaria.SAF.SAFParamsTypeLib.ISAFParams
Imports System.Runtime.InteropServices
<ClassInterface(ClassInterfaceType.None), ComVisible(True), ProgId("SAFShortcut_NET.SAFShortcut"), ComDefaultInterface(GetType(ISAFObject))> _
Public Class SAFShortcut
    Implements ISAFObject
    ''' <summary>
    ''' Connection given through the SAFConnect property; used to read database options, run raw SQL
    ''' and create parameter objects.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object that does the real work. It is created once, on the first SAFConnect
    ''' assignment, and later assignments keep this same instance.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Only stored and returned by the Parent property. The inner object's Parent is this wrapper,
    ''' not this value.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Filled by IsValid when the inner object reports invalid data, and returned by
    ''' Attributes(SAFErrorDescription). It is not cleared when a later check succeeds, so it keeps
    ''' the last failure text.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' Gives every saved row a SAFIndex key before delegating the save. A value that compares equal
    ''' to "" gets a new GUID string, which at 36 characters fits the 127-character SAFINDEX column.
    ''' CStr of Nothing yields Nothing, which VB also treats as equal to "".
    ''' </summary>
    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
        If CStr(mData.Field("SAFIndex")) = "" Then
            mData.Field("SAFIndex") = Guid.NewGuid().ToString()
        End If
        Return mData.Update()
    End Function

    ''' <summary>
    ''' Runs before the inner structure update. For the Update_View action, it checks the
    ''' LastStrucChange option, which defaults to 0 when absent. If that value is below 44162, it
    ''' deletes every Type 4 row first. For example, a stored 44000 or a missing option purges, and
    ''' 44162 or higher does not. The inner UpdateTableStruc runs in every case, and its result is
    ''' returned unchanged.
    ''' </summary>
    Private Function UpdateTableStruc(ByRef params As sParams) As Object
        Dim lastStrucChangeValue As Integer
        Dim res As Object = Nothing
        lastStrucChangeValue = mSAFConnect.GetOption(0, "Database", "LastStrucChange", 0)
        If (params.Item("Action")) = "Update_View" AndAlso lastStrucChangeValue < 44162 Then
            mSAFConnect.ExecuteSQL("delete from SAFShortcut where [Type]=4")
        End If
        res = mData.Execute("UpdateTableStruc", params)
        Return res
    End Function

    ''' <summary>
    ''' Routes named commands, handling only UpdateTableStruc locally and passing everything else to
    ''' the inner object. When no params are passed, a fresh parameter object is created, and
    ''' because params is ByRef the caller's variable receives it. A nonzero pID is then stored
    ''' under "ID" with the second argument "1". pID is ignored whenever the caller supplies params.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As sParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams()
            If pID <> 0 Then
                params.Value("ID", "1") = pID
            End If
        End If
        Select Case name
            Case "UpdateTableStruc"
                Return UpdateTableStruc(params)
        End Select
        Return mData.Execute(name, params)
    End Function

    ''' <summary>
    ''' Rebuilds the inner object's complete field layout and then its base query. Clear runs first,
    ''' so any previously defined fields are dropped instead of duplicated. ID is the generated
    ''' primary key, and SAFINDEX is a mandatory key that Update fills. The ID* integer columns hold
    ''' nullable IDs of related objects, and each matching link field further down reads one of
    ''' them.
    ''' </summary>
    Private Sub InitFields()
        Dim field As ISAFField
        Dim fields As ISAFFields
        fields = mData.Fields
        fields.Clear()
        field = fields.newField()
        With field
            .Name = "ID"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrGenID) = True
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .IndexType = IndexTypeEnum.IndexPrimary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "SYS_FLAGS"
            .FType = OLE_TYPES.OLE_LONG
            .Attributes(ISAFFieldAttributeEnum.AttrSys) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "COLOR"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "COMMENTS"
            .FType = OLE_TYPES.OLE_HUGEBINARY
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "HEIGHT"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IGNOREGLOBALFILTER"
            .FType = OLE_TYPES.OLE_BOOL
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "LANGTYPE"
            .FType = OLE_TYPES.OLE_CHAR
            ' LANGTYPE is limited to three characters.
            .Size = 3
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "LCNAMES"
            .FType = OLE_TYPES.OLE_HUGEBINARY
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            ' NAME is limited to 127 characters.
            .Name = "NAME"
            .FType = OLE_TYPES.OLE_CHAR
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.AttrMandatory) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            ' SAFINDEX is a second key beside ID, and Update fills it with a GUID string when it
            ' is empty.
            .Name = "SAFINDEX"
            .FType = OLE_TYPES.OLE_CHAR
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.AttrMandatory) = True
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "TILECOLOR"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "TYPE"
            .FType = OLE_TYPES.OLE_LONG
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "WIDTH"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "XLEFT"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "XTOP"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDGRREPORT"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDSAFTREE"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDSAFFORMS"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDBQSTATEMENT"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDWQSTATEMENT"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDBQLIST"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDWQLIST"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDGRFILTER"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDSEQUENCE"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "IDINDATA"
            .FType = OLE_TYPES.OLE_INTEGER
            .Attributes(ISAFFieldAttributeEnum.AttrKey) = True
            .Attributes(ISAFFieldAttributeEnum.AttrCanBeNull) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        fields.Add(field)
        ' LINKS
        Dim prop As ISAFProperty
        ' Each link field names its target object and the query "ID=<?>". Its LinkProperty pairs
        ' the target's ID property with, as its Value, the name of the integer column on this
        ' table that holds the related ID. Renaming an ID* column therefore also means changing
        ' the Value string in its link field.
        field = fields.newField()
        With field
            .Name = "GRREPORT"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "GRREPORT"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDGRREPORT"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "SAFTREE"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "SAFTREE"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDSAFTREE"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "SAFFORMS"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "SAFFORMS"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDSAFFORMS"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "BQSTATEMENT"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "BQSTATEMENT"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDBQSTATEMENT"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "WQSTATEMENT"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "WQSTATEMENT"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDWQSTATEMENT"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "BQLIST"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "BQLIST"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDBQLIST"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "WQLIST"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "WQLIST"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDWQLIST"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "GRFILTER"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "GRFILTER"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDGRFILTER"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "SEQUENCE"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "GRFILTER"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDSEQUENCE"
        End With
        fields.Add(field)
        field = fields.newField()
        With field
            .Name = "INDATA"
            .FType = OLE_TYPES.OLE_LINK
            .LinkObject = "GRFILTER"
            .LinkAttributes = LinkAttributeEnum.DeleteLink
            .LinkQuery = "ID=<?>"
            prop = .LinkProperty()
            prop.Name = "ID"
            prop.Value = "IDINDATA"
        End With
        fields.Add(field)
        ' The base query is set only after the field list is complete.
        mData.Query = "SELECT * FROM SAFSHORTCUT"
    End Sub

    ''' <summary>
    ''' Fixed type name reported for this wrapper, independent of the inner object.
    ''' </summary>
    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            Return "SAFShortcut"
        End Get
    End Property

    ''' <summary>
    ''' Delegates initialisation, so SAFConnect must already have been assigned or mData is Nothing
    ''' here.
    ''' </summary>
    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
        Return mData.Init()
    End Function

    ''' <summary>
    ''' SAFIndex is not assigned here; it is filled only when Update runs on the new row.
    ''' </summary>
    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        Dim res As Boolean
        res = mData.AddNew()
        Return res
    End Function


    Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        Return mData.CancelUpdate()
    End Function


    Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
        Return mData.Delete()
    End Function


    ''' <summary>
    ''' off and start are passed through unchanged; what start means is decided by the inner object.
    ''' </summary>
    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Return mData.Move(off, start)
    End Function

    Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        Return mData.FirstRec()
    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        Return mData.LastRec()
    End Function

    Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        Return mData.PrevRec()
    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        Return mData.NextRec()
    End Function

    Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            Return mData.Count
        End Get
    End Property

    ''' <summary>
    ''' All three flags are forwarded with their defaults, so a plain Requery asks for a member
    ''' query that is neither deep nor local.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            Return mData.LinkProperty
        End Get
    End Property

    ''' <summary>
    ''' A rows value of -1 is forwarded as given, and includeBookmarks defaults to True.
    ''' </summary>
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        Return mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property


    ''' <summary>
    ''' Reads go straight to the inner object, whereas writes choose one of three paths by value
    ''' type and name.
    ''' </summary>
    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Return mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            ' Object references other than strings are assigned as references directly, so a name
            ' containing a dot is not split for them.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            ElseIf InStr(1, pIndex, ".") > 0 Then
                mData.Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath) = True
                Dim i As Integer
                i = InStr(1, pIndex, ".")

                Dim link As ISAFObject
                link = mData.Field(Left(pIndex, i - 1))
                link.Field(Mid(pIndex, i + 1)) = Value
            Else
                ' Plain values for simple names go through the inner let_Field.
                mData.let_Field(pIndex, Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Order, Filter and Query below are plain pass-throughs; Query starts as the SELECT set at the
    ''' end of InitFields.
    ''' </summary>
    Private Property ISAFObject_Order() As String Implements ISAFObject.Order
        Get
            Return mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            Return mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property

    Private Property ISAFObject_Query() As String Implements ISAFObject.Query
        Get
            Return mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property

    ''' <summary>
    ''' BOF and EOF report the inner object's cursor position.
    ''' </summary>
    Private ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
        Get
            Return mData.BOF
        End Get
    End Property

    Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
        Get
            Return mData.EOF
        End Get
    End Property

    ''' <summary>
    ''' Returns the inner validity, and an EOF cursor position counts as valid.
    ''' </summary>
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            Dim res As Boolean
            res = mData.IsValid
            If Not res Then
                ' The failure text is copied here so a later read of SAFErrorDescription returns it from
                ' this object rather than from mData.
                mErrorDescription = CStr(mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
                Return False
            End If
            If mData.EOF Then Return True
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Bookmark values are opaque here and only pass between the caller and the inner object.
    ''' </summary>
    Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Return mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property

    ''' <summary>
    ''' Several attributes are answered here and never reach the inner object, while all others are
    ''' forwarded. Setting one of the locally answered attributes still writes it to the inner
    ''' object, but reading it back through this wrapper returns the fixed value below.
    ''' </summary>
    Private Property ISAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index
                ' A new parameter object is built on every read. It names ID as both the clustered
                ' and primary column, and it describes each secondary index as
                ' I_SAFShortcut_<column> with that column as its first field. These index names
                ' must stay in step with the ID* columns defined in InitFields.
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    Dim cluster As sParams
                    cluster = mSAFConnect.Parent.newISAFParams()
                    cluster.Value("Clustered") = "ID"
                    ' used because of references to the record from different indexes.
                    ' Otherwise the auto-free record mechanisms puts these records into a cluster 
                    ' when they have to refer to this record
                    cluster.Value("Primary") = "ID"
                    cluster.Value("I_SAFShortcut_IDGRREPORT", "Field_1") = "IDGRREPORT"
                    cluster.Value("I_SAFShortcut_IDSAFTREE", "Field_1") = "IDSAFTREE"
                    cluster.Value("I_SAFShortcut_IDSAFFORMS", "Field_1") = "IDSAFFORMS"
                    cluster.Value("I_SAFShortcut_IDBQSTATEMENT", "Field_1") = "IDBQSTATEMENT"
                    cluster.Value("I_SAFShortcut_IDWQSTATEMENT", "Field_1") = "IDWQSTATEMENT"
                    cluster.Value("I_SAFShortcut_IDGRFILTER", "Field_1") = "IDGRFILTER"
                    cluster.Value("I_SAFShortcut_IDSEQUENCE", "Field_1") = "IDSEQUENCE"
                    cluster.Value("I_SAFShortcut_IDINDATA", "Field_1") = "IDINDATA"
                    Return cluster
                ' Returns a two-by-three array, since ReDim (1, 2) gives rows 0 to 1 and columns 0
                ' to 2. Each row holds the name of a dependent object type, its column
                ' IDSAFSHORTCUT that refers back to this object's records, and a Boolean set to
                ' False.
                Case ISAFObjectAttributeEnum.SAFOA_DependentObjects
                    Dim dependents As Object(,)
                    ReDim dependents(1, 2)
                    dependents(0, 0) = "SAFNote"
                    dependents(0, 1) = "IDSAFSHORTCUT"
                    dependents(0, 2) = False
                    dependents(1, 0) = "SAFUDefault"
                    dependents(1, 1) = "IDSAFSHORTCUT"
                    dependents(1, 2) = False
                    Return dependents
                ' Returns the text that IsValid last copied, or "" if validation has never failed.
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    Return (mErrorDescription)
                Case ISAFObjectAttributeEnum.AttrReadOnly
                    Return False
                Case ISAFObjectAttributeEnum.AttrAllowExplicitIDSetting
                    Return False
                ' Constant instance-class number reported for this type.
                Case ISAFObjectAttributeEnum.AttrInstanceClass
                    Return 1011
                Case ISAFObjectAttributeEnum.AttrDefaultInterface
                    Return True
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Attributes(index) = Value
            Else
                mData.Attributes(index) = Value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Tag is kept on the inner object, not on this wrapper.
    ''' </summary>
    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value

        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing until a connection has been assigned.
    ''' </summary>
    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get
        Set(ByVal Value As ISAFConnect)
            ' On the first assignment, this setter creates the inner object from the connection
            ' and builds its field layout. Parent and SAFConnect are set on the inner object
            ' before InitFields, so the fields are defined against a fully wired object. Later
            ' assignments only replace mSAFConnect and leave the existing inner object and fields
            ' untouched.
            mSAFConnect = Value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl()
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The wrapper only stores this value; nothing in this class reads it.
    ''' </summary>
    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal Value As ISAFObject)
            mParent = Value
        End Set
    End Property
End Class
