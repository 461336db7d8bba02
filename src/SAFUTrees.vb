' Wraps an inner ISAFObject and exposes it to COM as ISAFObject, describing a table of
' user-to-tree rows (SAFUTREES) with an ID key, flag columns, two foreign keys and two linked
' objects. Setting SAFConnect must come first: on the first set it obtains the inner object,
' points that object's Parent back at this wrapper and builds the field list and query through
' InitFields. Nearly every member then forwards to that inner object. Execute, Field, IsValid and
' Attributes add their own handling, and IsValid and Attributes share the stored error text.
' Option Compare Text makes string comparisons case-insensitive, so the dot search in Field passes
' CompareMethod.Binary explicitly.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.SAFTypeLibNET

''' <summary>
''' With ClassInterfaceType.None and a default interface of ISAFObject, COM clients see only the
''' ISAFObject members; the ProgId is the name used for late-bound creation.
''' </summary>
<ComDefaultInterface(GetType(Mellaria.SAF.SAFTypeLibNET.ISAFObject)), ClassInterface(ClassInterfaceType.None), ComVisible(True), ProgId("SAFUTrees_NET.SAFUTrees")> _
Public Class SAFUTrees
    Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject

    ''' <summary>
    ''' Set only through SAFConnect; Execute and Attributes(SAFOA_ClusterSettings) call
    ''' newISAFParams through it, so they need it set first.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Stays Nothing until SAFConnect is first set, so calling any forwarding member before that
    ''' throws a NullReferenceException.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Only stored and returned by Parent; the inner object's Parent is this wrapper, not this
    ''' value.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Starts empty, so Attributes(SAFErrorDescription) returns "" until IsValid has seen a
    ''' failure.
    ''' </summary>
    Private mErrorDescription As String = ""
    ''' <summary>
    ''' When params is Nothing a new set is built, and because params is ByRef the caller receives
    ''' it; a supplied params is forwarded unchanged and pID is then ignored. For example,
    ''' Execute("X", Nothing, 42) forwards params holding ID/1 = 42.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams()
            ' The Integer converts to Boolean, so any nonzero pID, negative included, is stored;
            ' the default 0 adds no ID.
            If pID Then
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If

        ' The inner call gets 0 as pID because any ID has already been put into params.
        Execute = mData.Execute(name, params, 0)
    End Function

  ''' <summary>
  ''' Runs once, from the first SAFConnect set; it rebuilds the whole field list and then sets the
  ''' query.
  ''' </summary>
  Private Sub InitFields()
    Dim field As ISAFField
    With mData.Fields
      ' Clearing first means a rerun replaces the fields instead of appending duplicates.
      .Clear()

      ' ID
      field = .newField()
      With field
        .Name = "ID"
        .FType = SAFDataType.safInteger
        ' ID is the read-only primary key; Attributes(SAFOA_ClusterSettings) names the same column
        ' as Clustered and Primary, so a rename must change both places.
        .Attributes(ISAFFieldAttributeEnum.safFldPrimaryKey) = True
        .Attributes(ISAFFieldAttributeEnum.safFldReadOnly) = True
        .IndexType = IndexTypeEnum.IndexPrimary
      End With
      .Add(field)

      ' SYS_FLAGS
      field = .newField()
      With field
        .Name = "SYS_FLAGS"
        .FType = SAFDataType.safLong
        .Attributes(ISAFFieldAttributeEnum.safFldReadOnly) = True
      End With
      .Add(field)

      ' SETPRPERTY
      field = .newField()
      With field
        .Name = "SETPRPERTY"
        .FType = SAFDataType.safByte
        ' This byte column and the other byte columns, plus SAFTREESORTNO, carry safFldCustom1 and
        ' no read-only flag.
        .Attributes(ISAFFieldAttributeEnum.safFldCustom1) = True
      End With
      .Add(field)

      ' SAFTREESORTNO
      field = .newField()
      With field
        .Name = "SAFTREESORTNO"
        .FType = SAFDataType.safInteger
        .Attributes(ISAFFieldAttributeEnum.safFldCustom1) = True
      End With
      .Add(field)

      ' SAFINDEX
      field = .newField()
      With field
        .Name = "SAFINDEX"
        .FType = SAFDataType.safText
        ' Text limited to 127 characters and flagged unique as well as read-only.
        .Size = 127
        .Attributes(ISAFFieldAttributeEnum.safFldUnique) = True
        .Attributes(ISAFFieldAttributeEnum.safFldReadOnly) = True
      End With
      .Add(field)

      ' MAKESHORTC
      field = .newField()
      With field
        .Name = "MAKESHORTC"
        .FType = SAFDataType.safByte
        .Attributes(ISAFFieldAttributeEnum.safFldCustom1) = True
      End With
      .Add(field)

      ' MAKEFOLDER
      field = .newField()
      With field
        .Name = "MAKEFOLDER"
        .FType = SAFDataType.safByte
        .Attributes(ISAFFieldAttributeEnum.safFldCustom1) = True
      End With
      .Add(field)

      ' EXPANDED
      field = .newField()
      With field
        .Name = "EXPANDED"
        .FType = SAFDataType.safByte
        .Attributes(ISAFFieldAttributeEnum.safFldCustom1) = True
      End With
      .Add(field)

      ' DELSHORTC
      field = .newField()
      With field
        .Name = "DELSHORTC"
        .FType = SAFDataType.safByte
        .Attributes(ISAFFieldAttributeEnum.safFldCustom1) = True
      End With
      .Add(field)

      ' DELFOLDER
      field = .newField()
      With field
        .Name = "DELFOLDER"
        .FType = SAFDataType.safByte
        .Attributes(ISAFFieldAttributeEnum.safFldCustom1) = True
      End With
      .Add(field)

      ' IDSAFUSER
      field = .newField()
      With field
        .Name = "IDSAFUSER"
        .FType = SAFDataType.safInteger
        .Attributes(ISAFFieldAttributeEnum.safFldReadOnly) = True
        ' Mandatory, read-only and secondary-indexed; the index name I_SAFUTrees_IDSAFUSER in
        ' Attributes refers to this column.
        .Attributes(ISAFFieldAttributeEnum.safFldMandatory) = True
        .IndexType = IndexTypeEnum.IndexSecondary
      End With
      .Add(field)

      ' IDSAFTREE
      field = .newField()
      With field
        .Name = "IDSAFTREE"
        .FType = SAFDataType.safInteger
        .Attributes(ISAFFieldAttributeEnum.safFldReadOnly) = True
        .Attributes(ISAFFieldAttributeEnum.safFldMandatory) = True
        .IndexType = IndexTypeEnum.IndexSecondary
      End With
      .Add(field)

      ' SAFUSER
      field = .newField()
      ' Object field linking to a SAFUSER record: the LinkProperty names ID on the linked side and
      ' IDSAFUSER as the value, and LinkQuery "ID=<?>" holds the placeholder for it.
      With field
        .Name = "SAFUSER"
        .FType = SAFDataType.safObject
        .LinkObject = "SAFUSER"
        .LinkAttributes = LinkAttributeEnum.safLinkOnStructure
        .LinkQuery = "ID=<?>"
        With .LinkProperty
          .Name = "ID"
          .Value = "IDSAFUSER"
        End With
      End With
      .Add(field)

      ' SAFTREE
      field = .newField()
      ' Same link pattern as SAFUSER, matching the linked SAFTREE's ID against this row's
      ' IDSAFTREE.
      With field
        .Name = "SAFTREE"
        .FType = SAFDataType.safObject
        .LinkObject = "SAFTREE"
        .LinkAttributes = LinkAttributeEnum.safLinkOnStructure
        .LinkQuery = "ID=<?>"
        With .LinkProperty
          .Name = "ID"
          .Value = "IDSAFTREE"
        End With
      End With
      .Add(field)

    End With
    ' Loads every row of SAFUTREES by default; callers can replace it through the Query property.
    mData.Query = "SELECT * FROM SAFUTREES"
  End Sub
  Private ReadOnly Property SAFType() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.SAFType
        Get
            ' Fixed type name, matching the class part of the ProgId.
            SAFType = "SAFUTrees"
        End Get
    End Property
  ''' <summary>
  ''' Forwards to the inner object, so SAFConnect must already be set.
  ''' </summary>
  Private Function Init() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Init
        Init = mData.Init()
    End Function
  Private Function AddNew() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.AddNew
        AddNew = mData.AddNew
    End Function
    Private Function Update() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Update
        Update = mData.Update
    End Function
    Private Function CancelUpdate() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.CancelUpdate
        CancelUpdate = mData.CancelUpdate()
    End Function
    Private Function Delete() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Delete
        Delete = mData.Delete()
    End Function
    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Move
        Move = mData.Move(off, start)
    End Function
    Private Function FirstRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.FirstRec
        FirstRec = mData.FirstRec
    End Function
    Private Function LastRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LastRec
        LastRec = mData.LastRec
    End Function
    Private Function PrevRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.PrevRec
        PrevRec = mData.PrevRec
    End Function
    Private Function NextRec() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.NextRec
        NextRec = mData.NextRec
    End Function
    Private ReadOnly Property Count() As Integer Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Count
        Get
            Count = mData.Count
        End Get
    End Property
    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Requery
        Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function
    Private Function Find(ByVal vFind As String, Optional ByVal direction As Mellaria.SAF.SAFTypeLibNET.SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Find
        Find = mData.Find(vFind, direction)
    End Function
    Private Function ChangeStructure(ByVal newFields As Mellaria.SAF.SAFTypeLibNET.ISAFFields) As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.ChangeStructure
        ChangeStructure = mData.ChangeStructure(newFields)
    End Function
    Private ReadOnly Property LinkProperty() As Mellaria.SAF.SAFTypeLibNET.ISAFProperty Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.LinkProperty
        Get
            LinkProperty = mData.LinkProperty
        End Get
    End Property
    ''' <summary>
    ''' rows = -1 and the other defaults are passed on as they are; their meaning is left to the
    ''' inner object.
    ''' </summary>
    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.GetRows
        GetRows = mData.GetRows(rows, start, fields, includeBookmarks)

    End Function

    Private ReadOnly Property Fields() As Mellaria.SAF.SAFTypeLibNET.ISAFFields Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Fields
        Get
            Fields = mData.Fields
        End Get
    End Property
    Private Property Field(ByVal pIndex As String) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Field
        Get
            Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)

            ' Non-string object references are assigned directly to the inner object's Field.
            ' Strings are reference types in .NET, so they are excluded explicitly and go down the
            ' value paths. A dotted name with an object value is therefore not split.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            ElseIf InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                ' A dotted name writes into a linked record. Writing by path is
                ' switched on first, and it stays on after this call.
                mData.let_Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                Dim dotPos As Integer
                ' Only the first dot splits the name. "SAFTREE.NAME" gives dotPos 8, Left yields
                ' "SAFTREE" and Mid from 9 yields "NAME"; "A.B.C" passes "B.C" on to the object
                ' found under "A".
                dotPos = InStr(1, pIndex, ".", CompareMethod.Binary)
                Dim obj As ISAFObject
                ' The linked object is read from the first segment and written through, so this
                ' wrapper's own row is not changed by the assignment.
                obj = mData.Field(Left(pIndex, dotPos - 1))
                obj.Field(Mid(pIndex, dotPos + 1)) = Value
            Else
                mData.let_Field(pIndex, Value)
            End If


        End Set
    End Property
    Private Property Order() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Order
        Get
            Order = mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property
    Private Property Filter() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Filter
        Get
            Filter = mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property
    Private Property Query() As String Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Query
        Get
            Query = mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property
    Private ReadOnly Property BOF() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.BOF
        Get
            BOF = mData.BOF
        End Get
    End Property
    Private ReadOnly Property EOF() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.EOF
        Get
            EOF = mData.EOF
        End Get
    End Property
    ''' <summary>
    ''' A failed check returns False and stores the inner error text; when the inner object is valid
    ''' the result is True whether or not it is at EOF.
    ''' </summary>
    Private ReadOnly Property IsValid() As Boolean Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.IsValid
        Get
            Dim res As Boolean
            res = mData.IsValid
            If Not res Then
                ' The error text is copied so that Attributes(SAFErrorDescription) can return it.
                ' It keeps the last failure's text until the next failure overwrites it.
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)
                Return False
            End If
            If mData.EOF Then
                Return True
            End If
            Return res
        End Get
    End Property
    Private Property Bookmark() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Bookmark
        Get
            Bookmark = mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property

    ''' <summary>
    ''' Six indices are answered here and every other index is forwarded. The setter forwards all
    ''' indices, so writing one of the six does not change what this getter returns.
    ''' </summary>
    Private Property Attributes(ByVal index As Mellaria.SAF.SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Attributes
        Get
            Dim params As ISAFParams
            Select Case index
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    ' A new params set is built on each read. It names ID as clustered and primary
                    ' and lists two secondary indexes, each with Field_1 set to its column. These
                    ' names must match the fields in InitFields.
                    params = mSAFConnect.Parent.newISAFParams
                    SAFServFunctions.ParamsValue(params, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(params, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(params, "I_SAFUTrees_IDSAFUSER", "Field_1") = "IDSAFUSER"
                    SAFServFunctions.ParamsValue(params, "I_SAFUTrees_IDSAFTREE", "Field_1") = "IDSAFTREE"
                    Attributes = params
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    ' Returns the text stored by IsValid, not the inner object's current error
                    ' text, so a failure that IsValid never saw is not reported here.
                    Return mErrorDescription
                Case ISAFObjectAttributeEnum.safObjDeleteStructural
                    ' Structural delete and update are reported as off no matter what the inner
                    ' object holds.
                    Return False
                Case ISAFObjectAttributeEnum.safObjUpdateStructural
                    Return False
                Case ISAFObjectAttributeEnum.safObjActiveCard
                    Return 1013
                Case ISAFObjectAttributeEnum.safObjCacheFields
                    Return True
                Case Else
                    Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            ' Uses the same reference test as the Field setter to choose between a direct
            ' assignment and let_Attributes.
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Attributes(index) = Value
            Else
                mData.let_Attributes(index, Value)
            End If
        End Set
    End Property
    Private Property Tag() As Object Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject.Tag
        Get
            Tag = mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value
        End Set
    End Property
    ''' <summary>
    ''' Only the first set creates the inner object. Later sets replace mSAFConnect, but the inner
    ''' object keeps the connection it was given first.
    ''' </summary>
    Private Property SAFConnect As SAFTypeLibNET.ISAFConnect Implements SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFConnect)
            mSAFConnect = Value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl()
                ' The inner object's Parent points back at this wrapper before it is given the
                ' connection and before InitFields runs.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                Call InitFields()
            End If
        End Set
    End Property
    Private Property Parent As SAFTypeLibNET.ISAFObject Implements SAFTypeLibNET.ISAFObject.Parent
        Get
            Parent = mParent
        End Get
        Set(value As SAFTypeLibNET.ISAFObject)
            ' Only stores the value; it is not passed to the inner object.
            mParent = value
        End Set
    End Property

End Class
