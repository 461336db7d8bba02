' SAFScript is a COM business object for rows of the SAFSCRIPT table, and most of its work is
' passed to an inner engine object, mData. Assigning SAFConnect first creates that inner object,
' points its Parent back here and builds the field list and query in InitFields. Every other
' member reads mData, so SAFConnect must be set before anything else is called. Its own logic is
' small: IsValid requires a Code value, Update fills DXCode, stamps TS and clears one SYS_FLAGS
' bit before saving, and Attributes returns fixed answers for index layout, dependent objects and
' type flags. Option Compare Text makes the = and InStr comparisons below case-insensitive.
Option Compare Text

Imports Mellaria.SAF.ServFunctions.SAFServFunctions
Imports Mellaria.SAF.SAFTypeLibNET

''' <summary>
''' No class interface is generated, so COM clients reach the object through ISAFObject only; the
''' implementing members are Private for the same reason.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.ProgId("SAFScript_NET.SAFScript"), _
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
    System.Runtime.InteropServices.ComDefaultInterface(GetType(Mellaria.SAF.SAFTypeLibNET.ISAFObject))> _
Public Class SAFScript
    Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Connection assigned through SAFConnect; it supplies the inner object, new parameter sets,
    ''' translations and user options.
    ''' </summary>
    Private mSAFConnect As Mellaria.SAF.SAFTypeLibNET.ISAFConnect
    ''' <summary>
    ''' Inner engine object that almost every member forwards to; it stays Nothing until SAFConnect
    ''' is first assigned.
    ''' </summary>
    Private mData As Mellaria.SAF.SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Kept and returned only; the inner object's Parent is this instance, not this value.
    ''' </summary>
    Private mParent As Mellaria.SAF.SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Only IsValid writes this, and only when a check fails; Attributes(SAFErrorDescription)
    ''' returns it.
    ''' </summary>
    Private mErrorDescription As String = ""

#Region "ISAFObject implementation"

    ''' <summary>
    ''' Fails when the engine's checks fail or when the current row has no Code; with no current row
    ''' it passes.
    ''' </summary>
    Private ReadOnly Property IsValid() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.IsValid
        Get
            ' The engine's own checks run first, and its message is copied here so callers can
            ' read it through SAFErrorDescription on this object.
            If Not mData.IsValid Then
                mErrorDescription = CStr(mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
                Return False
            End If
            ' At EOF there is no current row, so no field check is possible and the object counts
            ' as valid.
            If mData.EOF Then Return True
            ' IsDBNull is tested first because CStr on a DBNull value throws; OrElse stops before
            ' CStr is reached. A Code made only of spaces is not "" and so still passes.
            If IsDBNull(mData.Field("Code")) OrElse CStr(mData.Field("Code")) = "" Then
                ' The two translated texts are joined with no separator, for example the
                ' translation of "Code" followed by the translation of "Err_MustHaveAValue".
                mErrorDescription = mSAFConnect.Parent.Translate("Code") + mSAFConnect.Parent.Translate("Err_MustHaveAValue")
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A pID is used only when the caller passes no parameter set; a set that is passed in is
    ''' forwarded as it is.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = Nothing, _
                             Optional ByVal pID As Integer = 0) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Execute
        If params Is Nothing Then
            ' params is ByRef, so a caller that passed Nothing gets the new set back.
            params = mSAFConnect.Parent.newISAFParams
            ' With pID = 0 the new set stays empty; any other value is written through ParamsValue
            ' under "ID" and "1".
            If pID <> 0 Then ParamsValue(params, "ID", "1") = pID
        End If

        ' The third argument is always 0, so pID reaches the inner object only through params.
        Return mData.Execute(name, params, 0)
    End Function

    ''' <summary>
    ''' Rebuilds the inner field list from empty on each call and ends by setting the query. Only
    ''' the SAFConnect setter calls it, once, when the inner object is created.
    ''' </summary>
    Private Sub InitFields()
        With mData.Fields
            .Clear()

            Dim Field As Mellaria.SAF.SAFTypeLibNET.ISAFField

            'ID
            Field = .newField
            With Field
                .Name = "ID"
                .FType = SAFDataType.adtLong
                ' The engine fills this value itself, so new rows need no ID from the caller.
                .Attributes(ISAFFieldAttributeEnum.saafAutoNumeric) = True
                .Attributes(ISAFFieldAttributeEnum.saafCaption) = True
                ' ID is both the primary and the clustered key; see SAFOA_ClusterSettings in
                ' Attributes.
                .IndexType = IndexTypeEnum.IndexPrimary
            End With
            .Add(Field)

            'SYS_FLAGS
            Field = .newField
            With Field
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.adtInteger
                .Attributes(ISAFFieldAttributeEnum.saafCaption) = True
            End With
            .Add(Field)

            'TYPE
            Field = .newField
            With Field
                .Name = "TYPE"
                .FType = SAFDataType.adtLong
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'TS
            Field = .newField
            With Field
                .Name = "TS"
                .FType = SAFDataType.adtDateTime
                .Attributes(ISAFFieldAttributeEnum.saafCaption) = True
            End With
            .Add(Field)

            'SCRIPT
            Field = .newField
            With Field
                .Name = "SCRIPT"
                .FType = SAFDataType.adtString
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'SAFTYPE
            Field = .newField
            With Field
                .Name = "SAFTYPE"
                .FType = SAFDataType.adtStringFixed
                ' The fixed-length text fields below all use size 127 and are mandatory and
                ' protected.
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saafMandatory) = True
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'SAFINDEX
            Field = .newField
            With Field
                .Name = "SAFINDEX"
                .FType = SAFDataType.adtStringFixed
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saafMandatory) = True
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'PARAMS
            Field = .newField
            With Field
                .Name = "PARAMS"
                .FType = SAFDataType.adtStringFixed
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saafMandatory) = True
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'NAME
            Field = .newField
            With Field
                .Name = "NAME"
                .FType = SAFDataType.adtStringFixed
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saafMandatory) = True
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'MESSAGE
            Field = .newField
            With Field
                .Name = "MESSAGE"
                .FType = SAFDataType.adtStringFixed
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saafMandatory) = True
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'FUNCNAME
            Field = .newField
            With Field
                .Name = "FUNCNAME"
                .FType = SAFDataType.adtStringFixed
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saafMandatory) = True
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'FLAGS
            Field = .newField
            With Field
                .Name = "FLAGS"
                .FType = SAFDataType.adtLong
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
            End With
            .Add(Field)

            'DXCODE
            Field = .newField
            With Field
                .Name = "DXCODE"
                .FType = SAFDataType.adtStringFixed
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saafMandatory) = True
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
                ' Unique, matching the U_SAFScript_DXCODE entry that Attributes returns for
                ' SAFOA_ClusterSettings.
                .IndexType = IndexTypeEnum.IndexUnique
            End With
            .Add(Field)

            'CODE
            Field = .newField
            With Field
                .Name = "CODE"
                .FType = SAFDataType.adtStringFixed
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.saafMandatory) = True
                .Attributes(ISAFFieldAttributeEnum.saafProtected) = True
                ' Unique, matching the U_SAFScript_CODE entry in SAFOA_ClusterSettings; IsValid
                ' also requires a value here.
                .IndexType = IndexTypeEnum.IndexUnique
            End With
            .Add(Field)
            ' Set after the fields are defined, so the query reads every column of SAFSCRIPT into
            ' them.
            mData.Query = "SELECT * FROM SAFSCRIPT"
        End With
    End Sub

    Private ReadOnly Property SAFType() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.SAFType
        Get
            Return "SAFScript"
        End Get
    End Property

    Private Function Init() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Init
        Return mData.Init
    End Function

    ''' <summary>
    ''' No default values are set here; the new row gets only what the inner object supplies.
    ''' </summary>
    Private Function AddNew() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.AddNew
        Dim result As Boolean = mData.AddNew
        Return result
    End Function

    ''' <summary>
    ''' Adjusts DXCode, TS and SYS_FLAGS on the current row, then saves through the inner object so
    ''' these writes go into the same save.
    ''' </summary>
    Private Function Update() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Update
        ' An empty or null DXCode is always generated by GetDXCode, whatever the user option says,
        ' because ElseIf is then skipped.
        If IsDBNull(mData.Field("DXCode")) OrElse CStr(mData.Field("DXCode")) = "" Then
            mData.Field("DXCode") = GetDXCode(mData, "")
        ElseIf CBool(mSAFConnect.GetUserOption(0, "GDocument", "UpdateRegisterXML", 0, False)) Then
            mData.Field("DXCode") = mData.Field("Code")
        End If
        ' Stamped with local time on every save, whether or not other fields changed.
        mData.Field("TS") = Now()
        ' x And (x Xor &H100) clears bit &H100 and keeps every other bit: &H105 gives &H105 And
        ' &H005 = &H005, and &H005 stays &H005. SYS_FLAGS must hold a value that CInt can convert.
        mData.let_Field("SYS_FLAGS", CInt(mData.Field("SYS_FLAGS")) And (CInt(mData.Field("SYS_FLAGS")) Xor &H100))
        Return mData.Update
    End Function

    ''' <summary>
    ''' Editing, navigation, query and tag members from here on forward to the inner object
    ''' unchanged.
    ''' </summary>
    Private Function CancelUpdate() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.CancelUpdate
        Return mData.CancelUpdate
    End Function

    Private Function Delete() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Delete
        Return mData.Delete
    End Function

    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Move
        Return mData.Move(off, start)
    End Function

    Private Function FirstRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.FirstRec
        Return mData.FirstRec
    End Function

    Private Function LastRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LastRec
        Return mData.LastRec
    End Function

    Private Function PrevRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.PrevRec
        Return mData.PrevRec
    End Function

    Private Function NextRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.NextRec
        Return mData.NextRec
    End Function

    Private ReadOnly Property Count() As Integer Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Count
        Get
            Return mData.Count
        End Get
    End Property

    ''' <summary>
    ''' All three options pass through as given; nothing on this object is refreshed.
    ''' </summary>
    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    Private Function ChangeStructure(ByVal newFields As Mellaria.SAF.SAFTypeLibNET.ISAFFields) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As Mellaria.SAF.SAFTypeLibNET.ISAFProperty Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LinkProperty
        Get
            Return mData.LinkProperty
        End Get
    End Property

    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.GetRows
        Return mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property Fields() As Mellaria.SAF.SAFTypeLibNET.ISAFFields Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Implements ISAFObject.Field. Reads are forwarded directly; writes choose between reference
    ''' assignment, a path write and a plain value write.
    ''' </summary>
    Private Property Item(ByVal pIndex As String) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Field
        Get
            Return mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' Objects other than strings are assigned by reference; strings and other values go
            ' through let_Field or the path branch.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Field(pIndex) = value
            Else
                ' A dotted name is split at its first dot. For "A.B.C", ipos is 2, the object
                ' field "A" is read from the inner object, and "B.C" is written on it, which may
                ' split again there.
                If InStr(1, pIndex, ".") > 0 Then
                    ' Writing by path is switched on before the member's field is written.
                    mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                    Dim ipos As Integer = InStr(1, pIndex, ".")
                    Dim sobj As ISAFObject = mData.Field(Left(pIndex, ipos - 1))
                    sobj.Field(Mid(pIndex, ipos + 1)) = value
                Else
                    mData.let_Field(pIndex, value)
                End If
            End If
        End Set
    End Property

    Private Property Order() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Order
        Get
            Return mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property

    Private Property Filter() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Filter
        Get
            Return mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property

    Private Property Query() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Query
        Get
            Return mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property

    Private ReadOnly Property BOF() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.BOF
        Get
            Return mData.BOF
        End Get
    End Property

    Private ReadOnly Property EOF() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.EOF
        Get
            Return mData.EOF
        End Get
    End Property

    Private Property Bookmark() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Bookmark
        Get
            Return mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property

    Private Property Attributes(ByVal index As Mellaria.SAF.SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Attributes
        Get
            ' The cases below answer from this class and never reach the inner object; every other
            ' index is forwarded.
            Select Case index
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    ' Describes the indexes: ID is both clustered and primary key, and DXCODE and
                    ' CODE each get a unique index, matching the IndexType values in InitFields.
                    Dim params As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = mSAFConnect.Parent.newISAFParams
                    ParamsValue(params, "Clustered") = "ID"
                    ParamsValue(params, "Primary") = "ID"
                    ParamsValue(params, "U_SAFScript_DXCODE", "Unique") = True
                    ParamsValue(params, "U_SAFScript_DXCODE", "Field_1") = "DXCODE"
                    ParamsValue(params, "U_SAFScript_CODE", "Unique") = True
                    ParamsValue(params, "U_SAFScript_CODE", "Field_1") = "CODE"
                    Return params
                Case ISAFObjectAttributeEnum.SAFOA_DependentObjects
                    ' IDs(0, 2) gives one row of three cells: the object type "GRReport", the
                    ' field "IDSAFSCRIPT" and True.
                    Dim IDs(0, 2) As Object
                    IDs(0, 0) = "GRReport" : IDs(0, 1) = "IDSAFSCRIPT"
                    IDs(0, 2) = True
                    Return IDs
                ' Returns the message stored by IsValid, not the inner object's own text.
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    Return mErrorDescription
                Case ISAFObjectAttributeEnum.saavIsNull
                    Return False
                Case ISAFObjectAttributeEnum.saavDeleted
                    Return False
                Case ISAFObjectAttributeEnum.saavTypeID
                    Return 3045
                Case ISAFObjectAttributeEnum.saavTraverseMemberLink
                    Return True
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' Every set goes to the inner object, even for indexes the getter answers itself, so
            ' setting SAFErrorDescription here does not change what the getter returns.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
            End If
        End Set
    End Property

    Private Property Tag() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' The first assignment also creates and prepares the inner object; later assignments replace
    ''' only mSAFConnect.
    ''' </summary>
    Private Property SAFConnect() As Mellaria.SAF.SAFTypeLibNET.ISAFConnect Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get
        Set(ByVal value As Mellaria.SAF.SAFTypeLibNET.ISAFConnect)
            mSAFConnect = value
            ' Later assignments skip this block, so the inner object keeps the connection it was
            ' given first and InitFields runs only once.
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' Parent and SAFConnect are set on the inner object before InitFields uses its
                ' Fields collection.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned only; it is not passed to the inner object.
    ''' </summary>
    Private Property Parent() As Mellaria.SAF.SAFTypeLibNET.ISAFObject Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal value As Mellaria.SAF.SAFTypeLibNET.ISAFObject)
            mParent = value
        End Set
    End Property
#End Region
End Class
