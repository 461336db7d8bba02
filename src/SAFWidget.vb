' Exposes records of the SAFWIDGET table as an ISAFObject by wrapping a generic backing object
' that the connection supplies. Setting SAFConnect creates that backing object, registers this
' wrapper as its parent and defines its fifteen fields and query, so it must be set before any
' other member is used. Navigation, querying and most properties are passed straight to the
' backing object. The wrapper adds its own logic to validation, saving, field and attribute
' writes, and a fixed set of attribute answers. Option Compare Text makes the string comparisons
' and InStr searches below case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' The ProgId names the class for COM clients that create it by string.
''' </summary>
<ProgId("SAFWidget_NET.SAFWidget")> _
Public Class SAFWidget
    Implements ISAFObject

    ''' <summary>
    ''' Holds the connection; its Parent provides translation and parameter objects.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Backing object that receives nearly every call; it stays Nothing until SAFConnect is first
    ''' assigned.
    ''' </summary>
    Private mData As ISAFObject
    Private mParent As ISAFObject
    ''' <summary>
    ''' Holds the last message set by IsValid. Nothing here clears it, so it keeps an earlier
    ''' message after a later check succeeds.
    ''' </summary>
    Private mErrorDescription As String = ""

    Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ' A failure reported by the backing object wins before any check of this record.
            If Not mData.IsValid Then
                Return False
            End If
            ' At end of file there is no current record to check, so the object counts as valid.
            If mData.EOF Then Return True
            ' A missing Code and an empty Code are both rejected; OrElse keeps CStr from running
            ' on DBNull.
            If (IsDBNull(mData.Field("Code")) OrElse CStr(mData.Field("Code")) = "") Then
                ' The two translated texts are joined with no separator. The result is read back
                ' through the SAFErrorDescription attribute.
                mErrorDescription = mSAFConnect.Parent.Translate("Code") & mSAFConnect.Parent.Translate("Err_MustHaveAValue")
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Gives callers the backing object's Execute while letting them skip building parameters.
    ''' Because params is ByRef, a set created here is handed back to the caller.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            ' A pID of 0 means no ID is sent. When the caller passes its own params, pID is
            ' ignored even if it is non-zero.
            If pID <> 0 Then
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If
        ' The backing call always gets 0 as its ID, since any ID now travels inside params.
        Return mData.Execute(name, params, 0)
    End Function

    ''' <summary>
    ''' Rebuilds the field list from nothing on each call and then sets the table query. It runs
    ''' once, from the SAFConnect setter.
    ''' </summary>
    Private Sub InitFields()
        Dim tempField As ISAFField
        With mData.Fields
            .Clear()
            ' Definición de los campos
            tempField = .newField
            With tempField
                .Name = "ID"
                .FType = SAFDataType.SAFIntegerType
                ' ID is the only field given the primary index type. SYS_FLAGS and TS below are
                ' also marked as primary key without that index.
                .Attributes(ISAFFieldAttributeEnum.SAFFieldAutoincrement) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldPrimaryKey) = True
                .IndexType = IndexTypeEnum.IndexPrimary
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.SAFLongType
                .Attributes(ISAFFieldAttributeEnum.SAFFieldPrimaryKey) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "TYPE"
                .FType = SAFDataType.SAFCharType
                ' Each character field in this list is sized 127 and marked not-null and
                ' read-only.
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFieldNotNull) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "TS"
                .FType = SAFDataType.SAFDateTimeType
                .Attributes(ISAFFieldAttributeEnum.SAFFieldPrimaryKey) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "SCRIPT"
                .FType = SAFDataType.SAFTextType
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "SAFTYPE"
                .FType = SAFDataType.SAFCharType
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFieldNotNull) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "SAFINDEX"
                .FType = SAFDataType.SAFCharType
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFieldNotNull) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "PARAMS"
                .FType = SAFDataType.SAFTextType
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "NAME"
                .FType = SAFDataType.SAFCharType
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFieldNotNull) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "MESSAGE"
                .FType = SAFDataType.SAFCharType
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFieldNotNull) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "LAYOUT"
                .FType = SAFDataType.SAFTextType
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "FUNCNAME"
                .FType = SAFDataType.SAFCharType
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFieldNotNull) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "FLAGS"
                .FType = SAFDataType.SAFIntegerType
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "DXCODE"
                .FType = SAFDataType.SAFCharType
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFieldNotNull) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
                ' DXCODE and CODE carry unique indexes; the SAFOA_ClusterSettings attribute
                ' describes the same two unique keys.
                .IndexType = IndexTypeEnum.IndexUnique
            End With
            .Add(tempField)
            tempField = .newField
            With tempField
                .Name = "CODE"
                .FType = SAFDataType.SAFCharType
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFieldNotNull) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
                .IndexType = IndexTypeEnum.IndexUnique
            End With
            .Add(tempField)
        End With
        ' The query is set after the fields so the backing object reads SAFWIDGET into the
        ' structure defined above.
        mData.Query = "SELECT * FROM SAFWIDGET"
    End Sub

    Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
        Get
            ' Fixed type name, the same for every instance.
            Return "SAFWidget"
        End Get
    End Property

    Private Function Init() As Boolean Implements ISAFObject.Init
        Return mData.Init
    End Function

    Private Function AddNew() As Boolean Implements ISAFObject.AddNew
        Dim temp As Boolean = mData.AddNew
        Return temp
    End Function

    ''' <summary>
    ''' Fills derived columns before passing the save to the backing object, whose result is
    ''' returned unchanged.
    ''' </summary>
    Private Function Update() As Boolean Implements ISAFObject.Update
        ' A record with no DXCode gets one from GetDXCode. An existing one is replaced by Code
        ' only when the user option is on.
        If IsDBNull(mData.Field("DXCode")) OrElse CStr(mData.Field("DXCode")) = "" Then
            mData.Field("DXCode") = SAFServFunctions.GetDXCode(mData, "")
        Else
            If CBool(mSAFConnect.GetUserOption(0, "GDocument", "UpdateRegisterXML", 0, False)) Then
                mData.Field("DXCode") = mData.Field("Code")
            End If
        End If
        ' The timestamp is set on every save, whether the DXCode branch changed anything or not.
        mData.Field("TS") = Now
        ' x And (x Xor 256) clears only the 256 bit. For 300 (256 + 44): 300 Xor 256 = 44, and 300
        ' And 44 = 44. For 44: 44 Xor 256 = 300, and 44 And 300 = 44, so it stays 44. CInt needs
        ' SYS_FLAGS to hold a convertible value; DBNull cannot be converted.
        mData.let_Field("SYS_FLAGS", CInt(mData.Field("SYS_FLAGS")) And (CInt(mData.Field("SYS_FLAGS")) Xor 256))
        Dim temp As Boolean = mData.Update
        Return temp
    End Function

    Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        Return mData.CancelUpdate()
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
        Return mData.PrevRec
    End Function

    Private Function NextRec() As Boolean Implements ISAFObject.NextRec
        Return mData.NextRec
    End Function

    Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
        Get
            Return mData.Count
        End Get
    End Property

    ''' <summary>
    ''' All three options go to the backing object as given.
    ''' </summary>
    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    Private Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            Return mData.LinkProperty
        End Get
    End Property

    ''' <summary>
    ''' A rows value of -1 is the default and is passed on as-is; the backing object decides what it
    ''' means.
    ''' </summary>
    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        Return mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property

    Private Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Return mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' Objects other than strings are assigned by reference through the property setter.
            ' Strings and value types go through let_Field or the dotted path.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Field(pIndex) = value
            Else
                ' A dot marks a path into a child object held in one of this record's fields.
                If InStr(1, pIndex, ".") > 0 Then
                    ' The path attribute is set on the backing object before the
                    ' child's field is written.
                    mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                    ' The split uses the first dot. For "A.B.C", field "A" is read as the child
                    ' and "B.C" is written through the child's own Field, which may split again.
                    Dim index As Integer = InStr(1, pIndex, ".")
                    ' The field named before the dot must hold an ISAFObject. Otherwise the
                    ' assignment or the write on the next line fails.
                    Dim child As ISAFObject = mData.Field(Left(pIndex, index - 1))
                    child.Field(Mid(pIndex, index + 1)) = value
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
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property

    Private Property Filter() As String Implements ISAFObject.Filter
        Get
            Return mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property

    Private Property Query() As String Implements ISAFObject.Query
        Get
            Return mData.Query
        End Get
        Set(ByVal value As String)
            mData.Query = value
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

    Private Property Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Return mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property

    ''' <summary>
    ''' The getter answers some attributes itself and forwards every other one. The setter forwards
    ''' every index, including those the getter overrides.
    ''' </summary>
    Private Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Dim params As ISAFParams
            Select Case index
                ' A new parameter set is built on each read. It names ID as the clustered and
                ' primary key, plus the two unique keys on DXCODE and CODE.
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    params = mSAFConnect.Parent.newISAFParams
                    SAFServFunctions.ParamsValue(params, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(params, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(params, "U_SAFWidget_DXCODE", "Unique") = True
                    SAFServFunctions.ParamsValue(params, "U_SAFWidget_DXCODE", "Field_1") = "DXCODE"
                    SAFServFunctions.ParamsValue(params, "U_SAFWidget_CODE", "Unique") = True
                    SAFServFunctions.ParamsValue(params, "U_SAFWidget_CODE", "Field_1") = "CODE"
                    Return params
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    Return mErrorDescription
                ' IsNew and Modified are always reported False, whatever the backing object holds.
                Case ISAFObjectAttributeEnum.SAFObjectIsNew
                    Return False
                Case ISAFObjectAttributeEnum.SAFObjectModified
                    Return False
                ' Read-only is always reported True; a value written to this index is passed on
                ' but never read back here.
                Case ISAFObjectAttributeEnum.SAFObjectIsReadOnly
                    Return True
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' Same split as in the Field setter: objects other than strings are assigned by
            ' reference, everything else through let_Attributes.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tag is stored on the backing object, not in this wrapper.
    ''' </summary>
    Private Property Tag() As Object Implements ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Sets up the backing object only on the first assignment. A later assignment replaces
    ''' mSAFConnect here but leaves the backing object with the connection it was given first.
    ''' </summary>
    Private Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get
        Set(ByVal value As ISAFConnect)
            mSAFConnect = value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' The backing object's parent is this wrapper, so calls it makes to its parent
                ' come back through these overrides.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                ' Fields must be defined only after the backing object has its parent and
                ' connection.
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This wrapper's own parent is only stored here. It is separate from the parent link set on
    ''' the backing object.
    ''' </summary>
    Private Property Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal value As ISAFObject)
            mParent = value
        End Set
    End Property

End Class
