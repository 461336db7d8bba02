' Wraps a generic data object supplied by the connection and exposes it to COM as the
' SAFUserOption table object, with fields for an option value, name, category and owning user.
' Nearly every ISAFObject member simply forwards to that inner object (mData). The class adds its
' own work only in a few places: the field layout, the index description returned as cluster
' settings, several fixed attribute answers, the path-style field setter, and a run of data
' migrations before the inner UpdateTableStruc call. SAFConnect must be assigned first, because
' that setter creates mData and builds its fields; the other members use mData or mSAFConnect
' without a null check. Option Compare Text makes the string comparisons below case-insensitive,
' including the "Update_View" test and the Select Case on command names.
Option Compare Text
Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' ClassInterfaceType.None with ISAFObject as the default interface means COM clients reach this
''' class only through ISAFObject, which is why the implementations below can be Private.
''' </summary>
<ProgId("SAFUserOption_NET.SAFUserOption"), ComDefaultInterface(GetType(ISAFObject)),
    ClassInterface(ClassInterfaceType.None), ComVisible(True)>
Public Class SAFUserOption
    Implements ISAFObject
    ''' <summary>
    ''' Set through the SAFConnect property; it provides the option store, SQL execution, new
    ''' parameter collections and the inner data object.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner generic data object that holds the records and does the real work; created once, on
    ''' the first SAFConnect assignment.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Stored and returned by the Parent property only; nothing else in this class reads it.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Last error text copied from mData when IsValid fails; returned by the SAFErrorDescription
    ''' attribute.
    ''' </summary>
    Private mErrorDescription As String
    ''' <summary>
    ''' Returns the result of the generic UpdateTableStruc call at the end.
    ''' </summary>
    Public Function UpdateTableStruc(ByRef params As ISAFParams)
        Dim lastStrucChange As Integer
        UpdateTableStruc = Nothing
        ' The stored value is compared against fixed thresholds below; the default of 0 is
        ' returned when no value is stored.
        lastStrucChange = mSAFConnect.GetOption(0, "Database", "LastStrucChange", 0, False)
        ' A stored value of 0 skips every migration, so a database with no recorded value only
        ' gets the inner UpdateTableStruc call.
        If lastStrucChange Then
            ' Each block runs when the stored value is below its own threshold, and only for the
            ' "Update_View" action. The blocks are not in ascending threshold order, so one value
            ' can trigger any mix. For example, 38480 runs the blocks for 39764, 38499, 43895 and
            ' 43909, and skips those for 38471 and 37162.
            If lastStrucChange < 39764 Then
                If SAFServFunctions.ParamsValue(params, "Action") = "Update_View" Then
                    ' Joins each user option to its list entry and writes '0' where the list marks
                    ' the option as type ID and the user value is null or empty.
                    mSAFConnect.ExecuteSQL("UPDATE O " &
                                " SET OptValue=N'0' from SAFUserOption O, SAFOptionList L WHERE O.Category=L.Category AND O.Name=L.Name AND " &
                                "L.Type=N'ID' AND (O.OptValue IS NULL OR O.OptValue=N'')", SQLExecuteEnum.SQLExecuteNormal)
                End If
            End If
            If lastStrucChange < 38471 Then
                If SAFServFunctions.ParamsValue(params, "Action") = "Update_View" Then
                    ' Both tables are renamed together so user options still match their
                    ' SAFOptionList entries by Name.
                    mSAFConnect.ExecuteSQL("UPDATE SAFUserOption SET Name=N'SourceDocNo' WHERE Name=N'DocNo'", SQLExecuteEnum.SQLExecuteNormal)
                    mSAFConnect.ExecuteSQL("UPDATE SAFOptionList SET Name=N'SourceDocNo' WHERE Name=N'DocNo'", SQLExecuteEnum.SQLExecuteNormal)
                End If
            End If
            If lastStrucChange < 37162 Then
                If SAFServFunctions.ParamsValue(params, "Action") = "Update_View" Then
                    ' Turns EnterDocument into a two-value flag: 'Auto' or '-1' becomes '-1', and
                    ' every other value, including null, becomes '0'.
                    mSAFConnect.ExecuteSQL("UPDATE SAFUserOption SET OptValue=case when (OptValue=N'Auto' OR OptValue=N'-1') then '-1' else '0' end WHERE Name=N'EnterDocument'", SQLExecuteEnum.SQLExecuteNormal)
                End If
            End If
            If lastStrucChange < 38499 Then
                If SAFServFunctions.ParamsValue(params, "Action") = "Update_View" Then
                    mSAFConnect.ExecuteSQL("UPDATE SAFUserOption SET Category=N'APSDInvoice' WHERE Category=N'APInvoice'", SQLExecuteEnum.SQLExecuteNormal)
                End If
            End If
            If lastStrucChange < 43895 Then
                If SAFServFunctions.ParamsValue(params, "Action") = "Update_View" Then
                    mSAFConnect.ExecuteSQL("update SAFUserOption set Category=N'E_Invoice' where Category=N'Export' and Name=N'AddDebtsToDirectDebits'", SQLExecuteEnum.SQLExecuteNormal)
                End If
            End If
            If lastStrucChange < 43909 Then
                If SAFServFunctions.ParamsValue(params, "Action") = "Update_View" Then
                    ' '1' becomes 'Yes' and anything else becomes empty, but only for
                    ' CombinedInvoice rows whose category ends in ".SDInvoice".
                    mSAFConnect.ExecuteSQL("update SAFUserOption set OptValue=case when OptValue=N'1' then N'Yes' else N'' end where Name=N'CombinedInvoice' and Category like N'%.SDInvoice'", SQLExecuteEnum.SQLExecuteNormal)
                End If
            End If
        End If
        ' Runs whether or not any migration ran, and its result is what this method returns.
        UpdateTableStruc = mData.Execute("UpdateTableStruc", params, 0)
    End Function

#Region "Interface ISAFObject"
    Private Function ISAFObject_Execute(name As String, Optional ByRef params As ISAFParams = Nothing, Optional pID As Integer = 0) As Object Implements ISAFObject.Execute
        ' When the caller passes no parameters, a fresh collection is built. Because params is
        ' ByRef, a caller that passed a variable gets that collection back.
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            ' pID is stored as "ID" only when params was created here and pID is nonzero. If the
            ' caller supplied params, pID is ignored, since the calls below always pass 0.
            If pID Then
                SAFServFunctions.ParamsValue(params, "ID", 1) = pID
            End If
        End If
        Select Case name
            ' With text comparison, any casing of "UpdateTableStruc" is routed to the migration
            ' method instead of straight to mData.
            Case "UpdateTableStruc"
                ISAFObject_Execute = UpdateTableStruc(params)
                Exit Function
            Case Else
                ISAFObject_Execute = mData.Execute(name, params, 0) 'no custom events
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the whole field list of mData and sets its base query. It is called only when
    ''' SAFConnect first creates mData, and Clear keeps a second call from duplicating fields.
    ''' </summary>
    Private Sub InitFields()
        Dim objField As ISAFField
        With mData.Fields
            .Clear()
            objField = .newField
            With objField
                .Name = "ID"
                .FType = SAFDataType.saInteger
                .Attributes(ISAFFieldAttributeEnum.saAutoGenerated) = True
                .Attributes(ISAFFieldAttributeEnum.saReadOnly) = True
                ' The ID field is the primary key; the cluster settings attribute also names ID as
                ' the clustered and primary index.
                .IndexType = IndexTypeEnum.IndexPrimary
            End With
            .Add(objField)
            objField = .newField
            With objField
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.saLong
                .Attributes(ISAFFieldAttributeEnum.saReadOnly) = True
            End With
            .Add(objField)
            objField = .newField
            With objField
                .Name = "SAFINDEX"
                .FType = SAFDataType.saText
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saGenerated) = True
                .Attributes(ISAFFieldAttributeEnum.saReadOnly) = True
            End With
            .Add(objField)
            objField = .newField
            With objField
                .Name = "OPTVALUE"
                .FType = SAFDataType.saText
                .Size = 4000
                .Attributes(ISAFFieldAttributeEnum.saIOValue) = True
            End With
            .Add(objField)
            objField = .newField
            With objField
                .Name = "NAME"
                .FType = SAFDataType.saText
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saGenerated) = True
                .Attributes(ISAFFieldAttributeEnum.saIOValue) = True
                ' NAME, CATEGORY and IDSAFUSER are each flagged IndexUnique on their own. The
                ' cluster settings attribute lists them as separate one-field indexes,
                ' I_SAFUserOption_NAME, _CATEGORY and _IDSAFUSER.
                .IndexType = IndexTypeEnum.IndexUnique
            End With
            .Add(objField)
            objField = .newField
            With objField
                .Name = "CATEGORY"
                .FType = SAFDataType.saText
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saGenerated) = True
                .Attributes(ISAFFieldAttributeEnum.saIOValue) = True
                .IndexType = IndexTypeEnum.IndexUnique
            End With
            .Add(objField)
            objField = .newField
            With objField
                .Name = "IDSAFUSER"
                .FType = SAFDataType.saInteger
                .Attributes(ISAFFieldAttributeEnum.saReadOnly) = True
                .Attributes(ISAFFieldAttributeEnum.saAllowNull) = True
                .IndexType = IndexTypeEnum.IndexUnique
            End With
            .Add(objField)
            objField = .newField
            ' SAFUSER is not a stored column but a link to a SAFUSER object, loaded on demand or
            ' on create. The "<?>" in its query is filled from the link property, whose ID takes
            ' the value of this row's IDSAFUSER field.
            With objField
                .Name = "SAFUSER"
                .FType = SAFDataType.saObject
                .LinkObject = "SAFUSER"
                .LinkAttributes = LinkAttributeEnum.OLEOBJECT_ONDEMAND_OR_ONCREATE
                .LinkQuery = "ID=<?>"
                'set property parameter
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDSAFUSER"
                End With
            End With
            .Add(objField)
        End With
        ' SELECT * relies on the table's columns matching the field names declared above.
        mData.Query = "SELECT * FROM SAFUSEROPTION"
    End Sub

#End Region
    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            ISAFObject_SAFType = "SAFUserOption"
        End Get
    End Property
    ''' <summary>
    ''' This member and the navigation and editing members after it only forward to mData. They
    ''' raise a null reference error if SAFConnect has not been set.
    ''' </summary>
    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
        ISAFObject_Init = mData.Init()
    End Function
    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        ISAFObject_AddNew = mData.AddNew()
    End Function
    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
        ISAFObject_Update = mData.Update()
    End Function
    Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        ISAFObject_CancelUpdate = mData.CancelUpdate()
    End Function
    Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
        ISAFObject_Delete = mData.Delete
    End Function
    Private Function ISAFObject_Move(off As Integer, Optional start As Object = Nothing) As Boolean Implements ISAFObject.Move
        ISAFObject_Move = mData.Move(off, start)
    End Function
    Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        ISAFObject_FirstRec = mData.FirstRec()
    End Function
    Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        ISAFObject_LastRec = mData.LastRec()
    End Function
    Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        ISAFObject_PrevRec = mData.PrevRec()
    End Function
    Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        ISAFObject_NextRec = mData.NextRec()
    End Function
    Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            ISAFObject_Count = mData.Count
        End Get
    End Property
    Private Function ISAFObject_Requery(Optional memberQuery As Boolean = True, Optional deep As Boolean = False, Optional localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function
    Private Function ISAFObject_Find(vFind As String, Optional direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)
    End Function
    Private Function ISAFObject_ChangeStructure(newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function
    Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function
    Private ReadOnly Property ISAFObject_Fields As ISAFFields Implements ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property
    Private Property ISAFObject_Field(pIndex As String) As Object Implements ISAFObject.Field
        Get
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(value As Object)
            ' Object references other than strings are assigned with reference semantics, while
            ' strings and other values go through let_Field. A name containing a dot is treated as
            ' a path instead.
            If IsReference(value) AndAlso TypeOf value IsNot String Then
                mData.Field(pIndex) = value
            ElseIf InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                'this is a multistringfield
                mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                Dim vPos As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                ' For "SAFUSER.Name", Left gives "SAFUSER", whose value is fetched as a nested
                ' object, and Mid gives "Name", which is set on it. For "A.B.C", the rest, "B.C",
                ' is handed to the nested object's own Field setter.
                Dim nestedObj As ISAFObject = mData.Field(Left(pIndex, vPos - 1))
                nestedObj.Field(Mid(pIndex, vPos + 1)) = value
            Else
                mData.let_Field(pIndex, value)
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
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ' Success or failure comes entirely from mData. A passing check leaves any earlier
            ' error text in mErrorDescription unchanged.
            ISAFObject_IsValid = mData.IsValid
            ' Keeps the generic object's error text so the SAFErrorDescription attribute can return
            ' it after the check.
            If Not ISAFObject_IsValid Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)
                Exit Property
            End If
            If mData.EOF Then
                ISAFObject_IsValid = True
                Exit Property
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
    Private Property ISAFObject_Attributes(index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            'custom attributes
            Select Case index
                ' Builds a new parameter set on each read: ID is both the clustered and the
                ' primary index, plus one single-field index each for NAME, CATEGORY and
                ' IDSAFUSER.
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    Dim params As ISAFParams
                    params = mSAFConnect.Parent.newISAFParams
                    SAFServFunctions.ParamsValue(params, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(params, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(params, "I_SAFUserOption_NAME", "Field_1") = "NAME"
                    SAFServFunctions.ParamsValue(params, "I_SAFUserOption_CATEGORY", "Field_1") = "CATEGORY"
                    SAFServFunctions.ParamsValue(params, "I_SAFUserOption_IDSAFUSER", "Field_1") = "IDSAFUSER"

                    ISAFObject_Attributes = params
                    Exit Property
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    ISAFObject_Attributes = mErrorDescription
                    Exit Property
                ' The attributes from here to the end of the Select are fixed answers for this
                ' object type and never reach mData.
                Case ISAFObjectAttributeEnum.saInlineEdit
                    ISAFObject_Attributes = False
                    Exit Property
                Case ISAFObjectAttributeEnum.saFullCopy
                    ISAFObject_Attributes = False
                    Exit Property
                Case ISAFObjectAttributeEnum.saForcedResponseLanguageID
                    ISAFObject_Attributes = 3001
                    Exit Property
                Case ISAFObjectAttributeEnum.saAllowModifyTemplate
                    ISAFObject_Attributes = True
                    Exit Property
            End Select
            ' Any attribute not handled above, including cluster settings callers may expect from
            ' other types, comes straight from mData.
            ISAFObject_Attributes = mData.Attributes(index)
        End Get
        Set(value As Object)
            ' Same split as the Field setter: non-string object references are assigned by
            ' reference, and everything else through let_Attributes.
            If IsReference(value) AndAlso TypeOf value IsNot String Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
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
    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As ISAFConnect)
            mSAFConnect = Value
            ' Only the first assignment creates mData. Later assignments replace mSAFConnect here,
            ' but mData keeps the connection it was given at creation.
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl()
                ' Parent and SAFConnect are set on mData before InitFields, so the inner object is
                ' fully linked when its fields are defined.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property
    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set(ByVal Value As ISAFObject)
            mParent = Value
        End Set
    End Property
    Public Sub New()
        ' Starts empty so SAFErrorDescription returns an empty string, not Nothing, before any
        ' failed validity check.
        mErrorDescription = ""
    End Sub

End Class
