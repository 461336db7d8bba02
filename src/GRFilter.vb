' GRFilter is a COM-visible wrapper that exposes an inner ISAFObject and forwards almost every
' call to it unchanged. Setting SAFConnect first is required: it creates the inner object once,
' makes this wrapper its parent, and builds the GRFILTER field list and query. Until that happens,
' mData is Nothing and every other member fails. The wrapper adds its own behaviour in a few
' places: it answers some attribute requests itself, keeps the last validation error, splits
' dotted field paths on write, and fills an empty params set for Execute. Option Compare Text
' makes the Select Case name matching case-insensitive, while the InStr calls below ask for binary
' comparison explicitly.
Option Compare Text
Option Explicit On

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' With ClassInterface None and ISAFObject as the default interface, COM clients see only
''' ISAFObject members, and because every implementation is Private, .NET callers must also cast to
''' the interface.
''' </summary>
<ProgId("GRFilter_NET.GRFilter"), ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(ISAFObject)), ComVisible(True)> Public Class GRFilter
    Implements ISAFObject

    ''' <summary>
    ''' Holds the connection last assigned through SAFConnect; Execute and the cluster-settings
    ''' attribute take new params objects from its Parent.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object that receives nearly every call; it is created once, on the first SAFConnect
    ''' assignment.
    ''' </summary>
    Private mData As ISAFObject
    Private mParent As ISAFObject
    ''' <summary>
    ''' Last error text copied from the inner object when IsValid fails; it starts empty and is only
    ''' overwritten on a later failure.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' When the caller passes params, pID is ignored, so the ID must already be inside those
    ''' params; pID is used only to seed a freshly created set.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, Optional ByRef params As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams

            ' A zero pID leaves the new params empty, so the inner Execute receives no ID entry.
            If pID <> 0 Then SAFServFunctions.ParamsValue(params, "ID", "1") = pID
        End If

Select Case name
End Select

        ' Every command name reaches the inner object, always with pID 0, because any ID has
        ' already been moved into params.
        ISAFObject_Execute = mData.Execute(name, params, 0)
    End Function

    Private Sub InitFields()
        Dim lField As ISAFField
        Dim lFields As ISAFFields

        ' Clear comes first so that rebuilding the schema replaces the field list instead of
        ' appending duplicates.
        lFields = mData.Fields
        lFields.Clear()

        ' ID is the key field and carries the clustered index reported under SAFOA_ClusterSettings.
        lField = lFields.newField()
        With lField
            .Name = "ID"
            .FType = SAFDataType.kLong
            .Attributes(ISAFFieldAttributeEnum.kSAFKey) = True
            .Attributes(ISAFFieldAttributeEnum.kSAFIsNull) = True
            .IndexType = IndexTypeEnum.IndexPrimary
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "SYS_FLAGS"
            .FType = SAFDataType.kShort
            .Attributes(ISAFFieldAttributeEnum.kSAFIsNull) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "TERMSDESCRIPTION"
            .FType = SAFDataType.kString
            .Attributes(ISAFFieldAttributeEnum.kSAFSystemField) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "TERMS"
            .FType = SAFDataType.kString
            .Attributes(ISAFFieldAttributeEnum.kSAFSystemField) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "SAFVERSION"
            .FType = SAFDataType.kDBString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.kSAFLive) = True
            .Attributes(ISAFFieldAttributeEnum.kSAFSystemField) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "SAFTYPE"
            .FType = SAFDataType.kDBString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.kSAFLive) = True
            .Attributes(ISAFFieldAttributeEnum.kSAFSystemField) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "SAFINDEX"
            .FType = SAFDataType.kDBString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.kSAFLive) = True
            .Attributes(ISAFFieldAttributeEnum.kSAFIsNull) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "NAME"
            .FType = SAFDataType.kDBString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.kSAFLive) = True
            .Attributes(ISAFFieldAttributeEnum.kSAFSystemField) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "FILTERTYPE"
            .FType = SAFDataType.kShort
            .Attributes(ISAFFieldAttributeEnum.kSAFSystemField) = True
        End With
        lFields.Add(lField)

        lField = lFields.newField()
        With lField
            .Name = "IDGRDOCTYPE"
            .FType = SAFDataType.kLong
            .Attributes(ISAFFieldAttributeEnum.kSAFIsNull) = True
            .Attributes(ISAFFieldAttributeEnum.kSAFIsDefault) = True
            .IndexType = IndexTypeEnum.IndexSecondary
        End With
        lFields.Add(lField)

        ' The link property pairs the name ID with the value IDGRDOCTYPE, which the link query's
        ' ID=<?> placeholder refers to, so each record's IDGRDOCTYPE value resolves the linked
        ' GRDOCTYPE object.
        lField = lFields.newField()
        With lField
            .Name = "GRDOCTYPE"
            .FType = 1000
            .LinkObject = "GRDOCTYPE"
            .LinkAttributes = LinkAttributeEnum.kSAFRefByValue
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDGRDOCTYPE"
            End With
        End With
        lFields.Add(lField)

        ' The query is set only after every field is defined, so the inner object has its full
        ' structure before it can run it.
        mData.Query = "SELECT * FROM GRFILTER"
    End Sub

    ''' <summary>
    ''' This constant type name is independent of the inner object's own SAFType.
    ''' </summary>
    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            ISAFObject_SAFType = "GRFilter"
        End Get
    End Property

    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
        ISAFObject_Init = mData.Init
    End Function

    ''' <summary>
    ''' No defaults are applied here, so a new record starts with whatever the inner object and the
    ''' field attributes produce.
    ''' </summary>
    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        Dim lOK As Boolean

        lOK = mData.AddNew

        ISAFObject_AddNew = lOK

    End Function

    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
        Dim lOK As Boolean

        lOK = mData.Update

        ISAFObject_Update = lOK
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

    ''' <summary>
    ''' Defaults match the interface, so a bare Requery() runs a member query that is neither deep
    ''' nor local.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)


    End Function

    Private Function ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)


    End Function

    Private Function ISAFObject_ChangeStructure(ByVal newFields As Mellaria.SAF.SAFTypeLibNET.ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)


    End Function

    Private ReadOnly Property ISAFObject_LinkProperty() As Mellaria.SAF.SAFTypeLibNET.ISAFProperty Implements ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty


        End Get
    End Property

    ''' <summary>
    ''' rows defaults to -1, and every argument is passed through unchanged for the inner object to
    ''' interpret.
    ''' </summary>
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)


    End Function

    Private ReadOnly Property ISAFObject_Fields() As Mellaria.SAF.SAFTypeLibNET.ISAFFields Implements ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property

    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            ISAFObject_Field = mData.Field(pIndex)


        End Get
        Set(ByVal value As Object)
            ' Object references other than strings, such as linked objects, bypass path parsing
            ' and are stored as given.
            If IsReference(value) And Not TypeOf (value) Is String Then
                mData.Field(pIndex) = value
            Else
                If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                    ' Writing by path is switched on before the linked object is read, and it
                    ' stays on afterwards.
                    mData.Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath) = True

                    Dim index As Integer
                    Dim cursor As ISAFObject
                    ' Only the first dot splits the path; for "GRDOCTYPE.NAME" the index is 10,
                    ' giving "GRDOCTYPE" (characters 1 to 9) and "NAME" (from 11), and any further
                    ' dots pass on to the linked object's own Field setter.
                    index = InStr(1, pIndex, ".", CompareMethod.Binary)

                    ' The part before the dot must name a field holding an ISAFObject, or the
                    ' assignment to cursor fails.
                    cursor = mData.Field(Left(pIndex, index - 1))
                    cursor.Field(Mid(pIndex, index + 1)) = value
                Else
                    mData.Field(pIndex) = value
                End If
            End If


        End Set
    End Property

    Private Property ISAFObject_Order() As String Implements ISAFObject.Order
        Get
            ISAFObject_Order = mData.Order

        End Get
        Set(ByVal value As String)
            mData.Order = value

        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            ISAFObject_Filter = mData.Filter

        End Get
        Set(ByVal value As String)
            mData.Filter = value

        End Set
    End Property

    Private Property ISAFObject_Query() As String Implements ISAFObject.Query
        Get
            ISAFObject_Query = mData.Query

        End Get
        Set(ByVal value As String)
            mData.Query = value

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
    ''' On failure, the engine's full error text is saved so that Attributes(SAFErrorDescription) can
    ''' return it. A later successful check does not clear the saved text.
    ''' </summary>
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            Dim lOK As Boolean

            lOK = mData.IsValid

            If Not lOK Then
                ' Saves the inner object's text here because the Attributes getter answers
                ' SAFErrorDescription from this field, not from mData.
                mErrorDescription = CStr(mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))

                Return False
            Else
                ' Once the inner check passes, both branches return True, including at EOF.
                If mData.EOF Then
                    Return True
                Else
                    Return lOK
                End If
            End If
        End Get
    End Property

    Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            ISAFObject_Bookmark = mData.Bookmark


        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value


        End Set
    End Property

    Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index

            ' A new params set is built on every read, naming ID as both the clustered and primary
            ' key and listing IDGRDOCTYPE as Field_1 of a secondary index, which matches the
            ' IndexType values set in InitFields.
            Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                Dim lParams As ISAFParams
                lParams = mSAFConnect.Parent.newISAFParams

                SAFServFunctions.ParamsValue(lParams, "Clustered") = "ID"
                SAFServFunctions.ParamsValue(lParams, "Primary") = "ID"
                SAFServFunctions.ParamsValue(lParams, "I_GRFilter_IDGRDOCTYPE", "Field_1") = "IDGRDOCTYPE"
                ISAFObject_Attributes = lParams

                ' Exit Property returns the value already assigned to ISAFObject_Attributes, so
                ' these cases skip the fallthrough to mData.
                Exit Property

            Case ISAFObjectAttributeEnum.SAFOA_DependentObjects
                ' Dim (5, 2) gives six rows of three columns: object name, linking field name, and
                ' a True flag, with SAFShortcut and SAFUDefault each listed against IDGRFILTER,
                ' IDSEQUENCE and IDINDATA.
                Dim vDependents(5, 2) As Object

                vDependents(0, 0) = "SAFShortcut"
                vDependents(0, 1) = "IDGRFILTER"
                vDependents(0, 2) = True
                vDependents(1, 0) = "SAFShortcut"
                vDependents(1, 1) = "IDSEQUENCE"
                vDependents(1, 2) = True
                vDependents(2, 0) = "SAFShortcut"
                vDependents(2, 1) = "IDINDATA"
                vDependents(2, 2) = True
                vDependents(3, 0) = "SAFUDefault"
                vDependents(3, 1) = "IDGRFILTER"
                vDependents(3, 2) = True
                vDependents(4, 0) = "SAFUDefault"
                vDependents(4, 1) = "IDINDATA"
                vDependents(4, 2) = True
                vDependents(5, 0) = "SAFUDefault"
                vDependents(5, 1) = "IDSEQUENCE"
                vDependents(5, 2) = True
                Return vDependents

            Case ISAFObjectAttributeEnum.SAFErrorDescription
                ISAFObject_Attributes = mErrorDescription

                Exit Property

            ' These four answers are fixed: no auto query, not editable, a page size of 15, and
            ' scrollable, whatever the inner object holds.
            Case ISAFObjectAttributeEnum.kSAFAutoQuery
                Return False

            Case ISAFObjectAttributeEnum.kSAFEditable
                Return False

            Case ISAFObjectAttributeEnum.kSAFPageSize
                Return 15

            Case ISAFObjectAttributeEnum.kSAFScrollable
                Return True

            End Select

            ' Any attribute not handled above comes from the inner object.
            ISAFObject_Attributes = mData.Attributes(index)

        End Get
        Set(ByVal value As Object)
            ' Both branches forward the value unchanged, and no override state is kept here, so
            ' setting an attribute handled above, such as kSAFPageSize, does not change what the
            ' getter returns.
            If IsReference(value) And Not TypeOf (value) Is String Then
                mData.Attributes(index) = value
            Else
                mData.Attributes(index) = value
            End If
        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            ISAFObject_Tag = mData.Tag


        End Get
        Set(ByVal value As Object)
            mData.Tag = value



        End Set
    End Property

    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            ISAFObject_SAFConnect = mSAFConnect


        End Get
        Set(ByVal conn As ISAFConnect)
            mSAFConnect = conn

            ' The inner object is built only on the first assignment; later assignments replace
            ' mSAFConnect but leave mData with the connection it was given first.
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                ' Parent is set to this wrapper before fields are defined, so the inner object
                ' refers back to GRFilter and not to mParent.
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
        Set(ByVal value As ISAFObject)
            ' Only stored and returned here; it is not passed to the inner object.
            mParent = value
        End Set
    End Property
End Class
