' Provides a COM-visible rights table object that wraps an inner data object obtained from the
' connection and forwards almost every ISAFObject member to it. Setting SAFConnect must come
' first: on the first assignment it creates the inner object, makes this wrapper its parent, and
' defines the table's fields and base query through InitFields. Execute sends the
' "UpdateTableStruc" command to a local upgrade step, which converts stored filter conditions to
' SQL before handing on, and passes every other command straight through. Attributes answers the
' index layout, the last error text and several fixed flags itself. IsValid keeps the inner
' object's error text so that a later read of SAFErrorDescription can return it.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
<ProgId("SAFURights_NET.SAFURights")> _
<ComDefaultInterface(GetType(ISAFObject))> _
Public Class SAFURights
    Implements ISAFObject
    ''' <summary>
    ''' Connection set through SAFConnect, used here to read options, run SQL and create helper
    ''' objects and parameter sets.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object that holds the records. It stays Nothing until SAFConnect is first set, so any
    ''' forwarding member called before that raises a NullReferenceException.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Only stored and returned by Parent; it is not passed on to mData, whose parent is this
    ''' wrapper.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Written only by IsValid when validation fails and read by Attributes(SAFErrorDescription),
    ''' so it keeps the last failure text until the next failing check.
    ''' </summary>
    Dim mErrorDescription As String = ""

    ''' <summary>
    ''' Upgrade hook. It first rewrites stored filter conditions as SQL, then always hands the
    ''' call on to the data layer, whose result it returns.
    ''' </summary>
    Public Function UpdateTableStruc(ByRef pParams As ISAFParams)
        Dim vValue As String = ""
        Dim vOldVersion As Integer
        Dim vSAFURight As ISAFObject
        Dim vData As ISAFParams
        Dim vSAFURights As ISAFObject

        ' A missing option reads as 0. The conversion runs only for a nonzero value below 40781
        ' when the action is "Update_View": 40000 converts, while 0 and 40781 skip straight to the
        ' data layer call.
        vOldVersion = mSAFConnect.GetOption(0, "Database", "LastStrucChange", 0, False)
        If vOldVersion <> 0 And vOldVersion < 40781 Then
            If ParamsValue(pParams, "Action") = "Update_View" Then
                ' Only rows with a non-empty filter condition are read, into a dynaset that the
                ' loop walks with EOF and NextRec.
                vSAFURights = mSAFConnect.Parent.InitObject("SELECT ID, ObjectName, FCondition " & _
                                        "FROM SAFURights WHERE CStr(FCondition) <> ''", "", "", "", SAFTypeLibNET.SAFRecordSetType.SAFDynaset)
                While Not vSAFURights.EOF
                    ' ObjectName names the object type whose own GetFilterSelect command
                    ' translates the filter, and a fresh instance is created for each row.
                    vSAFURight = mSAFConnect.Parent.NewObject(Trim(vSAFURights.Field("ObjectName")))
                    vData = mSAFConnect.Parent.newISAFParams
                    ' Every "#." is removed from the stored filter before it is translated, so
                    ' "#.Name = 'A'" is passed as "Name = 'A'".
                    ParamsValue(vData, "Filter") = Replace(Trim(vSAFURights.Field("FCondition")), "#.", "")
                    vValue = vSAFURight.Execute("GetFilterSelect", vData, 0)
                    vSAFURight = Nothing
                    ' An empty translation leaves FSQLCondition as it was. Single quotes are
                    ' doubled so the text fits inside the SQL string literal, for example O'Brien
                    ' is written as O''Brien.
                    If vValue <> "" Then
                        mSAFConnect.ExecuteSQL("UPDATE SAFURights " & _
                                    "SET FSQLCondition = '" & Replace(Trim(vValue), "'", "''") & "'" & _
                                    " WHERE ID = " & CStr(vSAFURights.Field("ID")), SAFTypeLibNET.SQLExecuteEnum.SQLExecuteNormal)
                    End If
                    ' Advancing the cursor on every pass is what ends the loop; without it the
                    ' same row would be converted forever.
                    vSAFURights.NextRec()
                End While
                vSAFURights = Nothing
            End If
        End If
        ' This runs whatever the stored version is, so the data layer's own structure update
        ' always follows any conversion done above.
        UpdateTableStruc = mData.Execute("UpdateTableStruc", pParams, 0)
    End Function


    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        Dim vExecute As String

        ' A missing parameter set is created here, and because params is ByRef the caller sees it.
        ' A nonzero pID is stored in it under "ID" with the extra argument "1", because mData is
        ' always called with 0. When the caller does supply params, pID is ignored.
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams()
            If pID <> 0 Then ParamsValue(params, "ID", "1") = pID
        End If
        vExecute = name
        ' Option Compare Text makes this match case-insensitive, so "updatetablestruc" also
        ' reaches the local upgrade step.
        Select Case vExecute
            Case "UpdateTableStruc"
                ISAFObject_Execute = UpdateTableStruc(params)
            Case Else
                ISAFObject_Execute = mData.Execute(name, params, 0)
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the field list from scratch and is called once, from the SAFConnect setter. Clear
    ''' comes first so that a repeated call cannot duplicate fields, and the Add order is the field
    ''' order.
    ''' </summary>
    Private Sub InitFields()
        Dim vField As ISAFField
        With mData.Fields
            .Clear()
            vField = .newField()
            With vField
                .Name = "ID"
                .FType = SAFTypeLibNET.SAFDataType.SAFLong
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Required) = True
                ' ID carries the only IndexPrimary setting, although SYS_FLAGS, SAFINDEX and
                ' IDSAFUSER are also marked InPrimaryKey.
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_InPrimaryKey) = True
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexPrimary
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "SYS_FLAGS"
                .FType = SAFTypeLibNET.SAFDataType.SAFInteger
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_InPrimaryKey) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "SAFVERSION"
                .FType = SAFTypeLibNET.SAFDataType.SAFString
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Protected) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "SAFINDEX"
                .FType = SAFTypeLibNET.SAFDataType.SAFString
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Protected) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_InPrimaryKey) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "OBJECTNAME"
                .FType = SAFTypeLibNET.SAFDataType.SAFString
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Protected) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "OBJECTID"
                .FType = SAFTypeLibNET.SAFDataType.SAFLong
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "GRANTED"
                .FType = SAFTypeLibNET.SAFDataType.SAFLong
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                ' Receives the SQL text that UpdateTableStruc produces from FCONDITION.
                .Name = "FSQLCONDITION"
                .FType = SAFTypeLibNET.SAFDataType.SAFMemo
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "FIELDNAME"
                .FType = SAFTypeLibNET.SAFDataType.SAFString
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Protected) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                ' Holds the stored filter text that UpdateTableStruc translates into
                ' FSQLCONDITION.
                .Name = "FCONDITION"
                .FType = SAFTypeLibNET.SAFDataType.SAFMemo
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "FACTIVE"
                .FType = SAFTypeLibNET.SAFDataType.SAFBoolean
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "DENIED"
                .FType = SAFTypeLibNET.SAFDataType.SAFLong
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "CATEGORY"
                .FType = SAFTypeLibNET.SAFDataType.SAFString
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Protected) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                .Name = "AUDITING"
                .FType = SAFTypeLibNET.SAFDataType.SAFLong
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Hidden) = True
            End With
            .Add(vField)

            vField = .newField()
            With vField
                ' Its secondary index matches the I_SAFURights_IDSAFUSER entry that Attributes
                ' reports for cluster settings.
                .Name = "IDSAFUSER"
                .FType = SAFTypeLibNET.SAFDataType.SAFLong
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_InPrimaryKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttribute_Indexed) = True
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(vField)

            ' The link query "ID=<?>" is paired with a link property that names the linked ID and
            ' this row's IDSAFUSER column.
            vField = .newField()
            With vField
                .Name = "SAFUSER"
                .FType = SAFTypeLibNET.SAFDataType.SAFObject
                .LinkObject = "SAFUSER"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFFieldLinkAttribute_Hidden
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDSAFUSER"
                End With
            End With
            .Add(vField)

            ' The base query is set after the fields are defined and selects every column of the
            ' table.
            mData.Query = "SELECT * FROM SAFURIGHTS"
        End With
    End Sub

    ''' <summary>
    ''' A constant type name that does not depend on mData.
    ''' </summary>
    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            ISAFObject_SAFType = "SAFURights"
        End Get
    End Property

    ''' <summary>
    ''' Init and the record and navigation members below forward to mData unchanged, so their
    ''' results and cursor position belong to the inner object.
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
    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFTypeLibNET.SAFFindDirectionEnum = SAFTypeLibNET.SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)
    End Function
    Private Function ISAFObject_ChangeStructure(ByVal newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function
    Private ReadOnly Property ISAFObject_LinkProperty() As SAFTypeLibNET.ISAFProperty Implements ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property ISAFObject_Fields() As SAFTypeLibNET.ISAFFields Implements ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property

    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            ' A non-string reference value goes straight to the named field, even when the name
            ' contains a dot.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            ElseIf InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                ' The path attribute is switched on before the linked object is read from
                ' the field.
                mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_LetFieldByPath) = True
                ' The path is split at the first dot. "SAFUSER.Name" reads field SAFUSER as an
                ' ISAFObject and sets its "Name", while "A.B.C" passes "B.C" on unchanged.
                ' DirectCast raises an InvalidCastException if the first part is not an
                ' ISAFObject, and the path attribute is left switched on afterwards.
                Dim vPos As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                DirectCast(mData.Field(Left(pIndex, vPos - 1)), ISAFObject).Field(Mid(pIndex, vPos + 1)) = Value
            Else
                mData.Field(pIndex) = Value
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
    ''' The result comes from mData. On failure the inner error description is copied into
    ''' mErrorDescription for the Attributes getter.
    ''' </summary>
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ISAFObject_IsValid = mData.IsValid

            If ISAFObject_IsValid = False Then
                mErrorDescription = mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription)
                ISAFObject_IsValid = False
            ElseIf mData.EOF Then
                ISAFObject_IsValid = True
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

    Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            ' Four attributes are answered here without consulting mData, and every other index is
            ' read from it.
            Select Case index

                ' A new parameter set is built on each read. It names ID as both the clustered and
                ' the primary index, plus an index called I_SAFURights_IDSAFUSER whose Field_1 is
                ' IDSAFUSER.
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    Dim vIndexes As ISAFParams = mSAFConnect.Parent.newISAFParams
                    ParamsValue(vIndexes, "Clustered") = "ID"
                    ParamsValue(vIndexes, "Primary") = "ID"
                    ParamsValue(vIndexes, "I_SAFURights_IDSAFUSER", "Field_1") = "IDSAFUSER"
                    Return vIndexes

                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription
                    ISAFObject_Attributes = mErrorDescription

                ' NoAttachAutomaticRecords and Logical always read False and IsSQL always reads
                ' True.
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFObjectAttribute_NoAttachAutomaticRecords
                    ISAFObject_Attributes = False

                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFObjectAttribute_Logical
                    ISAFObject_Attributes = False

                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFObjectAttribute_IsSQL
                    ISAFObject_Attributes = True

                Case Else
                    ISAFObject_Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            ' Every write goes to mData, so setting one of the attributes the getter answers
            ' locally does not change what the getter returns.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Attributes(index) = Value
            Else
                mData.Attributes(index) = Value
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

    Private Property ISAFObject_SAFConnect() As SAFTypeLibNET.ISAFConnect Implements ISAFObject.SAFConnect
        Get
            ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As ISAFConnect)
            ' The connection is replaced on each set, but mData is created only on the first one.
            ' A later set therefore does not update mData.SAFConnect.
            mSAFConnect = Value
            If mData Is Nothing Then
                ' Parent and SAFConnect are set on the new inner object before InitFields, which
                ' works on mData.Fields.
                mData = mSAFConnect.GetISAFObjectImpl
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property
    Private Property ISAFObject_Parent() As SAFTypeLibNET.ISAFObject Implements ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFObject)
            mParent = Value
        End Set
    End Property

End Class
