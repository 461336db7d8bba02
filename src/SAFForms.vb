' Wraps a generic record object obtained from the connection and gives it the SAFForms field
' schema, index settings and business rules, exposing the result to COM through ISAFObject. Most
' interface members pass straight to the inner object mData, while this class adds its own checks
' around validation, saving and deletion. Records whose SAFIndex begins with "SAF" are protected
' unless the server's diagnostic attribute is set. Execute dispatches named actions that copy a
' form, convert a form to and from a script, or adjust stored forms before a structure update, and
' it forwards any other name to mData. The SAFConnect property must be set first: its setter
' creates mData and builds the fields, and every other member reads mData.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFVB6Helper
Imports VB = Microsoft.VisualBasic

''' <summary>
''' With ClassInterfaceType.None, COM clients see only the ISAFObject interface named as default,
''' and the ProgId lets them create the object by that name.
''' </summary>
<ComVisible(True), ComDefaultInterface(GetType(ISAFObject))> _
<ProgId("SAFForms_NET.SAFForms")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class SAFForms
    Implements ISAFObject

    ''' <summary>
    ''' Connection set through the SAFConnect property; its Parent supplies translations, the
    ''' diagnostic attribute and new parameter sets.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object created by the connection the first time SAFConnect is set; it holds the
    ''' records, fields and cursor, and its Parent is this object.
    ''' </summary>
    Private mData As ISAFObject
    Private mParent As ISAFObject
    ''' <summary>
    ''' Last validation message, written by IsValid, returned through the SAFErrorDescription
    ''' attribute and raised by NewForm.
    ''' </summary>
    Private mErrorDescription As String = ""

''' <summary>
''' Runs from Delete before mData.Delete, so the error raised here stops the deletion. When the
''' check passes, the SAFUDefault rows that point at the current form are removed by direct SQL.
''' </summary>
Private Sub OnDelete()

    ' Option Compare Text makes this test ignore case, so an index of "  saf_main" is trimmed to
    ' "saf_main" and still counts as a system record.
    If Left(Trim(mData.Field("SAFIndex")), 3) = "SAF" Then
        ' The block applies only when the diagnostic attribute is False. When it is True, system
        ' records can be deleted.
        If Not mSAFConnect.Parent.Attributes(SAFServerAttributeEnum.SysDiagnostic) Then
            ' Err is cleared before Source and Description are set, so nothing from an earlier
            ' error is carried into the raised one.
            Err.Clear()
            Err.Source = "SAFServer"
            Err.Description = mSAFConnect.Parent.Translate("Err_SysRecordDelete", SAFLanguageEnum.langEnglish, SAFLanguageEnum.SAFLanguageEnum_lanBulgarian)
            Err.Raise(-2147220892)
        End If
    End If

    ' This runs for every record that passes the check, system or not; CLng turns the ID into a
    ' whole number before it is joined into the SQL text.
    mSAFConnect.ExecuteSQL("DELETE FROM SAFUDefault WHERE IDSAFForms=" & CLng(mData.Field("ID")), SQLExecuteEnum.SQLExecuteNormal)
End Sub

''' <summary>
''' Checks run in a fixed order and the first failure wins: the inner object's own validity (its
''' message is copied), then an empty cursor, then a required Code, then system-record protection.
''' </summary>
Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
    Get
        If Not mData.IsValid Then
            mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)
            Return False
        End If
        ' With no current record there is nothing to check, so the remaining checks are skipped
        ' and the result is True.
        If mData.EOF Then Return True
        ' OrElse keeps CStr from ever seeing DBNull, which it cannot convert. The message joins
        ' the translated field name and the translated "must have a value" text.
        If IsDBNull(mData.Field("Code")) OrElse CStr(mData.Field("Code")) = "" Then
            mErrorDescription = mSAFConnect.Parent.Translate("Code", SAFLanguageEnum.langEnglish, SAFLanguageEnum.SAFLanguageEnum_lanBulgarian) & mSAFConnect.Parent.Translate("Err_MustHaveAValue", SAFLanguageEnum.langEnglish, SAFLanguageEnum.SAFLanguageEnum_lanBulgarian)
            Return False
        End If
        ' Same test as in OnDelete, applied to changes; it reads SAFIndex as it stands now, before
        ' Update has had a chance to fill it.
        If Left(Trim(mData.Field("SAFIndex")), 3) = "SAF" Then
            If Not mSAFConnect.Parent.Attributes(SAFServerAttributeEnum.SysDiagnostic) Then
                mErrorDescription = mSAFConnect.Parent.Translate("Err_SysRecordChange", SAFLanguageEnum.langEnglish, SAFLanguageEnum.SAFLanguageEnum_lanBulgarian)
                Return False
            End If
        End If
        Return True
    End Get
End Property

''' <summary>
''' Stamps the record and fills missing keys before the inner save. It runs no IsValid check itself,
''' which is why NewForm checks first. The result is whatever mData.Update returns.
''' </summary>
Private Function Update() As Boolean Implements ISAFObject.Update

    Dim DXCode As String = ""
    mData.Field("SaveDate") = [Now]
    ' A DXCode is made only when the field is DBNull or empty, so an existing code survives every
    ' later save.
    If IsDBNull(mData.Field("DXCode")) OrElse CStr(mData.Field("DXCode")) = "" Then mData.Field("DXCode") = GetDXCode(mData, "")
    ' SaveDate and TS both take Now, but they are read in two separate calls.
    mData.Field("TS") = [Now]
    ' SAFIndex defaults to the Code. For example, Code "INV01" with an empty SAFIndex is saved
    ' with SAFIndex "INV01".
    If CStr(mData.Field("SAFIndex")) = "" Then mData.Field("SAFIndex") = mData.Field("Code")
    Update = mData.Update

End Function

''' <summary>
''' Reads the record chosen by Params from the SAFForms table, turns it into a script and hands it
''' to NewForm, which returns the new ID and writes it to "ReturnID".
''' </summary>
Function duplicate(ByRef Params As SAFParamsTypeLib.ISAFParams)

    ' DXCode and SAFIndex are not copied, so Update makes them anew for the copy.
    duplicate = NewForm(Params, RecordToScript(ReadRecord(mSAFConnect, "SAFForms", Params), "DXCODE", "SAFINDEX"))

End Function

''' <summary>
''' The script is both returned and written to the "Script" entry of Params, which is the entry
''' ScriptToForm reads.
''' </summary>
Function FormToScript(ByRef Params As SAFParamsTypeLib.ISAFParams)

    FormToScript = RecordToScript(ReadRecord(mSAFConnect, "SAFForms", Params))
    ParamsValue(Params, "Script") = FormToScript

End Function

''' <summary>
''' Pairs with FormToScript: running both on one Params adds a copy that keeps DXCODE and SAFINDEX,
''' unlike duplicate.
''' </summary>
Function ScriptToForm(ByRef Params As SAFParamsTypeLib.ISAFParams)

    ScriptToForm = NewForm(Params, CStr(ParamsValue(Params, "Script")))

End Function

''' <summary>
''' Adds a form from a script through this object's own AddNew, Field and Update, so the save
''' rules of Update apply; its ID is the result and goes back in params "ReturnID". A form that
''' IsValid refuses is not saved, and its error description is raised.
''' </summary>
Private Function NewForm(ByRef Params As SAFParamsTypeLib.ISAFParams, ByVal Script As String)
    ISAFObject_AddNew()
    ' ScriptToRecord receives Me rather than mData, so the new record is filled through this
    ' class's interface.
    ScriptToRecord(Me, Script)
    If Not IsValid Then
        ' The pending new record is cancelled before raising so the inner object is not left in
        ' add mode; the error goes out with number 5 and source "SAFForms".
        ISAFObject_CancelUpdate()
        Err.Raise(5, "SAFForms", mErrorDescription)
    End If
    ' The result of Update is not checked; the ID is read only after the save.
    Update()
    NewForm = mData.Field("ID")
    ParamsValue(Params, "ReturnID") = NewForm
End Function

''' <summary>
''' On an "Update_View" action, stored rows of Type 4 are deleted when the LastStrucChange option is
''' below the threshold. The inner object then runs its own UpdateTableStruc with the same params.
''' </summary>
Private Function UpdateTableStruc(ByRef params As SAFParamsTypeLib.ISAFParams)
    Dim LastStrucChange As Integer
    UpdateTableStruc = Nothing
    ' The option defaults to 0 when it is absent, so a database with no recorded value compares 0
    ' < 44162 and gets the deletion.
    LastStrucChange = mSAFConnect.GetOption(0, "Database", "LastStrucChange", 0, False)
    If CStr(ParamsValue(params, "Action")) = "Update_View" Then
        If LastStrucChange < 44162 Then
            ' The delete runs before mData.Execute, so the inner structure update sees the table
            ' without those rows.
            mSAFConnect.ExecuteSQL("delete from SAFForms where [Type]=4", SQLExecuteEnum.SQLExecuteNormal)
        End If
    End If

    UpdateTableStruc = mData.Execute("UpdateTableStruc", params)

End Function

''' <summary>
''' Params is ByRef, so a parameter set created here is handed back to the caller. pID is used only
''' when no params are passed.
''' </summary>
Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute

    If params Is Nothing Then
        params = mSAFConnect.Parent.newISAFParams
        ' An Integer used as a condition is True when non-zero, so the default pID of 0 leaves ID
        ' unset; otherwise pID is written to ID with the extra argument "1".
        If pID Then
            ParamsValue(params, "ID", "1") = pID
        End If
    End If
    ' Option Compare Text makes these names case-insensitive, so "Duplicate" or "FORMTOSCRIPT"
    ' also match. Any other name goes to mData.Execute unchanged.
    Select Case name
        Case "duplicate"
            Return duplicate(params)
        Case "UpdateTableStruc"
            Return UpdateTableStruc(params)
        Case "FormToScript"
            Return FormToScript(params)
        Case "ScriptToForm"
            Return ScriptToForm(params)
        Case Else
            Return mData.Execute(name, params)
    End Select

End Function

''' <summary>
''' Rebuilds the schema from scratch; fields are added in the order listed. Each field is taken from
''' newField, set up inside its With block, then added. The SAFConnect setter calls this once mData
''' exists, and the SELECT query is set last.
''' </summary>
Private Sub InitFields()
    Dim Fields As ISAFFields
    Dim Field As ISAFField

    Fields = mData.Fields
    ' Clearing first leaves the inner object with only the fields defined below.
    Fields.Clear()

    Field = Fields.newField
    With Field
        .Name = "ID"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaPK) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaRTS) = True
        .IndexType = IndexTypeEnum.IndexPrimary
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "SYS_FLAGS"
        .FType = SAFDataType.SAFDataType_lngFlags
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaRTS) = True
    End With
    Fields.Add(Field)

    Field = Fields.newField
    With Field
        .Name = "CODE"
        .FType = SAFDataType.SAFDataType_lngString
        ' Every string field here shares a size of 127.
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
        .IndexType = IndexTypeEnum.IndexUnique
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "COMMENTS"
        .FType = SAFDataType.SAFDataType_lngCLOB
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "DXCODE"
        .FType = SAFDataType.SAFDataType_lngString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
        .IndexType = IndexTypeEnum.IndexUnique
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "EXPR"
        .FType = SAFDataType.SAFDataType_lngString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "FLAGS"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "FORMDESCRIPTION"
        .FType = SAFDataType.SAFDataType_lngBLOB
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "HEIGHT"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "HELPID"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "LAYOUT"
        .FType = SAFDataType.SAFDataType_lngCLOB
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "LCNAMES"
        .FType = SAFDataType.SAFDataType_lngCLOB
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "MASTERID"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "NAME"
        .FType = SAFDataType.SAFDataType_lngString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
        .IndexType = IndexTypeEnum.IndexSecondary
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "NAME_ENG"
        .FType = SAFDataType.SAFDataType_lngString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "NAME_LAT"
        .FType = SAFDataType.SAFDataType_lngString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "OBJECTID"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "PROGNAME"
        .FType = SAFDataType.SAFDataType_lngString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "SAFID"
        .FType = SAFDataType.SAFDataType_lngString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        ' SAFINDEX is required but flagged RTS rather than UPD, like ID, SYS_FLAGS, TS and
        ' IDFIRST; Update copies Code into it when it is empty.
        .Name = "SAFINDEX"
        .FType = SAFDataType.SAFDataType_lngString
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaREQ) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaRTS) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "SAVEDATE"
        .FType = SAFDataType.SAFDataType_lngDateTime
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "SCRIPT"
        .FType = SAFDataType.SAFDataType_lngCLOB
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "TS"
        .FType = SAFDataType.SAFDataType_lngDateTime
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaRTS) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "TYPE"
        .FType = SAFDataType.SAFDataType_lngFlags
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "USERSCRIPT"
        .FType = SAFDataType.SAFDataType_lngCLOB
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "WIDTH"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "XLEFT"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "XTOP"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaUPD) = True
    End With
    Fields.Add(Field)

    ' IDFIRST holds the ID of another SAFForms row; the NEXT and FIRST links below both go through
    ' it.
    Field = Fields.newField
    With Field
        .Name = "IDFIRST"
        .FType = SAFDataType.SAFDataType_lngFixed
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaRTS) = True
        .Attributes(ISAFFieldAttributeEnum.ISAFFieldAttributeEnum_lfaFK) = True
        .IndexType = IndexTypeEnum.IndexSecondary
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        .Name = "SAFSHORTCUT"
        .FType = SAFDataType.SAFDataType_lngLinkObject
        .LinkObject = "SAFSHORTCUT"
        ' Link attributes are flag values combined with +; of the four link fields, only
        ' SAFSHORTCUT adds laoNoCascade.
        .LinkAttributes = LinkAttributeEnum.laoDeep + LinkAttributeEnum.laoDefault + LinkAttributeEnum.laoNoCascade
        ' The query uses a <?> placeholder, and the LinkProperty pairs the linked table's
        ' IDSAFFORMS with this record's ID.
        .LinkQuery = "IDSAFFORMS=<?>"
        With .LinkProperty
            .Name = "IDSAFFORMS"
            .Value = "ID"
        End With
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        ' Besides this link, OnDelete also removes SAFUDefault rows carrying this form's ID by
        ' direct SQL.
        .Name = "SAFUDEFAULT"
        .FType = SAFDataType.SAFDataType_lngLinkObject
        .LinkObject = "SAFUDEFAULT"
        .LinkAttributes = LinkAttributeEnum.laoDeep + LinkAttributeEnum.laoDefault
        .LinkQuery = "IDSAFFORMS=<?>"
        With .LinkProperty
            .Name = "IDSAFFORMS"
            .Value = "ID"
        End With
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        ' Self link to the SAFForms rows whose IDFIRST equals this record's ID.
        .Name = "NEXT"
        .FType = SAFDataType.SAFDataType_lngLinkObject
        .LinkObject = "SAFFORMS"
        .LinkAttributes = LinkAttributeEnum.laoDeep + LinkAttributeEnum.laoDefault
        .LinkQuery = "IDFIRST=<?>"
        With .LinkProperty
            .Name = "IDFIRST"
            .Value = "ID"
        End With
    End With
    Fields.Add(Field)
    Field = Fields.newField
    With Field
        ' Reversed self link from this record's IDFIRST to the row with that ID. For example, form
        ' 10 with IDFIRST 3 reaches form 3 here, and form 3 lists form 10 under NEXT.
        .Name = "FIRST"
        .FType = SAFDataType.SAFDataType_lngLinkObject
        .LinkObject = "SAFFORMS"
        .LinkAttributes = LinkAttributeEnum.laoReversed
        .LinkQuery = "ID=<?>"
        With .LinkProperty
            .Name = "ID"
            .Value = "IDFIRST"
        End With
    End With
    Fields.Add(Field)


    mData.Query = "SELECT * FROM SAFFORMS"

End Sub

Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
    Get
        ' The same name is passed as the table name when duplicate and FormToScript read a record.
        Return "SAFForms"
    End Get
End Property

Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init

    Return mData.Init

End Function

Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
    Dim Ret As Boolean
    Ret = mData.AddNew

    Return Ret
End Function

Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
    Return mData.CancelUpdate

End Function

''' <summary>
''' The SQL deletion in OnDelete happens before mData.Delete, so it has already run whatever
''' mData.Delete returns.
''' </summary>
Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
    OnDelete()
    Return mData.Delete
End Function
''' <summary>
''' Navigation, counting, querying and the other plain members below pass straight to mData with
''' their arguments unchanged.
''' </summary>
Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move


    Return mData.Move(off, start)

End Function
Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
    Return mData.FirstRec
End Function
Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
    Return mData.LastRec
End Function
Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
    Return mData.PrevRec
End Function
Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
    Return mData.NextRec
End Function

Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count

    Get
        Return mData.Count
    End Get

End Property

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

Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows


    Return mData.GetRows(rows, start, fields, includeBookmarks)

End Function

Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields

    Get
        Return mData.Fields
    End Get

End Property

''' <summary>
''' Reads come straight from mData; writes route dotted names to linked objects.
''' </summary>
Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
    Get
        Return mData.Field(pIndex)
    End Get
    Set(ByVal Value As Object)
        ' IsReference is True for strings too, so the String test keeps text values on the path
        ' branch; other object references are stored in mData as given.
        If IsReference(Value) AndAlso Not TypeOf (Value) Is String Then
            mData.Field(pIndex) = Value
        Else
            If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                ' The change happens in the linked object, so mData is told that a field is written
                ' by path.
                mData.Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath) = True
                ' Only the first dot splits the name: "FIRST.NAME" writes NAME in the object held
                ' in the FIRST field, and "A.B.C" passes "B.C" on to the object in A.
                Dim i As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                ' The value read here is assigned to an ISAFObject variable, so the part before
                ' the dot must name a field that holds an object.
                Dim o As ISAFObject = mData.Field(Left(pIndex, i - 1))
                o.Field(Mid(pIndex, i + 1)) = Value
            Else
                mData.Field(pIndex) = Value
            End If
        End If
    End Set
End Property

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

Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark

    Get
        Return mData.Bookmark
    End Get

    Set(ByVal Value As Object)
        mData.Bookmark = Value
    End Set

End Property

''' <summary>
''' Some attributes are answered here with fixed values or values built on each read; any other
''' index is passed to mData.
''' </summary>
Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
    Get
        Select Case index
            Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                Dim Ret As ISAFParams
                ' A new parameter set is requested on every read and filled with the index layout.
                Ret = mSAFConnect.Parent.newISAFParams
                ' These index definitions must stay in step with the IndexType values in
                ' InitFields. ID is primary and clustered, and CODE and DXCODE are unique.
                ParamsValue(Ret, "Clustered") = "ID"
                ParamsValue(Ret, "Primary") = "ID"
                ParamsValue(Ret, "U_SAFForms_CODE", "Unique") = True
                ParamsValue(Ret, "U_SAFForms_CODE", "Field_1") = "CODE"
                ParamsValue(Ret, "U_SAFForms_DXCODE", "Unique") = True
                ParamsValue(Ret, "U_SAFForms_DXCODE", "Field_1") = "DXCODE"
                ParamsValue(Ret, "I_SAFForms_NAME", "Field_1") = "NAME"
                ParamsValue(Ret, "I_SAFForms_IDFIRST", "Field_1") = "IDFIRST"
                Return Ret
            Case ISAFObjectAttributeEnum.SAFOA_DependentObjects
                ' Bounds are inclusive, so this is four rows by three columns. Each row holds an
                ' object name, the field in that object that points at this form, and a Boolean
                ' that is True for SAFUDefault and SAFForms.
                Dim Ret(3, 2) As Object
                Ret(0, 0) = "SAFNote"
                Ret(0, 1) = "IDSAFFORMS"
                Ret(0, 2) = False
                Ret(1, 0) = "SAFShortcut"
                Ret(1, 1) = "IDSAFFORMS"
                Ret(1, 2) = False
                Ret(2, 0) = "SAFUDefault"
                Ret(2, 1) = "IDSAFFORMS"
                Ret(2, 2) = True
                Ret(3, 0) = "SAFForms"
                Ret(3, 1) = "IDFIRST"
                Ret(3, 2) = True
                Return Ret
            Case ISAFObjectAttributeEnum.SAFErrorDescription
                ' Returns the last message set by IsValid; a later check that passes does not
                ' clear it.
                Return mErrorDescription
            Case ISAFObjectAttributeEnum.ISAFObjectAttributeEnum_lanArchive
                Return False
            Case ISAFObjectAttributeEnum.ISAFObjectAttributeEnum_lanValue
                Return False
            Case ISAFObjectAttributeEnum.ISAFObjectAttributeEnum_lanReadOnly
                ' This attribute is answered with a fixed number instead of a Boolean.
                Return 1001
            Case ISAFObjectAttributeEnum.ISAFObjectAttributeEnum_lanStamps
                Return True
            Case Else
                Return mData.Attributes(index)
        End Select
    End Get
    Set(ByVal Value As Object)
        If IsReference(Value) AndAlso Not TypeOf (Value) Is String Then
            mData.Attributes(index) = Value
        Else
            mData.Attributes(index) = Value
        End If
    End Set
End Property

Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag

    Get
        Return mData.Tag
    End Get

    Set(ByVal Value As Object)
        mData.Tag = Value
    End Set

End Property

Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect

    Get
        Return mSAFConnect
    End Get

    Set(ByVal Value As ISAFConnect)
        ' The connection is replaced on every set, but mData is created only the first time; later
        ' sets do not pass the new connection on to mData.
        mSAFConnect = Value
        If mData Is Nothing Then
            mData = mSAFConnect.GetISAFObjectImpl
            ' Parent and SAFConnect are given to mData before InitFields fills its fields.
            mData.Parent = Me
            mData.SAFConnect = mSAFConnect
            InitFields()
        End If
    End Set

End Property

''' <summary>
''' Stored and returned only; mData's own Parent is this object, not this value.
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
