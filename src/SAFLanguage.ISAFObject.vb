' Presents the SAFLANGUAGE table of English, Estonian, Russian, SAFINDEX and SYSTEM text columns
' as an ISAFObject by passing almost every member through to an inner object, mData. Setting
' SAFConnect is the required first step: it obtains mData from the connection, points it back at
' this object and runs InitFields to define the columns and the base query. Until then every
' forwarding member has no mData to call. Execute handles "UpdateLanguageMapping" itself and hands
' every other name to mData. Attributes answers a few keys locally, including cluster and index
' settings. Option Compare Text makes string comparisons here, such as the Select Case on command
' names, case-insensitive.
Option Compare Text

Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFTypeLibNET.SAFDataType
Imports Mellaria.SAF.SAFTypeLibNET.enuSAFNotifies
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFTypeLibNET.ISAFObjectAttributeEnum
Imports Mellaria.SAF.SAFTypeLibNET.ISAFFieldAttributeEnum
Imports Mellaria.SAF.SAFTypeLibNET.IndexTypeEnum
Imports Mellaria.SAF.SAFTypeLibNET.SQLExecuteEnum
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions.SAFServFunctions

Partial Public Class SAFLanguage
    Implements ISAFObject

    ''' <summary>
    ''' Empties SAFLANGUAGE, then refills it through GenLanguageMapping, so the table afterwards
    ''' holds only what that generation writes. mCB is assigned only when the params hold a Callback
    ''' entry; otherwise it keeps whatever value it already had, and the completion notice goes to
    ''' that. The result is always True.
    ''' </summary>
    Public Function UpdateLanguageMapping(ByRef pParams As ISAFParams)
        ' The delete runs before any callback is read, so the table is emptied whether or not
        ' progress is reported.
        mSAFConnect.ExecuteSQL("DELETE FROM SAFLANGUAGE")
        If pParams.Exists("Callback") = True Then
            mCB = SAFServFunctions.ParamsValue(pParams, "CallBack")
            mCB.Notify(1, SAFNotify_Start, "Keeletabelite uuendamine...", 30)
        End If
        GenLanguageMapping()
        If Not mCB Is Nothing Then
            mCB.Notify(1, enuSAFNotifyComplete, "Keeletabelite uuendamine...", 30)
        End If
        UpdateLanguageMapping = True
    End Function

    ''' <summary>
    ''' Packs the text and both language values into a fresh parameter set under Text, From and To.
    ''' It sends "Translate" to the connection's Execute, not to this object's Execute, and returns
    ''' whatever that call gives back.
    ''' </summary>
    Function Translate(ByVal text As String, ByVal fromLang As SAFLanguageEnum, ByVal toLang As SAFLanguageEnum)
        Dim lParams As ISAFParams
        lParams = mSAFConnect.Parent.newISAFParams
        SAFServFunctions.ParamsValue(lParams, "Text") = text
        SAFServFunctions.ParamsValue(lParams, "From") = fromLang
        SAFServFunctions.ParamsValue(lParams, "To") = toLang
        Translate = mSAFConnect.Execute("Translate", lParams)
    End Function

    ''' <summary>
    ''' A missing params is replaced with a new set, and because it is ByRef the caller's variable
    ''' then refers to that set. pID is used only in that case and only when it is non-zero:
    ''' Execute("X", Nothing, 5) stores 5 under ID/1 before forwarding, while a caller-supplied
    ''' params ignores pID.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID <> 0 Then SAFServFunctions.ParamsValue(params, "ID", "1") = pID
        End If
        Select Case name
            ' Under Option Compare Text, "updatelanguagemapping" also matches this case.
            Case "UpdateLanguageMapping" : ISAFObject_Execute = UpdateLanguageMapping(params)
            Case Else : ISAFObject_Execute = mData.Execute(name, params)
        End Select
    End Function

    ''' <summary>
    ''' Clears and rebuilds mData's field list in a fixed order: ID, SYS_FLAGS, ENGLISH, ESTONIAN,
    ''' RUSSIAN, SAFINDEX, SYSTEM. It then sets the base query. The SAFConnect setter calls it once,
    ''' right after mData is created.
    ''' </summary>
    Private Sub InitFields()
        Dim fld As ISAFField
        With mData.Fields
            .Clear()
            fld = .newField()
            With fld
                .Name = "ID"
                .FType = SAFint
                ' ID is the only mandatory field and the only one with IndexPrimary. SAFOA_ClusterSettings
                ' names it as both the clustered and the primary key.
                .Attributes(SAFMandatory) = True
                .Attributes(SAFIndexed) = True
                .IndexType = IndexPrimary
            End With
            .Add(fld)
            fld = .newField()
            With fld
                .Name = "SYS_FLAGS"
                ' SYS_FLAGS is marked SAFIndexed but is given no IndexType and has no entry in
                ' SAFOA_ClusterSettings.
                .FType = SAFlong
                .Attributes(SAFIndexed) = True
            End With
            .Add(fld)
            fld = .newField()
            With fld
                .Name = "ENGLISH"
                ' Each of the five text columns is a required Unicode memo of size 127; they
                ' differ only in name and in whether IndexSecondary is set.
                .FType = SAFMemo
                .Size = 127
                .Attributes(SAFRequired) = True
                .Attributes(SAFUnicode) = True
                .IndexType = IndexSecondary
            End With
            .Add(fld)
            fld = .newField()
            With fld
                .Name = "ESTONIAN"
                .FType = SAFMemo
                .Size = 127
                .Attributes(SAFRequired) = True
                .Attributes(SAFUnicode) = True
                .IndexType = IndexSecondary
            End With
            .Add(fld)
            fld = .newField()
            With fld
                .Name = "RUSSIAN"
                .FType = SAFMemo
                .Size = 127
                .Attributes(SAFRequired) = True
                .Attributes(SAFUnicode) = True
                .IndexType = IndexSecondary
            End With
            .Add(fld)
            fld = .newField()
            With fld
                ' SAFINDEX has no IndexType and no entry in SAFOA_ClusterSettings. It is the only text
                ' column without an index.
                .Name = "SAFINDEX"
                .FType = SAFMemo
                .Size = 127
                .Attributes(SAFRequired) = True
                .Attributes(SAFUnicode) = True
            End With
            .Add(fld)
            fld = .newField()
            With fld
                .Name = "SYSTEM"
                .FType = SAFMemo
                .Size = 127
                .Attributes(SAFRequired) = True
                .Attributes(SAFUnicode) = True
                .IndexType = IndexSecondary
            End With
            .Add(fld)
            ' The query reads every column of SAFLANGUAGE, the same table UpdateLanguageMapping
            ' empties and regenerates.
            mData.Query = "SELECT * FROM SAFLANGUAGE"
        End With
    End Sub


    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            ISAFObject_SAFType = "SAFLanguage"
        End Get
    End Property

    ''' <summary>
    ''' This and the members that follow pass their arguments unchanged to mData and return its
    ''' result, so they only work once SAFConnect has been set.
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
        ISAFObject_Delete = mData.Delete()
    End Function

    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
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

    ''' <summary>
    ''' The defaults (memberQuery True, deep False, localQuery False) are applied here before being
    ''' passed on to mData.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)
    End Function

    Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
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

    Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property

    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            ' Any non-string object is assigned straight to mData, even when pIndex contains a
            ' dot; only plain values go through path handling.
            If IsReference(Value) And Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            ElseIf InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                Dim obj As ISAFObject
                Dim p As Integer
                ' The SAFOA_LetFieldByPath flag is switched on in mData before the lookup and is
                ' not switched back here.
                mData.Attributes(SAFOA_LetFieldByPath) = True
                p = InStr(1, pIndex, ".", CompareMethod.Binary)
                ' If the named field does not hold an ISAFObject, the conversion into obj fails.
                obj = mData.Field(Left(pIndex, p - 1))
                obj.Field(Mid(pIndex, p + 1)) = Value
            Else : mData.Field(pIndex) = Value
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

    ''' <summary>
    ''' Setting Query replaces the SELECT that InitFields put in place.
    ''' </summary>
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
            ISAFObject_BOF = mData.BOF()
        End Get
    End Property

    Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
        Get
            ISAFObject_EOF = mData.EOF()
        End Get
    End Property

    ''' <summary>
    ''' The result always equals mData.IsValid. On failure, mData's error text is copied into
    ''' mErrorDescription, which is what Attributes(SAFErrorDescription) returns. A later valid
    ''' result does not clear it, so the text from the last failure remains.
    ''' </summary>
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ISAFObject_IsValid = mData.IsValid
            If Not ISAFObject_IsValid Then
                mErrorDescription = mData.Attributes(SAFErrorDescription)
                ISAFObject_IsValid = False
            ElseIf mData.EOF Then
                ISAFObject_IsValid = True
            Else : ISAFObject_IsValid = ISAFObject_IsValid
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
            ' SAFOA_ClusterSettings builds a new parameter set on every read. Its index entries must
            ' match the fields given IndexSecondary in InitFields, and its ID entries must
            ' match the ID field.
            Select Case index
                Case SAFOA_ClusterSettings
                    Dim PKS As ISAFParams
                    PKS = mSAFConnect.Parent.newISAFParams
                    SAFServFunctions.ParamsValue(PKS, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(PKS, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(PKS, "I_SAFLanguage_ENGLISH", "Field_1") = "ENGLISH"
                    SAFServFunctions.ParamsValue(PKS, "I_SAFLanguage_ESTONIAN", "Field_1") = "ESTONIAN"
                    SAFServFunctions.ParamsValue(PKS, "I_SAFLanguage_RUSSIAN", "Field_1") = "RUSSIAN"
                    SAFServFunctions.ParamsValue(PKS, "I_SAFLanguage_SYSTEM", "Field_1") = "SYSTEM"
                    ISAFObject_Attributes = PKS
                ' mErrorDescription is written only by IsValid, so this returns the text of the
                ' most recent failed validity check.
                Case SAFErrorDescription
                    ISAFObject_Attributes = mErrorDescription
                ' SAFEdit and SAFAddNew are reported as False whatever state mData is in.
                Case SAFEdit : ISAFObject_Attributes = False
                Case SAFAddNew : ISAFObject_Attributes = False
                ' This is a fixed constant, not a count of the fields that InitFields defines.
                Case SAFFieldCount : ISAFObject_Attributes = 1006
                ' SAFFinished is always reported as True.
                Case SAFFinished : ISAFObject_Attributes = True
                Case Else : ISAFObject_Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            ' Both branches do the same thing, so every value is forwarded to mData. Setting a key
            ' such as SAFEdit therefore reaches mData, even though the getter above keeps
            ' answering its fixed value.
            If IsReference(Value) And Not TypeOf Value Is String Then
                mData.Attributes(index) = Value
            Else : mData.Attributes(index) = Value
            End If
        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            ISAFObject_Tag = mData.Tag()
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
            ' mData is created only on the first assignment. Later assignments change mSAFConnect
            ' but leave mData with the connection it was first given, and they do not rebuild the
            ' fields.
            mSAFConnect = Value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl()
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                ' InitFields runs only after mData is linked to this object and the connection,
                ' because it works through mData.Fields.
                InitFields()
            End If
        End Set
    End Property

    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set(ByVal Value As ISAFObject)
            ' The parent is kept only in this object; mData's Parent remains this object itself.
            mParent = Value
        End Set
    End Property

End Class
