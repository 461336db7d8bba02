' Exposes a COM-visible user record object that implements ISAFObject by wrapping an inner
' ISAFObject taken from the connection and forwarding almost every call to it. Setting SAFConnect
' creates that inner object once, makes this wrapper its parent and builds the field list in
' InitFields. That list holds the scalar columns of the SAFUSER table plus object fields that
' reach other records through ID columns. Navigation, editing, filtering and querying pass
' straight through. Attributes answers a few keys itself: cluster settings, the dependent-object
' list and fixed flags. The Item setter splits dotted field paths. SAFConnect must be assigned
' before any other member is used, because the inner object and the parameter factory both come
' from it.
Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' No class interface is generated, so COM clients see only ISAFObject as the default interface.
''' The ProgId lets them create the object by name with late binding.
''' </summary>
<ComVisible(True)> _
<ProgId("SAFUser_NET.SAFUser")> _
<ComDefaultInterface(GetType(ISAFObject))> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class SAFUser
    Implements ISAFObject

    'Write all vars to declare data here
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object that holds the records and does the actual work. It stays Nothing until
    ''' SAFConnect is first set, so every forwarding member throws before then.
    ''' </summary>
    Private mData As ISAFObject

    ''' <summary>
    ''' Owner of this wrapper, as set through Parent. It is separate from mData.Parent, which the
    ''' SAFConnect setter points back at this instance.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Returned for the SAFErrorDescription attribute. It starts as an empty string rather than
    ''' Nothing.
    ''' </summary>
    Private mErrorDescription As String = ""

    ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ' Reports valid unconditionally, without asking the inner object.
            IsValid = True
        End Get
    End Property

    ''' <summary>
    ''' With no params given, a fresh set is created from the connection's parent, and a nonzero pID
    ''' is stored in it under ID (with the further argument "1"). Because params is ByRef, the
    ''' caller gets that new set back. If params is supplied, pID is ignored entirely. Example:
    ''' Execute("X", , 42) creates params holding 42 under ID and forwards X with them.
    ''' </summary>
    Public Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        'Write all methods to declare the object methods here
        If params Is Nothing Then
            ' Needs both mSAFConnect and its Parent to be set, so Execute without params fails
            ' before the connection is assigned.
            params = mSAFConnect.Parent.newISAFParams()
            If pID <> 0 Then
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If
        Dim mname As String = name
        ' The inner call always gets 0 as its own pID, since any ID has already been folded into
        ' params above.
        Execute = mData.Execute(name, params, 0)
    End Function

    ''' <summary>
    ''' Rebuilds the whole field list and then sets the base query. It runs once, from the
    ''' SAFConnect setter, right after the inner object is created and linked to this wrapper.
    ''' </summary>
    Private Sub InitFields()
        ' Clear comes first, so the list holds only the fields added below. Each field follows one
        ' pattern: newField creates it, the With block sets name, type, size and attribute flags,
        ' and Add appends it. The order of the Add calls is therefore the order of the fields.
        With mData.Fields
            'Write all Data fields here
            .Clear()

            ' Reused for every field. Each newField call points it at a new field before the next
            ' block sets anything, so a block never touches a field already added.
            Dim mField As ISAFField

            ' ID is the only field marked REQUIRED, and it is the column the inward object links
            ' below match against.
            mField = .newField
            With mField
                .Name = "ID"
                .ftype = SAFDataType.SAFDATATYPE_LONG
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_REQUIRED) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTEMPTY) = True
                ' ID is the primary key, as the Clustered and Primary entries of the cluster
                ' settings say.
                .IndexType = IndexTypeEnum.IndexPrimary
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SYS_FLAGS"
                .ftype = SAFDataType.SAFDATATYPE_BYTE
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTEMPTY) = True
            End With
            .Add(mField)

            ' USERINF, SAFINDEX, NAME and MODE1 are the string columns, and all of them are sized
            ' 127.
            mField = .newField
            With mField
                .Name = "USERINF"
                .ftype = SAFDataType.SAFDATATYPE_STRING
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_COPYEMPTY) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTSTR) = True
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFINDEX"
                .ftype = SAFDataType.SAFDATATYPE_STRING
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_COPYEMPTY) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTEMPTY) = True
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "NAME"
                .ftype = SAFDataType.SAFDATATYPE_STRING
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_COPYEMPTY) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTSTR) = True
            End With
            .Add(mField)

            mField = .newField
            With mField
                ' MODE1 is the only field carrying the MDELETED attribute.
                .Name = "MODE1"
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_MDELETED) = True
                .ftype = SAFDataType.SAFDATATYPE_STRING
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_COPYEMPTY) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTEMPTY) = True
            End With
            .Add(mField)

            ' ISWEBUSER, ISQVUSER and ISGROUP are boolean flags marked NOTSTR; none of them
            ' carries NOTEMPTY.
            mField = .newField
            With mField
                .Name = "ISWEBUSER"
                .ftype = SAFDataType.SAFDATATYPE_BOOLEAN
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTSTR) = True
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "ISQVUSER"
                .ftype = SAFDataType.SAFDATATYPE_BOOLEAN
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTSTR) = True
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "ISGROUP"
                .ftype = SAFDataType.SAFDATATYPE_BOOLEAN
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTSTR) = True
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "GRANTED"
                .ftype = SAFDataType.SAFDATATYPE_LONG
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTSTR) = True
            End With
            .Add(mField)

            ' IDGRBANKACCOUNT, IDEREMPLOYEE and IDPARTNER hold the values that the GRBANKACCOUNT,
            ' EREMPLOYEE and PARTNER object fields name in their LinkProperty Value. They are the
            ' only fields marked NOTCOPY.
            mField = .newField
            With mField
                .Name = "IDGRBANKACCOUNT"
                .ftype = SAFDataType.SAFDATATYPE_LONG
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTEMPTY) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTCOPY) = True
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "IDEREMPLOYEE"
                .ftype = SAFDataType.SAFDATATYPE_LONG
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTEMPTY) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTCOPY) = True
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "IDPARTNER"
                .ftype = SAFDataType.SAFDATATYPE_LONG
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTEMPTY) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFIELD_NOTCOPY) = True
                ' IDPARTNER is the only field flagged as a unique index. It matches
                ' I_SAFUser_IDPARTNER in the cluster settings.
                .IndexType = IndexTypeEnum.IndexUnique
            End With
            .Add(mField)

            ' First object field. LinkObject names the target, LinkQuery has a <?> slot, and
            ' LinkProperty pairs the target's field (Name) with this record's field (Value). This
            ' link points outward: the target's ID is paired with this record's IDGRBANKACCOUNT.
            ' For example, IDGRBANKACCOUNT = 7 pairs with the GRBANKACCOUNT row whose ID is 7.
            mField = .newField
            With mField
                .Name = "GRBANKACCOUNT"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "GRBANKACCOUNT"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDOUT_DELETED
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDGRBANKACCOUNT"
                End With
            End With
            .Add(mField)

            ' Inward link, the reverse direction: the GDOCUMENT field pairs the target's IDSAFUSER
            ' with this record's ID. Every inward link here uses a LINK_FINDIN attribute. The
            ' three outward ID=<?> links use LINK_FINDOUT_DELETED.
            mField = .newField
            With mField
                .Name = "GDOCUMENT"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "GDOCUMENT"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_EQUAL
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "EREMPLOYEE"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "EREMPLOYEE"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDOUT_DELETED
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDEREMPLOYEE"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFACTIONLOG"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFACTIONLOG"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_EQUAL
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFLOG"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFLOG"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_EQUAL
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)


            ' From SAFNOTE through SAFMOPTION, the inward links use LINK_FINDIN_COPY instead of
            ' LINK_FINDIN_EQUAL. Their query shape is the same.
            mField = .newField
            With mField
                .Name = "SAFNOTE"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFNOTE"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_COPY
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFURIGHTS"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFURIGHTS"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_COPY
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFUDEFAULT"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFUDEFAULT"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_COPY
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFUTREES"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFUTREES"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_COPY
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFOPTION"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFOPTION"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_COPY
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFUSEROPTION"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFUSEROPTION"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_COPY
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "SAFMOPTION"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFMOPTION"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_COPY
                .LinkQuery = "IDSAFUSER=<?>"
                With .LinkProperty
                    .Name = "IDSAFUSER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)


            ' The field is named PARTNER, but its target object is GRCOMPANY, keyed by IDPARTNER.
            ' Dotted paths in the Item setter use the field name PARTNER, not GRCOMPANY.
            mField = .newField
            With mField
                .Name = "PARTNER"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "GRCOMPANY"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDOUT_DELETED
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDPARTNER"
                End With
            End With
            .Add(mField)

            ' GROUPMEMBERS and GROUPS both target SAFUGROUP from opposite sides. Here this
            ' record's ID is paired with IDGROUP. GROUPS below pairs it with IDGROUPMEMBER and
            ' uses LINK_FINDIN_EQUAL instead of COPY.
            mField = .newField
            With mField
                .Name = "GROUPMEMBERS"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFUGROUP"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_COPY
                .LinkQuery = "IDGROUP=<?>"
                With .LinkProperty
                    .Name = "IDGROUP"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

            mField = .newField
            With mField
                .Name = "GROUPS"
                .ftype = SAFDataType.SAFDATATYPE_OBJECT
                .LinkObject = "SAFUGROUP"
                .LinkAttributes = LinkAttributeEnum.LINK_FINDIN_EQUAL
                .LinkQuery = "IDGROUPMEMBER=<?>"
                With .LinkProperty
                    .Name = "IDGROUPMEMBER"
                    .Value = "ID"
                End With
            End With
            .Add(mField)

        End With
        ' Set after the fields. The Query property writes the same inner value, so assigning it
        ' later replaces this SELECT.
        mData.Query = "SELECT * FROM SAFUSER"
    End Sub

    ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
        Get
            ' Fixed type name for this object; it does not come from the ProgId or the inner
            ' object.
            SAFType = "SAFUser"
        End Get
    End Property

    ''' <summary>
    ''' Init and the members through GetRows add no logic of their own. Each returns exactly what
    ''' the inner object returns, so cursor position, edit state and failures all live in mData.
    ''' </summary>
    Function Init() As Boolean Implements ISAFObject.Init
        Init = mData.Init()
    End Function

    Function AddNew() As Boolean Implements ISAFObject.AddNew
        AddNew = mData.AddNew()
    End Function

    Function Update() As Boolean Implements ISAFObject.Update
        Update = mData.Update()
    End Function

    Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        CancelUpdate = mData.CancelUpdate()
    End Function

    Function Delete() As Boolean Implements ISAFObject.Delete
        Delete = mData.Delete()
    End Function

    ''' <summary>
    ''' The offset and start pass through unchanged, including a start of Nothing.
    ''' </summary>
    Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Move = mData.Move(off, start)
    End Function

    Function FirstRec() As Boolean Implements ISAFObject.FirstRec
        FirstRec = mData.FirstRec()
    End Function

    Function LastRec() As Boolean Implements ISAFObject.LastRec
        LastRec = mData.LastRec()
    End Function

    Function PrevRec() As Boolean Implements ISAFObject.PrevRec
        PrevRec = mData.PrevRec()
    End Function

    Function NextRec() As Boolean Implements ISAFObject.NextRec
        NextRec = mData.NextRec()
    End Function

    ReadOnly Property Count() As Integer Implements ISAFObject.Count
        Get
            Count = mData.Count
        End Get
    End Property

    ''' <summary>
    ''' When a caller omits arguments, the defaults declared here are filled in before forwarding,
    ''' so they apply rather than any inner defaults. The same holds for Find's SAFFindFirst and
    ''' GetRows' rows = -1.
    ''' </summary>
    Function Requery(Optional ByVal memberQuery As Boolean = True, _
        Optional ByVal deep As Boolean = False, _
        Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        Find = mData.Find(vFind, direction)
    End Function

    Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    ReadOnly Property LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            LinkProperty = mData.LinkProperty
        End Get
    End Property

    Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fieldList As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        GetRows = mData.GetRows(rows, start, fieldList, includeBookmarks)
    End Function

    ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Fields = mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Exposed to COM as Field through the interface. Reads go straight to the inner object,
    ''' whether or not the name contains a dot.
    ''' </summary>
    Property Item(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Item = mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' Object values other than strings use the reference-assignment path of the inner
            ' Field property. Strings are references in .NET but must be handed over as plain
            ' values, so they join numbers and dates in the let branch. A dotted name with an
            ' object value is not split.
            If IsReference(value) AndAlso _
               TypeOf value Is String = False Then
                mData.Field(pIndex) = value
            Else
                ' A dot in the name marks a path into one of the object fields defined in
                ' InitFields.
                If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                    ' The path attribute is switched on before the linked object is
                    ' reached. Nothing here switches it off afterwards.
                    mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                    ' Only the first dot splits the path. Example: "PARTNER.NAME" gives i = 8;
                    ' Left takes "PARTNER" and Mid from 9 takes "NAME". With "A.B.C", the rest
                    ' "B.C" is handed whole to the linked object's own Field setter.
                    Dim i As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                    Dim obj As ISAFObject
                    ' The prefix must name an object field such as PARTNER or GROUPS, since the
                    ' result is used as an ISAFObject.
                    obj = mData.Field(Left(pIndex, i - 1))
                    obj.Field(Mid(pIndex, i + 1)) = value
                Else
                    ' A plain field name with a value goes through the explicit let accessor,
                    ' matching the value-versus-reference split above.
                    mData.let_Field(pIndex, value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Order, Filter, Query, BOF, EOF, Bookmark and Tag keep no copy in this wrapper; each get and
    ''' set goes to the inner object.
    ''' </summary>
    Property Order() As String Implements ISAFObject.Order
        Get
            Order = mData.Order
        End Get
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property

    Property Filter() As String Implements ISAFObject.Filter
        Get
            Filter = mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning here replaces the SELECT * FROM SAFUSER stored by InitFields, since both write
    ''' mData.Query.
    ''' </summary>
    Property Query() As String Implements ISAFObject.Query
        Get
            Query = mData.Query
        End Get
        Set(ByVal value As String)
            mData.Query = value
        End Set
    End Property

    ReadOnly Property BOF() As Boolean Implements ISAFObject.BOF
        Get
            BOF = mData.BOF
        End Get
    End Property

    ReadOnly Property EOF() As Boolean Implements ISAFObject.EOF
        Get
            EOF = mData.EOF
        End Get
    End Property

    Property Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Bookmark = mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property

    ''' <summary>
    ''' Answers a few keys from this class and forwards every other key to the inner object. The
    ''' setter never intercepts, so a value written for an intercepted key is stored in mData but
    ''' never returned by this getter.
    ''' </summary>
    Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index

                ' A new params set is built on each read, which again needs mSAFConnect. It
                ' declares ID as clustered and primary key, plus an index I_SAFUser_IDPARTNER
                ' whose Field_1 is IDPARTNER. These are the same keys InitFields marks through
                ' IndexType.
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    'Write all link queries here
                    Dim mRet As ISAFParams = mSAFConnect.Parent.newISAFParams()
                    SAFServFunctions.ParamsValue(mRet, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(mRet, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(mRet, "I_SAFUser_IDPARTNER", "Field_1") = "IDPARTNER"
                    Attributes = mRet
                ' Returns a two-dimensional array with one row per dependent object: its name, its
                ' column that refers to this record, and a boolean flag. SAFNote appears twice,
                ' with IDSAFUSER and IDCREATOR. SAFUGroup appears twice, with IDGROUP and
                ' IDGROUPMEMBER. The object name alone therefore does not identify a row.
                Case ISAFObjectAttributeEnum.SAFOA_DependentObjects
                    'Write all structures that must be cleared after deleting some
                    'record from this file
                    Dim mRet(,) As Object = {{"CPMovement", "IDSAFUSER", False}, _
                                             {"CPReport", "IDSAFUSER", False}, _
                                             {"CPSummary", "IDSAFUSER", False}, _
                                             {"GDocument", "IDSAFUSER", True}, _
                                             {"BTBooking", "IDSAFUSER", False}, _
                                             {"BTBookingRow", "IDSAFUSER", False}, _
                                             {"BPBookingRow", "IDSAFUSER", False}, _
                                             {"BPBooking", "IDSAFUSER", False}, _
                                             {"BPBudgetRow", "IDSAFUSER", False}, _
                                             {"BPBudget", "IDSAFUSER", False}, _
                                             {"BPStatement", "IDSAFUSER", False}, _
                                             {"BPStatmAmount", "IDSAFUSER", False}, _
                                             {"BPStatementRow", "IDSAFUSER", False}, _
                                             {"BPBalanceRow", "IDSAFUSER", False}, _
                                             {"BPBalance", "IDSAFUSER", False}, _
                                             {"BPDaybook", "IDSAFUSER", False}, _
                                             {"BPDaybookRow", "IDSAFUSER", False}, _
                                             {"BPFlow", "IDSAFUSER", False}, _
                                             {"BPFlowRow", "IDSAFUSER", False}, _
                                             {"BPGLedger", "IDSAFUSER", False}, _
                                             {"BPGLedgerRow", "IDSAFUSER", False}, _
                                             {"FPReport", "IDSAFUSER", False}, _
                                             {"FPReportRow", "IDSAFUSER", False}, _
                                             {"MOFillOrder", "IDSAFUSER", True}, _
                                             {"MPReport", "IDSAFUSER", False}, _
                                             {"VPBalanceDebt", "IDSAFUSER", False}, _
                                             {"VPBalanceDoc", "IDSAFUSER", False}, _
                                             {"VPBalanceVoucher", "IDSAFUSER", False}, _
                                             {"VPIBalance", "IDSAFUSER", False}, _
                                             {"VPInvoicesMadeOut", "IDSAFUSER", False}, _
                                             {"VPPassbook", "IDSAFUSER", False}, _
                                             {"VPPassbookRow", "IDSAFUSER", False}, _
                                             {"VPPassbookAmount", "IDSAFUSER", False}, _
                                             {"VPFlow", "IDSAFUSER", False}, _
                                             {"VPSettlVoucher", "IDSAFUSER", False}, _
                                             {"VPSettlements", "IDSAFUSER", False}, _
                                             {"VPSettlDoc", "IDSAFUSER", False}, _
                                             {"VPTelebank", "IDSAFUSER", False}, _
                                             {"EPPerson", "IDSAFUSER", False}, _
                                             {"EPPersonRow", "IDSAFUSER", False}, _
                                             {"EPPersonVacation", "IDSAFUSER", False}, _
                                             {"EPPersonVYear", "IDSAFUSER", False}, _
                                             {"DOPosition", "IDSAFUSER", True}, _
                                             {"DPPositionReport", "IDSAFUSER", False}, _
                                             {"PPSupply", "IDSAFUSER", False}, _
                                             {"PPOrder", "IDSAFUSER", False}, _
                                             {"SPABC", "IDSAFUSER", False}, _
                                             {"SPTurnover", "IDSAFUSER", False}, _
                                             {"SPOrder", "IDSAFUSER", False}, _
                                             {"SPShipment", "IDSAFUSER", False}, _
                                             {"SPShipmentRow", "IDSAFUSER", False}, _
                                             {"GDContract", "IDSAFUSER", True}, _
                                             {"GPCReport", "IDSAFUSER", False}, _
                                             {"DPIntrastat", "IDSAFUSER", False}, _
                                             {"DPABC", "IDSAFUSER", False}, _
                                             {"DPAMovement", "IDSAFUSER", False}, _
                                             {"DPAMovementRow", "IDSAFUSER", False}, _
                                             {"DPAMovementAmount", "IDSAFUSER", False}, _
                                             {"DPInventoryB", "IDSAFUSER", False}, _
                                             {"DPInventoryBRow", "IDSAFUSER", False}, _
                                             {"DPRevaluation", "IDSAFUSER", False}, _
                                             {"DPRevaluationRow", "IDSAFUSER", False}, _
                                             {"DPSRPrediction", "IDSAFUSER", False}, _
                                             {"DPSRPredictionRow", "IDSAFUSER", False}, _
                                             {"DPSupply", "IDSAFUSER", False}, _
                                             {"DPTurnover", "IDSAFUSER", False}, _
                                             {"SAFActionLog", "IDSAFUSER", True}, _
                                             {"SAFLog", "IDSAFUSER", True}, _
                                             {"SAFLocks", "IDSAFUSER", True}, _
                                             {"SAFNote", "IDSAFUSER", False}, _
                                             {"SAFNoteRow", "IDSAFUSER", False}, _
                                             {"SAFNote", "IDCREATOR", False}, _
                                             {"SAFURights", "IDSAFUSER", False}, _
                                             {"SAFUDefault", "IDSAFUSER", False}, _
                                             {"SAFUTrees", "IDSAFUSER", False}, _
                                             {"SAFOption", "IDSAFUSER", False}, _
                                             {"SAFUserOption", "IDSAFUSER", False}, _
                                             {"SAFMOption", "IDSAFUSER", False}, _
                                             {"SAFUGroup", "IDGROUP", False}, _
                                             {"SAFUGroup", "IDGROUPMEMBER", True}, _
                                             {"WQReport", "IDSAFUSER", False}, _
                                             {"WQReportRow", "IDSAFUSER", False}, _
                                             {"WPStatement", "IDSAFUSER", False}, _
                                             {"WPStatmAmount", "IDSAFUSER", False}, _
                                             {"WPStatementRow", "IDSAFUSER", False}, _
                                             {"WPINF14", "IDSAFUSER", False}, _
                                             {"WPPayout", "IDSAFUSER", False}, _
                                             {"WPPersonRows", "IDSAFUSER", False}, _
                                             {"WPPayrollTax", "IDSAFUSER", False}, _
                                             {"WPPayrollTaxRow", "IDSAFUSER", False}, _
                                             {"WPTaxReturn", "IDSAFUSER", False}, _
                                             {"WPTSM", "IDSAFUSER", False}, _
                                             {"WPTimeSheet", "IDSAFUSER", False}, _
                                             {"WPVacation", "IDSAFUSER", False}, _
                                             {"WPVacationRow", "IDSAFUSER", False}, _
                                             {"WPVacationAmount", "IDSAFUSER", False}, _
                                             {"WPVacationMonth", "IDSAFUSER", False}, _
                                             {"WPReport", "IDSAFUSER", False}, _
                                             {"WPReportRow", "IDSAFUSER", False}, _
                                             {"WPPersonalAccount", "IDSAFUSER", False}, _
                                             {"WRScheduleDoc", "IDSAFUSER", True}, _
                                             {"EPEmplExp", "IDSAFUSER", False}, _
                                             {"WPTSD_15", "IDSAFUSER", False}, _
                                             {"VPIMadeOutDoc", "IDSAFUSER", False}, _
                                             {"VPIMadeOutVoucher", "IDSAFUSER", False}}

                    ' The array literal is rebuilt on each read, so changing a returned array does
                    ' not affect later reads.
                    Attributes = mRet
                ' Comes from this wrapper's own field, not from the inner object.
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    Attributes = mErrorDescription
                ' SAFOBJECT_CLASS through SAFOBJECT_CHANGELINKOBJECT return constants fixed for
                ' this class, whatever the inner object holds. The DELETEFILTER number is passed
                ' on as written.
                Case ISAFObjectAttributeEnum.SAFOBJECT_CLASS
                    Attributes = False
                Case ISAFObjectAttributeEnum.SAFOBJECT_DELETEDDATA
                    Attributes = True
                Case ISAFObjectAttributeEnum.SAFOBJECT_DELETEFILTER
                    Attributes = 49
                Case ISAFObjectAttributeEnum.SAFOBJECT_CHANGELINKOBJECT
                    Attributes = True
                ' Any other key, including every key the setter writes, is read from the inner
                ' object.
                Case Else
                    Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' Uses the same split as the Item setter: non-string object values go through the
            ' property, everything else through let_Attributes. Both store on the inner object, so
            ' nothing is kept in this wrapper.
            If IsReference(value) AndAlso _
               TypeOf value Is String = False Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
            End If
        End Set
    End Property

    Property Tag() As Object Implements ISAFObject.Tag
        Get
            Tag = mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Must be the first member assigned, because mData is created here.
    ''' </summary>
    Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            SAFConnect = mSAFConnect
        End Get
        Set(ByVal value As ISAFConnect)
            ' Each assignment replaces the stored connection. Later assignments are not passed to
            ' the inner object, which keeps the connection it got first.
            mSAFConnect = value

            ' The Nothing check makes creation happen only once, so setting the connection again
            ' does not rebuild the fields or replace the inner object.
            If mData Is Nothing Then
                'Create an instance of data
                mData = mSAFConnect.GetISAFObjectImpl()
                ' The inner object gets this wrapper as parent and the connection before
                ' InitFields works on its Fields and Query.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect

                'Initializing Object Fields
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the owner for callers only. It does not touch mData, whose Parent stays this wrapper.
    ''' </summary>
    Property Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Parent = mParent
        End Get
        Set(ByVal RHS As ISAFObject)
            mParent = RHS
        End Set
    End Property

End Class
