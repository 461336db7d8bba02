' Exposes one record type, stored in the SAFUDEFAULT table, as a COM-visible ISAFObject by
' wrapping an inner ISAFObject taken from the connection and forwarding almost every call to it.
' Assigning SAFConnect is the first required step: it creates the inner object, sets its Parent to
' this wrapper, hands it the connection and builds its field list and base query through
' InitFields. Only after that do Init, navigation, editing, querying and Execute work, because
' they all go through mData. The wrapper answers a few attributes itself (index layout, dependent
' objects, fixed flags) and keeps the last validation error text. Field writes are split by value
' kind and by dotted path.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports System.Runtime.InteropServices
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' Clase para gestionar los parámetros de usuario de la aplicación
''' </summary>
<ProgId("SAFUDefault_NET.SAFUDefault")> <ComDefaultInterface(GetType(SAFTypeLibNET.ISAFObject))> <ClassInterface(ClassInterfaceType.None)> <ComVisible(True)>
Public Class SAFUDefault
    Implements SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Set only through the SAFConnect property; Execute and the ClusterSettings attribute use its
    ''' Parent to create parameter sets, so they fail while it is Nothing.
    ''' </summary>
    Private mSAFConnect As SAFTypeLibNET.ISAFConnect
    ''' <summary>
    ''' Inner object that holds the rows, fields and query. It is created the first time SAFConnect
    ''' is assigned and is never replaced after that, so every member that delegates needs
    ''' SAFConnect assigned first.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Stored and returned by the Parent property only; it is not passed on to mData, whose Parent
    ''' is this wrapper.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Filled only when IsValid finds the inner object invalid. A later successful check does not
    ''' clear it, so it keeps the last failure text.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' When no parameter set is given, a new one is created and returned to the caller through the
    ''' ByRef argument. An Integer compared with Nothing is compared with 0, so pID 5 stores 5 under
    ''' "ID" and pID 0 stores nothing. When the caller passes a parameter set, pID is ignored.
    ''' </summary>
    Private Function ISAFObject_Execute(name As String, Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, Optional pID As Integer = 0) As Object Implements SAFTypeLibNET.ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID <> Nothing Then
                ParamsValue(params, "ID", "1") = pID
            End If
        End If
        
        ' There are no named cases, so every command name goes to the inner object unchanged; a
        ' wrapper-specific command would need its own Case above Case Else.
        Select Case name
            Case Else
                Return mData.Execute(name, params)
        End Select
        
    End Function
    
    ''' <summary>
    ''' Defines the record layout on the inner object's field collection. There are plain columns,
    ''' integer foreign keys with secondary indexes, and sqlobject link fields. Each link loads
    ''' another object type with LinkQuery, where &lt;?&gt; is filled from the local field named in
    ''' LinkProperty.Value. Ends by setting the base query.
    ''' </summary>
    Private Sub InitFields()
        Dim lFields As SAFTypeLibNET.ISAFFields
        Dim lField As SAFTypeLibNET.ISAFField

        lFields = mData.Fields
        ' Removes whatever fields the inner object already holds, so the list below is the
        ' complete structure.
        lFields.Clear()

        ' ID is the key, cannot be null and carries the primary index; the ClusterSettings
        ' attribute also names ID as both clustered and primary.
        lField = lFields.newField
        With lField
            .Name = "ID"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsKey) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexPrimary
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "SYS_FLAGS"
            .FType = SAFTypeLibNET.SAFDataType.sqlsmallint
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
        End With
        lFields.Add(lField)


        lField = lFields.newField
        With lField
            .Name = "XTOP"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrAllowDBNulls) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "XLEFT"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrAllowDBNulls) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "WIDTH"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrAllowDBNulls) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "SORTNO"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrAllowDBNulls) = True
        End With
        lFields.Add(lField)

        ' The only field marked non-persistent; it is a fixed 127-character char column that
        ' cannot be null, unlike the nullable layout and size columns around it.
        lField = lFields.newField
        With lField
            .Name = "SAFINDEX"
            .FType = SAFTypeLibNET.SAFDataType.sqlchar
            .Size = 127
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrNonPersistent) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "LAYOUT"
            .FType = SAFTypeLibNET.SAFDataType.sqlnvarchar
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrAllowDBNulls) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "HEIGHT"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrAllowDBNulls) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "DISABLED"
            .FType = SAFTypeLibNET.SAFDataType.sqlbit
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrAllowDBNulls) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "COMMENTS"
            .FType = SAFTypeLibNET.SAFDataType.sqlnvarchar
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrAllowDBNulls) = True
        End With
        lFields.Add(lField)

        ' Each of the eight foreign keys from here to IDFIRST cannot be null and gets a secondary
        ' index. Each one has a matching I_SAFUDefault_ entry in the ClusterSettings attribute, so
        ' adding or renaming a key here means changing that list too.
        lField = lFields.newField
        With lField
            .Name = "IDGRREPORT"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsForeignKey) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "IDSAFUSER"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsForeignKey) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "IDSAFSHORTCUT"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsForeignKey) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "IDSAFFORMS"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsForeignKey) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "IDGRFILTER"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsForeignKey) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "IDINDATA"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsForeignKey) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "IDSEQUENCE"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsForeignKey) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "IDFIRST"
            .FType = SAFTypeLibNET.SAFDataType.sqlinteger
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrDenyNulls) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldAttrIsForeignKey) = True
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        ' Link fields resolve through the foreign keys above. For example, if IDGRREPORT holds 7,
        ' GRREPORT loads the GRREPORT object with ID=7. DisableAdd keeps new target records from
        ' being added through the link.
        lField = lFields.newField
        With lField
            .Name = "GRREPORT"
            .FType = SAFTypeLibNET.SAFDataType.sqlobject
            .LinkObject = "GRREPORT"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrDisableAdd
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRREPORT"
            End With
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "SAFSHORTCUT"
            .FType = SAFTypeLibNET.SAFDataType.sqlobject
            .LinkObject = "SAFSHORTCUT"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrDisableAdd
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDSAFSHORTCUT"
            End With
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "SAFFORMS"
            .FType = SAFTypeLibNET.SAFDataType.sqlobject
            .LinkObject = "SAFFORMS"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrDisableAdd
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDSAFFORMS"
            End With
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "GRFILTER"
            .FType = SAFTypeLibNET.SAFDataType.sqlobject
            .LinkObject = "GRFILTER"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrDisableAdd
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRFILTER"
            End With
        End With
        lFields.Add(lField)

        ' INDATA and SEQUENCE point at the GRFILTER object type, the same as GRFILTER, but they
        ' use their own key fields, IDINDATA and IDSEQUENCE.
        lField = lFields.newField
        With lField
            .Name = "INDATA"
            .FType = SAFTypeLibNET.SAFDataType.sqlobject
            .LinkObject = "GRFILTER"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrDisableAdd
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDINDATA"
            End With
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "SEQUENCE"
            .FType = SAFTypeLibNET.SAFDataType.sqlobject
            .LinkObject = "GRFILTER"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrDisableAdd
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDSEQUENCE"
            End With
        End With
        lFields.Add(lField)

        ' NEXT is an array link back into this same type. It collects every SAFUDEFAULT row whose
        ' IDFIRST equals this row's ID, and editing through it is disabled. FIRST, below, goes the
        ' other way, from IDFIRST to the single row with that ID.
        lField = lFields.newField
        With lField
            .Name = "NEXT"
            .FType = SAFTypeLibNET.SAFDataType.sqlobject
            .LinkObject = "SAFUDEFAULT"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrArray + SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrDisableEdit
            .LinkQuery = "IDFIRST=<?>"
            With .LinkProperty
                .Name = "IDFIRST"
                .Value = "ID"
            End With
        End With
        lFields.Add(lField)

        lField = lFields.newField
        With lField
            .Name = "FIRST"
            .FType = SAFTypeLibNET.SAFDataType.sqlobject
            .LinkObject = "SAFUDEFAULT"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.SAFLinkAttrDisableAdd
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFIRST"
            End With
        End With
        lFields.Add(lField)

        ' Set after the fields exist, so the inner object maps the selected columns onto the
        ' structure defined above.
        mData.Query = "SELECT * FROM SAFUDEFAULT"
    End Sub


    ''' <summary>
    ''' Fixed type name for this wrapper, separate from the table name used in the query and links.
    ''' </summary>
    Private ReadOnly Property ISAFObject_SAFType() As String Implements SAFTypeLibNET.ISAFObject.SAFType
        Get
            ISAFObject_SAFType = "SAFUDefault"
        End Get
    End Property

    ''' <summary>
    ''' Works only after SAFConnect has been assigned, since mData is Nothing until then.
    ''' </summary>
    Private Function ISAFObject_Init() As Boolean Implements SAFTypeLibNET.ISAFObject.Init
        ISAFObject_Init = mData.Init()
    End Function


    ''' <summary>
    ''' This member and the editing and navigation members below return the inner object's result
    ''' unchanged and add no checks of their own.
    ''' </summary>
    Private Function ISAFObject_AddNew() As Boolean Implements SAFTypeLibNET.ISAFObject.AddNew
        ISAFObject_AddNew = mData.AddNew
    End Function

    Private Function ISAFObject_Update() As Boolean Implements SAFTypeLibNET.ISAFObject.Update
        ISAFObject_Update = mData.Update
    End Function

    Private Function ISAFObject_CancelUpdate() As Boolean Implements SAFTypeLibNET.ISAFObject.CancelUpdate
        ISAFObject_CancelUpdate = mData.CancelUpdate
    End Function

    Private Function ISAFObject_Delete() As Boolean Implements SAFTypeLibNET.ISAFObject.Delete
        ISAFObject_Delete = mData.Delete()
    End Function

    Private Function ISAFObject_Move(off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements SAFTypeLibNET.ISAFObject.Move
        ISAFObject_Move = mData.Move(off, start)
    End Function

    Private Function ISAFObject_FirstRec() As Boolean Implements SAFTypeLibNET.ISAFObject.FirstRec
        ISAFObject_FirstRec = mData.FirstRec
    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements SAFTypeLibNET.ISAFObject.LastRec
        ISAFObject_LastRec = mData.LastRec
    End Function

    Private Function ISAFObject_PrevRec() As Boolean Implements SAFTypeLibNET.ISAFObject.PrevRec
        ISAFObject_PrevRec = mData.PrevRec
    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements SAFTypeLibNET.ISAFObject.NextRec
        ISAFObject_NextRec = mData.NextRec
    End Function

    Private ReadOnly Property ISAFObject_Count() As Integer Implements SAFTypeLibNET.ISAFObject.Count
        Get
            ISAFObject_Count = mData.Count()
        End Get
    End Property

    ''' <summary>
    ''' The optional flags keep their defaults (member query on, not deep, not local) unless the
    ''' caller overrides them, and they are passed through as given.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements SAFTypeLibNET.ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function ISAFObject_Find(vFind As String, Optional ByVal direction As SAFTypeLibNET.SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements SAFTypeLibNET.ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)
    End Function

    Private Function ISAFObject_ChangeStructure(newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements SAFTypeLibNET.ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property ISAFObject_LinkProperty() As SAFTypeLibNET.ISAFProperty Implements SAFTypeLibNET.ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property

    ''' <summary>
    ''' The default rows value of -1 is passed straight through, so the inner object decides what -1
    ''' means.
    ''' </summary>
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements SAFTypeLibNET.ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property ISAFObject_Fields() As SAFTypeLibNET.ISAFFields Implements SAFTypeLibNET.ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields()
        End Get
    End Property


    ''' <summary>
    ''' Reads go straight to the inner object. Writes take one of three routes: object references, a
    ''' plain value by name, or a dotted path into a linked object.
    ''' </summary>
    Private Property ISAFObject_Field(pIndex As String) As Object Implements SAFTypeLibNET.ISAFObject.Field
        Get
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set
            ' IsReference is True for strings as well, so the String test is needed to send text
            ' through the value route. Other reference types, such as linked objects, are assigned
            ' with property Set semantics.
            If IsReference(value) AndAlso TypeOf (value) IsNot String Then
                mData.Field(pIndex) = value
            Else
                If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                    ' The path attribute is set on mData before the linked object is
                    ' written.
                    mData.let_Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                    ' Only the first dot splits the path. For "FIRST.WIDTH", dotPos is 6, the
                    ' field "FIRST" is read from mData and "WIDTH" is written on that object; in
                    ' "A.B.C" the linked object receives "B.C".
                    Dim dotPos As Integer = InStr(1, pIndex, ".", CompareMethod.Binary)
                    Dim oItem As SAFTypeLibNET.ISAFObject
                    ' The part before the dot must name a link field that returns an object; a
                    ' plain column here would not give a usable ISAFObject.
                    oItem = mData.Field(Left(pIndex, dotPos - 1))
                    oItem.Field(Mid(pIndex, dotPos + 1)) = value
                Else
                    mData.let_Field(pIndex, value)
                End If
            End If
        End Set
    End Property

    Private Property ISAFObject_Order() As String Implements SAFTypeLibNET.ISAFObject.Order
        Get
            ISAFObject_Order = mData.Order
        End Get
        Set
            mData.Order = value
        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements SAFTypeLibNET.ISAFObject.Filter
        Get
            ISAFObject_Filter = mData.Filter
        End Get
        Set
            mData.Filter = value
        End Set
    End Property

    Private Property ISAFObject_Query() As String Implements SAFTypeLibNET.ISAFObject.Query
        Get
            ISAFObject_Query = mData.Query
        End Get
        Set
            mData.Query = value
        End Set
    End Property

    Private ReadOnly Property ISAFObject_BOF() As Boolean Implements SAFTypeLibNET.ISAFObject.BOF
        Get
            ISAFObject_BOF = mData.BOF()
        End Get
    End Property

    Private ReadOnly Property ISAFObject_EOF() As Boolean Implements SAFTypeLibNET.ISAFObject.EOF
        Get
            ISAFObject_EOF = mData.EOF()
        End Get
    End Property

    ''' <summary>
    ''' On failure, the inner object's error text is copied so that reading SAFErrorDescription from
    ''' this wrapper returns it.
    ''' </summary>
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements SAFTypeLibNET.ISAFObject.IsValid
        Get
            Dim res As Boolean
            res = mData.IsValid

            If Not res Then
                mErrorDescription = mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription)
                Return False
            End If

            ' At this point res is already True, so both the EOF branch and the final return give
            ' True and the result always equals the inner object's IsValid.
            If mData.EOF Then
                Return True
            End If

            Return res
        End Get
    End Property

    Private Property ISAFObject_Bookmark() As Object Implements SAFTypeLibNET.ISAFObject.Bookmark
        Get
            ISAFObject_Bookmark = mData.Bookmark
        End Get
        Set
            mData.Bookmark = value
        End Set
    End Property

    ''' <summary>
    ''' The cases below are answered by this wrapper. Any other attribute is read from the inner
    ''' object.
    ''' </summary>
    Private Property ISAFObject_Attributes(index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements SAFTypeLibNET.ISAFObject.Attributes
        Get
            Select Case index
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    Dim res As SAFParamsTypeLib.ISAFParams
                    ' A new parameter set is built on every read. ID is named as both the
                    ' clustered and the primary key, and each foreign key gets one index entry
                    ' whose Field_1 is that column.
                    res = mSAFConnect.Parent.newISAFParams
                    ParamsValue(res, "Clustered") = "ID"
                    ParamsValue(res, "Primary") = "ID"

                    'Localizar todas las rutas de acceso primario de los campos links

                    ParamsValue(res, "I_SAFUDefault_IDGRREPORT", "Field_1") = "IDGRREPORT"
                    ParamsValue(res, "I_SAFUDefault_IDSAFUSER", "Field_1") = "IDSAFUSER"
                    ParamsValue(res, "I_SAFUDefault_IDSAFSHORTCUT", "Field_1") = "IDSAFSHORTCUT"
                    ParamsValue(res, "I_SAFUDefault_IDSAFFORMS", "Field_1") = "IDSAFFORMS"
                    ParamsValue(res, "I_SAFUDefault_IDGRFILTER", "Field_1") = "IDGRFILTER"
                    ParamsValue(res, "I_SAFUDefault_IDINDATA", "Field_1") = "IDINDATA"
                    ParamsValue(res, "I_SAFUDefault_IDSEQUENCE", "Field_1") = "IDSEQUENCE"
                    ParamsValue(res, "I_SAFUDefault_IDFIRST", "Field_1") = "IDFIRST"
                    Return res

                Case ISAFObjectAttributeEnum.SAFOA_DependentObjects
                    ' A single row of three values, read as object type, linking field and a flag.
                    ' It records that SAFUDefault rows refer to this type through IDFIRST, the
                    ' same relation used by the NEXT and FIRST links.
                    Dim dependents(0, 2) As Object
                    dependents(0, 0) = "SAFUDefault"
                    dependents(0, 1) = "IDFIRST"
                    dependents(0, 2) = False
                    Return dependents

                ' Returns the text kept by the last failed IsValid check, not the inner object's
                ' current value.
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    Return mErrorDescription

                Case ISAFObjectAttributeEnum.SAFObjAttrIsLinked
                    Return False

                Case ISAFObjectAttributeEnum.SAFObjAttrSessionChange
                    Return False

                ' A fixed value for this type, returned without asking the inner object.
                Case ISAFObjectAttributeEnum.SAFObjAttrReplicationID
                    Return 1012

                Case ISAFObjectAttributeEnum.SAFObjAttrPersistent
                    Return True

                ' Empty on purpose: unmatched attributes leave the Select and fall through to the
                ' delegating assignment below, while the cases above return before reaching it.
                Case Else
            End Select
            ISAFObject_Attributes = mData.Attributes(index)
        End Get
        Set
            ' Uses the same split as the Field setter: non-string references are assigned with Set
            ' semantics, and strings and plain values go through let_Attributes.
            If IsReference(value) AndAlso TypeOf (value) IsNot String Then
                mData.Attributes(index) = value
            Else
                mData.let_Attributes(index, value)
            End If

        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements SAFTypeLibNET.ISAFObject.Tag
        Get
            ISAFObject_Tag = mData.Tag
        End Get
        Set
            mData.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Only the first assignment creates the inner object and builds its fields. A later assignment
    ''' replaces mSAFConnect but does not pass the new connection to the existing inner object or
    ''' rebuild its fields.
    ''' </summary>
    Private Property ISAFObject_SAFConnect() As SAFTypeLibNET.ISAFConnect Implements SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set
            mSAFConnect = value
            If mData Is Nothing Then
                ' The inner object must exist before InitFields runs, because InitFields works on
                ' mData.Fields and sets mData.Query.
                mData = mSAFConnect.GetISAFObjectImpl
                ' Sets the inner object's Parent to this wrapper, not to mParent; the object given
                ' through the Parent property is kept only here.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                Call InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned as is, with no effect on the inner object.
    ''' </summary>
    Private Property ISAFObject_Parent() As SAFTypeLibNET.ISAFObject Implements SAFTypeLibNET.ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set
            mParent = value
        End Set
    End Property

End Class
