' Wraps an engine record object taken from the connection and exposes it to COM as the tree record
' type. Nearly every ISAFObject member is passed straight to that inner object. Execute handles
' two script commands here and sends every other command on to the inner object. Attributes
' answers index, dependency and class questions itself. SAFConnect must be set before any other
' member, because that setter creates the inner object and defines its fields. Option Compare Text
' makes the string matching in Execute's Select Case and in the Field setter's InStr
' case-insensitive.
Option Compare Text
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' With ClassInterfaceType.None, COM clients see no class interface, only ISAFObject as the
''' default. The public TreeToScript and ScriptToTree are therefore reached from COM through
''' Execute.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.ProgId("SAFTree_NET.SAFTree"), System.Runtime.InteropServices.ComDefaultInterface(GetType(SAFTYPELIBNET.ISAFObject)), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> Public Class SAFTree
    Implements SAFTYPELIBNET.ISAFObject

    ''' <summary>
    ''' Set only through the SAFConnect property. It supplies the inner object, new params
    ''' collections and the reader used by TreeToScript.
    ''' </summary>
    Private mSAFConnect As SAFTYPELIBNET.ISAFConnect
    ''' <summary>
    ''' Every data, navigation and query call is forwarded here. It stays Nothing until SAFConnect
    ''' is first set, so any member used before then fails with a null reference.
    ''' </summary>
    Private mData As SAFTYPELIBNET.ISAFObject
    ''' <summary>
    ''' Only stored and returned by the Parent property; it is never given to mData, whose own
    ''' Parent is this wrapper.
    ''' </summary>
    Private mParent As SAFTYPELIBNET.ISAFObject
    ''' <summary>
    ''' Filled only when IsValid finds the inner object invalid, and returned for the
    ''' SAFErrorDescription attribute. It starts empty and keeps the last failure text until another
    ''' failure overwrites it.
    ''' </summary>
    Private mErrorDescription As String = ""
    ''' <summary>
    ''' Reads the record that Params selects under the type name "SAFTree", turns it into script
    ''' text and stores it in Params "Script". The return value is read back from Params, so the
    ''' caller gets whatever the params collection holds under that name.
    ''' </summary>
    Public Function TreeToScript(ByRef Params As SAFPARAMSTYPELIB.ISAFParams) As Object
        ParamsValue(Params, "Script") = RecordToScript(ReadRecord(mSAFConnect, "SAFTree", Params))
        Return ParamsValue(Params, "Script")
    End Function

    ''' <summary>
    ''' Adds a tree record from a script through this object's own AddNew, Field and Update; its
    ''' ID is the result and goes back in params "ReturnID".
    ''' </summary>
    Public Function ScriptToTree(ByRef Params As SAFPARAMSTYPELIB.ISAFParams) As Object
        AddNew()
        ' Me is passed rather than mData, so every field the script writes goes through this
        ' class's Field setter, including its dotted-path handling.
        ScriptToRecord(Me, CStr(ParamsValue(Params, "Script")))
        Update()
        ' ID is read after Update, so both the params entry and the return value come from the
        ' stored record.
        ParamsValue(Params, "ReturnID") = mData.Field("ID")
        Return mData.Field("ID")
    End Function

    ''' <summary>
    ''' ScriptToTree and TreeToScript are matched here without regard to case. For example,
    ''' Execute("treetoscript", Nothing, 42) creates a params collection, stores 42 under "ID"/"1"
    ''' and hands it to TreeToScript. Because params is ByRef, the new collection also replaces the
    ''' caller's Nothing.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As SAFPARAMSTYPELIB.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements SAFTYPELIBNET.ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            ' pID is stored only when no params were passed and it is nonzero; a caller's own
            ' params are never given the ID.
            If pID <> 0 Then
                ParamsValue(params, "ID", "1") = pID
            End If
        End If
        Select Case name
            Case "ScriptToTree" : Return ScriptToTree(params)
            Case "TreeToScript" : Return TreeToScript(params)
            Case Else
                ' pID is passed as 0 here. When params were created above, the ID already sits
                ' inside them; when the caller supplied params, pID is dropped.
                Return mData.Execute(name, params, 0)
        End Select

    End Function

    ''' <summary>
    ''' Called once, from the SAFConnect setter, right after mData is created. It rebuilds the
    ''' schema from an empty collection, so no field from an earlier definition survives.
    ''' </summary>
    Private Sub InitFields()
        Dim lField As SAFTYPELIBNET.ISAFField
        With mData.Fields
            '
            ' Clear the fields collection
            '
            .Clear()
            '
            ' Init fields
            '
            ' ID: long
            '
            lField = .newField
            ' ID is required, read-only and the primary index, matching "Clustered" and "Primary"
            ' = "ID" in the Attributes getter.
            With lField
                .Name = "ID"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Long
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Required) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_ReadOnly) = True
                .IndexType = SAFTYPELIBNET.IndexTypeEnum.IndexPrimary
            End With
            .Add(lField)
            '
            ' SysFlags: integer
            '
            lField = .newField
            With lField
                .Name = "SYS_FLAGS"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Integer
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_ReadOnly) = True
            End With
            .Add(lField)
            '
            ' Type: integer
            '
            lField = .newField
            With lField
                .Name = "TYPE"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Integer
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' SDOID: unique string
            '
            lField = .newField
            With lField
                .Name = "SDOID"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                ' Each string field in this schema uses the same size of 127.
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' SafIndex: String
            '
            lField = .newField
            ' SAFINDEX is unique and read-only but, unlike the other unique strings, carries no
            ' Indexed attribute.
            With lField
                .Name = "SAFINDEX"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_ReadOnly) = True
            End With
            .Add(lField)
            '
            ' Parent: Long
            '
            lField = .newField
            ' The secondary index on PARENT matches I_SAFTree_PARENT, which the Attributes getter
            ' reports under cluster settings.
            With lField
                .Name = "PARENT"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Long
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
                .IndexType = SAFTYPELIBNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(lField)
            '
            ' nLevel: Integer
            '
            lField = .newField
            With lField
                .Name = "NLEVEL"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Integer
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' NameRus: String
            '
            lField = .newField
            With lField
                .Name = "NAMERUS"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' NameLat: String
            '
            lField = .newField
            With lField
                .Name = "NAMELAT"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' NameFin: String
            '
            lField = .newField
            With lField
                .Name = "NAMEFIN"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' NameEst: String
            '
            lField = .newField
            With lField
                .Name = "NAMEEST"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' NameEng: String
            '
            lField = .newField
            With lField
                .Name = "NAMEENG"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' Name: String
            '
            lField = .newField
            With lField
                .Name = "NAME"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' Flags: Long
            '
            lField = .newField
            With lField
                .Name = "FLAGS"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Long
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' Filter: String
            '
            lField = .newField
            With lField
                .Name = "FILTER"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_String
                .Size = 127
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Unique) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' Color: Long
            '
            lField = .newField
            With lField
                .Name = "COLOR"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Long
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Indexed) = True
            End With
            .Add(lField)
            '
            ' IDSafTree: Long
            '
            lField = .newField
            ' IDSAFTREE is read-only and refreshed, with a secondary index matching
            ' I_SAFTree_IDSAFTREE. The three object fields below all query on it.
            With lField
                .Name = "IDSAFTREE"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Long
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_ReadOnly) = True
                .Attributes(SAFTYPELIBNET.ISAFFieldAttributeEnum.ISAFField_Refreshed) = True
                .IndexType = SAFTYPELIBNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(lField)
            '
            ' ISAFShortcut
            '
            lField = .newField
            ' Each of the three object fields declares the query IDSAFTREE=<?> and a link property
            ' named IDSAFTREE with the value ID. The same type names and link field are listed
            ' under SAFOA_DependentObjects in Attributes, so the two lists must change together.
            With lField
                .Name = "SAFSHORTCUT"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Object
                .LinkObject = "SAFSHORTCUT"
                ' Owner and LinkMember are bit flags combined with Or, so both apply to this link.
                .LinkAttributes = SAFTYPELIBNET.LinkAttributeEnum.SAFLink_Owner Or SAFTYPELIBNET.LinkAttributeEnum.SAFLink_LinkMember
                .LinkQuery = "IDSAFTREE=<?>"
                With .LinkProperty
                    .Name = "IDSAFTREE"
                    .Value = "ID"
                End With
            End With
            .Add(lField)
            '
            ' SAFUTrees
            '
            lField = .newField
            With lField
                .Name = "SAFUTREES"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Object
                .LinkObject = "SAFUTREES"
                .LinkAttributes = SAFTYPELIBNET.LinkAttributeEnum.SAFLink_Owner Or SAFTYPELIBNET.LinkAttributeEnum.SAFLink_LinkMember
                .LinkQuery = "IDSAFTREE=<?>"
                With .LinkProperty
                    .Name = "IDSAFTREE"
                    .Value = "ID"
                End With
            End With
            .Add(lField)
            '
            ' SAFTree
            '
            lField = .newField
            ' This link names the same object type as this class, so a tree record's linked
            ' children are tree records too.
            With lField
                .Name = "SAFTREE"
                .FType = SAFTYPELIBNET.SAFDataType.SAF_Object
                .LinkObject = "SAFTREE"
                .LinkAttributes = SAFTYPELIBNET.LinkAttributeEnum.SAFLink_Owner Or SAFTYPELIBNET.LinkAttributeEnum.SAFLink_LinkMember
                .LinkQuery = "IDSAFTREE=<?>"
                With .LinkProperty
                    .Name = "IDSAFTREE"
                    .Value = "ID"
                End With
            End With
            .Add(lField)
        End With
        ' Set query
        '
        mData.Query = "SELECT * FROM SAFTREE"

    End Sub
    Private ReadOnly Property SAFType() As String Implements SAFTYPELIBNET.ISAFObject.SAFType
        Get
            ' This is the same type name that TreeToScript passes when reading a record.
            SAFType = "SAFTree"
        End Get
    End Property

    ''' <summary>
    ''' Init and the record, navigation and query members that follow add no logic of their own.
    ''' Their results and failures are exactly those of mData.
    ''' </summary>
    Private Function Init() As Boolean Implements SAFTYPELIBNET.ISAFObject.Init
        Return mData.Init
    End Function

    Private Function AddNew() As Boolean Implements SAFTYPELIBNET.ISAFObject.AddNew
        AddNew = mData.AddNew
    End Function

    Private Function Update() As Boolean Implements SAFTYPELIBNET.ISAFObject.Update
        Update = mData.Update
    End Function

    Private Function CancelUpdate() As Boolean Implements SAFTYPELIBNET.ISAFObject.CancelUpdate
        Return mData.CancelUpdate
    End Function

    Private Function Delete() As Boolean Implements SAFTYPELIBNET.ISAFObject.Delete
        Return mData.Delete
    End Function

    ''' <summary>
    ''' The start argument is forwarded unchanged, including Nothing when omitted.
    ''' </summary>
    Private Function Move(off As Integer, Optional start As Object = Nothing) As Boolean Implements SAFTYPELIBNET.ISAFObject.Move
        Return mData.Move(off, start)
    End Function

    Private Function FirstRec() As Boolean Implements SAFTYPELIBNET.ISAFObject.FirstRec
        Return mData.FirstRec
    End Function

    Private Function LastRec() As Boolean Implements SAFTYPELIBNET.ISAFObject.LastRec
        Return mData.LastRec
    End Function

    Private Function PrevRec() As Boolean Implements SAFTYPELIBNET.ISAFObject.PrevRec
        Return mData.PrevRec
    End Function

    Private Function NextRec() As Boolean Implements SAFTYPELIBNET.ISAFObject.NextRec
        Return mData.NextRec
    End Function

    Private ReadOnly Property Count() As Integer Implements SAFTYPELIBNET.ISAFObject.Count
        Get
            Return mData.Count
        End Get
    End Property

    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements SAFTYPELIBNET.ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function
    Private Function Find(vFind As String, Optional direction As SAFTYPELIBNET.SAFFindDirectionEnum = SAFTYPELIBNET.SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements SAFTYPELIBNET.ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    Private Function ChangeStructure(ByVal newFields As SAFTYPELIBNET.ISAFFields) As Boolean Implements SAFTYPELIBNET.ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As SAFTYPELIBNET.ISAFProperty Implements SAFTYPELIBNET.ISAFObject.LinkProperty
        Get
            Return mData.LinkProperty
        End Get
    End Property

    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing,
                   Optional ByVal fields As Object = Nothing,
                   Optional ByVal includeBookmarks As Boolean = True) As Object Implements SAFTYPELIBNET.ISAFObject.GetRows

        Return mData.GetRows(rows, start, fields, includeBookmarks)

    End Function
    Private ReadOnly Property Fields() As SAFTYPELIBNET.ISAFFields Implements SAFTYPELIBNET.ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Field reads always go straight to mData. Writes take one of three routes depending on the
    ''' value and whether the name holds a dot.
    ''' </summary>
    Private Property Field(ByVal pIndex As String) As Object Implements SAFTYPELIBNET.ISAFObject.Field
        Get
            Return mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            ' IsReference is also True for Nothing, so Nothing and object values are written
            ' directly under the full name, dotted or not. String is a reference type too, so it
            ' is excluded here and goes on to the path handling.
            If IsReference(Value) AndAlso Not TypeOf (Value) Is String Then
                mData.Field(pIndex) = Value
            Else
                ' For a name like "SAFSHORTCUT.NAME", the dot is at position 12, so the object
                ' field "SAFSHORTCUT" is read and "NAME" is set on it. Only the first dot is split
                ' here; any further dots stay in the name passed to the linked object.
                If InStr(1, pIndex, ".") > 0 Then
                    ' This engine attribute is switched on before the linked field is read, so
                    ' it is already in effect when the linked object is fetched and written.
                    mData.Attributes(SAFTYPELIBNET.ISAFObjectAttributeEnum.SAFOA_LetFieldByPath) = True
                    Dim lPos As Integer = InStr(1, pIndex, ".")
                    Dim lValue As SAFTYPELIBNET.ISAFObject
                    ' The part before the dot must name a field holding an ISAFObject, such as one
                    ' of the three link fields, or the write on the next line cannot proceed.
                    lValue = mData.Field(Left(pIndex, lPos - 1))
                    lValue.Field(Mid(pIndex, lPos + 1)) = Value
                Else
                    ' This branch leaves the path attribute untouched; the dotted branch above
                    ' sets it to True and never turns it back off.
                    mData.Field(pIndex) = Value
                End If
            End If
        End Set
    End Property

    Private Property Order() As String Implements SAFTYPELIBNET.ISAFObject.Order
        Get
            Return mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property

    Private Property Filter() As String Implements SAFTYPELIBNET.ISAFObject.Filter
        Get
            Return mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting Query here replaces the SELECT statement that InitFields gave mData.
    ''' </summary>
    Private Property Query() As String Implements SAFTYPELIBNET.ISAFObject.Query
        Get
            Return mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property

    Private ReadOnly Property BOF() As Boolean Implements SAFTYPELIBNET.ISAFObject.BOF
        Get
            Return mData.BOF
        End Get
    End Property

    Private ReadOnly Property EOF() As Boolean Implements SAFTYPELIBNET.ISAFObject.EOF
        Get
            Return mData.EOF
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when mData itself reports invalid; in every other case the result is
    ''' True.
    ''' </summary>
    Private ReadOnly Property IsValid() As Boolean Implements SAFTYPELIBNET.ISAFObject.IsValid
        Get
            Dim lRet As Boolean

            lRet = mData.IsValid()

            If lRet = False Then
                ' The engine's error text is copied here because the Attributes getter answers
                ' SAFErrorDescription from this wrapper's field rather than from mData.
                mErrorDescription = mData.Attributes(SAFTYPELIBNET.ISAFObjectAttributeEnum.SAFErrorDescription)
                Return False
            End If

            If mData.EOF Then
                Return True
            Else
                Return lRet
            End If
        End Get
    End Property
    Private Property BookMark() As Object Implements SAFTYPELIBNET.ISAFObject.Bookmark
        Get
            Return mData.BookMark
        End Get
        Set(ByVal Value As Object)
            mData.BookMark = Value
        End Set
    End Property

    ''' <summary>
    ''' Some keys are answered by this class and never reach mData. Every key the Select does not
    ''' list falls through to mData.
    ''' </summary>
    Private Property Attributes(ByVal index As SAFTYPELIBNET.ISAFObjectAttributeEnum) As Object Implements SAFTYPELIBNET.ISAFObject.Attributes
        Get
            Select Case index
                ' The primary and clustered index on ID plus secondary indexes on PARENT and
                ' IDSAFTREE. Those names must stay in step with the field names set in InitFields.
                Case SAFTYPELIBNET.ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    '
                    ' Se definen los indices "Related", "Clustered" y "Primary" para hacer más eficiente la consulta para la
                    ' estructura del arbol. Util tambien para un userview del arbol.
                    '
                    Dim lRet As SAFPARAMSTYPELIB.ISAFParams = mSAFConnect.Parent.newISAFParams
                    ParamsValue(lRet, "Clustered") = "ID"
                    ParamsValue(lRet, "Primary") = "ID"
                    ParamsValue(lRet, "I_SAFTree_PARENT", "Field_1") = "PARENT"
                    ParamsValue(lRet, "I_SAFTree_IDSAFTREE", "Field_1") = "IDSAFTREE"
                    ' A new params collection is built on every read, so each caller gets its own
                    ' object; this requires SAFConnect to have been set.
                    Return lRet
                Case SAFTYPELIBNET.ISAFObjectAttributeEnum.SAFOA_DependentObjects
                    ' The upper bounds of 2 give a three-by-three array: one row per dependent
                    ' type, holding its name, its link field and a False flag.
                    Dim lRet(2, 2) As Object
                    lRet(0, 0) = "SAFShortcut"
                    lRet(0, 1) = "IDSAFTREE"
                    lRet(0, 2) = False
                    lRet(1, 0) = "SAFUTrees"
                    lRet(1, 1) = "IDSAFTREE"
                    lRet(1, 2) = False
                    lRet(2, 0) = "SAFTree"
                    lRet(2, 1) = "IDSAFTREE"
                    lRet(2, 2) = False
                    Return lRet
                Case SAFTYPELIBNET.ISAFObjectAttributeEnum.SAFErrorDescription
                    Return mErrorDescription
                ' The cloning, class and archive answers are fixed values and never consult mData.
                Case SAFTYPELIBNET.ISAFObjectAttributeEnum.ISAFAttribute_CloneObject
                    Return False
                Case SAFTYPELIBNET.ISAFObjectAttributeEnum.ISAFAttribute_CloneFields
                    Return False
                Case SAFTYPELIBNET.ISAFObjectAttributeEnum.ISAFAttribute_ObjectClass
                    Return 1000
                Case SAFTYPELIBNET.ISAFObjectAttributeEnum.ISAFAttribute_Archive
                    Return True
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            ' Either way, the value is passed to mData unchanged under the same index.
            If IsReference(Value) AndAlso Not TypeOf (Value) Is String Then
                mData.Attributes(index) = Value
            Else
                mData.Attributes(index) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tag is stored only on mData; this wrapper keeps no copy.
    ''' </summary>
    Private Property Tag() As Object Implements SAFTYPELIBNET.ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value
        End Set
    End Property
    Private Property SAFConnect() As SAFTYPELIBNET.ISAFConnect Implements SAFTYPELIBNET.ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get
        Set(ByVal Value As SAFTYPELIBNET.ISAFConnect)
            ' Only the first assignment builds mData. Later assignments replace mSAFConnect alone,
            ' so mData keeps the earlier connection and its fields are not rebuilt.
            mSAFConnect = Value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' mData is given this wrapper as its parent and the same connection before
                ' InitFields fills in its field collection.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This parent belongs to the wrapper alone and is separate from mData.Parent, which always
    ''' points back to this object.
    ''' </summary>
    Private Property Parent() As SAFTYPELIBNET.ISAFObject Implements SAFTYPELIBNET.ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal Value As SAFTYPELIBNET.ISAFObject)
            mParent = Value
        End Set
    End Property
End Class
