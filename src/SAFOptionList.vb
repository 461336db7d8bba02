' Exposes an option-list table to COM clients through ISAFObject by wrapping an inner ISAFObject
' and forwarding most members to it. SAFConnect must be set first: that setter creates the inner
' object, points its Parent back at this instance, and defines the fifteen-field structure and the
' base query. Every member that forwards to mData fails before then. The class adds its own
' behaviour in four places: IsValid blocks edits to system records, Execute builds default
' parameters, Field writes through dotted paths, and Attributes returns fixed dependency, cluster
' and cache settings. Option Compare Text makes the string comparisons in this file
' case-insensitive.
Option Compare Text
Option Explicit On
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib


''' <summary>
''' ClassInterfaceType.None with ISAFObject as the default interface means COM clients see only the
''' ISAFObject members. That is why every member can be Private and still be reachable through the
''' interface.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject))> _
<System.Runtime.InteropServices.ProgId("SAFOptionList_NET.SAFOptionList"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> Public Class SAFOptionList
    Implements ISAFObject
    ''' <summary>
    ''' Connection set through SAFConnect. IsValid, Execute and Attributes read translation,
    ''' diagnostics and parameter factories from its Parent.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner object that does the real data work. It stays Nothing until the first SAFConnect
    ''' assignment, and it is created only once.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Parent as seen by callers of this wrapper. It is stored here and is not passed to mData,
    ''' whose own Parent is this instance.
    ''' </summary>
    Private mParent As ISAFObject
    ''' <summary>
    ''' Holds the last error text, returned through SAFErrorDescription. Only IsValid writes it.
    ''' </summary>
    Private mErrorDescription As String = ""
    ''' <summary>
    ''' Combines the inner object's validation with a rule that rejects records whose SAFIndex
    ''' starts with "SAF", unless the server is in diagnostic mode.
    ''' </summary>
    Private ReadOnly Property IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            ' Starts from the inner result. A later step can only turn it to False, never back to
            ' True.
            IsValid = mData.IsValid
            If IsValid = False Then
                ' Copies the inner object's error text so that SAFErrorDescription on this wrapper
                ' can report it. A valid result leaves any earlier text unchanged.
                mErrorDescription = CStr(mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
            End If
            ' The comparison is case-insensitive under Option Compare Text. For example, " saf_x"
            ' trims to "saf_x", and its first three characters "saf" match "SAF". A DBNull index
            ' skips the check, which avoids a failing CStr conversion.
            If Not IsDBNull(mData.Field("SAFIndex")) AndAlso Left(Trim(CStr(mData.Field("SAFIndex"))), 3) = "SAF" Then
                ' Diagnostic mode on the server lets system records be saved. Without it, the
                ' translated message replaces any error text set just above.
                If Not CBool(mSAFConnect.Parent.Attributes(SAFServerAttributeEnum.SysDiagnostic)) Then
                    mErrorDescription = mSAFConnect.Parent.Translate("Err_SysRecordChange", SAFLanguageEnum.langEnglish, SAFLanguageEnum.SAFLanguageGreek)
                    IsValid = False
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' Forwards a named command to the inner object. If the caller passes no parameter set, one is
    ''' built here. Because params is ByRef, the caller gets that new set back.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        ' A pID given alongside an explicit params object is ignored; only the params contents
        ' reach mData.
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If pID <> 0 Then
                ' Example: Execute("X", , 42) creates a fresh parameter set whose "ID" entry holds
                ' 42. A pID of 0 leaves the new set without an ID.
                ParamsValue(params, "ID", "1") = pID
            End If
        End If
        ' Passes 0 as the ID because any ID has already been placed inside params.
        Execute = mData.Execute(name, params, 0)
    End Function
    ''' <summary>
    ''' Defines the column layout of the inner object. It is called only from the SAFConnect setter,
    ''' once, right after mData is created.
    ''' </summary>
    Private Sub InitFields()
        Dim fld As ISAFField
        With mData.Fields
            ' Clearing first means the structure is always exactly these fifteen fields, in this
            ' order, whatever the inner object held before.
            .Clear()
            ' The one fld variable is reused for each field. Each field must be added with .Add
            ' before newField is called again, or the previous definition would be lost.
            fld = .newField
            With fld
                .Name = "ID"
                .FType = SAFDataType.SAFInteger
                ' ID is the primary key and cannot be changed once set.
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrChangeBlocked) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrCatRequired) = True
                .IndexType = IndexTypeEnum.IndexPrimary
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.SAFByte
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrCatRequired) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "TYPE"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrMultiLangRequired) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "TABLENAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrMultiLangRequired) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "SAFLEVEL"
                .FType = SAFDataType.SAFString
                .Size = 1
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "SAFINDEX"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrMultiLangRequired) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrCatRequired) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "NSORTNO"
                .FType = SAFDataType.SAFInteger
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "NAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrMultiLangRequired) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "MAINCAT"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrMultiLangRequired) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "FILTER"
                .FType = SAFDataType.SAFString
                .Size = 255
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "FIELDNAME"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrMultiLangRequired) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "DESCRIPTION"
                .FType = SAFDataType.SAFMemo
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "DEFAULTVALUE"
                .FType = SAFDataType.SAFString
                .Size = 255
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "CSORTNO"
                .FType = SAFDataType.SAFInteger
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
            fld = .newField
            With fld
                .Name = "CATEGORY"
                .FType = SAFDataType.SAFString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrMultiLangRequired) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFldAttrForeignTable) = True
            End With
            .Add(fld)
        End With
        ' Set after the fields so that the inner object's first load reads the whole table into
        ' the structure defined above.
        mData.Query = "SELECT * FROM SAFOPTIONLIST"
    End Sub

    ''' <summary>
    ''' Fixed type name. It does not depend on mData, so it works even before SAFConnect is set.
    ''' </summary>
    Private ReadOnly Property SAFType() As String Implements ISAFObject.SAFType
        Get
            SAFType = "SAFOptionList"
        End Get
    End Property
    ''' <summary>
    ''' Init through Count and the navigation, query and structure members below only forward to
    ''' mData and return its result unchanged. Any rules they follow belong to the inner object.
    ''' </summary>
    Private Function Init() As Boolean Implements ISAFObject.Init
        Init = mData.Init
    End Function
    Private Function AddNew() As Boolean Implements ISAFObject.AddNew
        AddNew = mData.AddNew
    End Function
    Private Function Update() As Boolean Implements ISAFObject.Update
        Update = mData.Update
    End Function
    Private Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        CancelUpdate = mData.CancelUpdate
    End Function
    Private Function Delete() As Boolean Implements ISAFObject.Delete
        Delete = mData.Delete
    End Function
    ''' <summary>
    ''' A start of Nothing is passed through as is, so the inner object decides what a missing start
    ''' position means.
    ''' </summary>
    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Move = mData.Move(off, start)
    End Function

    Private Function FirstRec() As Boolean Implements ISAFObject.FirstRec
        FirstRec = mData.FirstRec
    End Function
    Private Function LastRec() As Boolean Implements ISAFObject.LastRec
        LastRec = mData.LastRec
    End Function
    Private Function PrevRec() As Boolean Implements ISAFObject.PrevRec
        PrevRec = mData.PrevRec
    End Function
    Private Function NextRec() As Boolean Implements ISAFObject.NextRec
        NextRec = mData.NextRec
    End Function

    Private ReadOnly Property Count() As Integer Implements ISAFObject.Count
        Get
            Count = mData.Count
        End Get
    End Property
    ''' <summary>
    ''' The defaults (memberQuery True, deep and localQuery False) are repeated here. A COM caller
    ''' omitting arguments therefore gets the same behaviour as calling mData directly.
    ''' </summary>
    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function
    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        Find = mData.Find(vFind, direction)
    End Function
    Private Function ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ChangeStructure = mData.ChangeStructure(newFields)
    End Function
    Private ReadOnly Property LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            LinkProperty = mData.LinkProperty
        End Get
    End Property
    ''' <summary>
    ''' rows defaults to -1 and includeBookmarks to True. Both are forwarded without interpretation.
    ''' </summary>
    Private Function GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function
    Private ReadOnly Property Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Fields = mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Reads forward directly to mData. Writes add handling for object values and dotted field
    ''' paths.
    ''' </summary>
    Private Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Field = mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' Object values other than strings are assigned to the named field as they are, with
            ' no path splitting. This applies even if the name contains a dot.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Field(pIndex) = value
            Else
                ' Scalar and string values with a dot in the name are written into a sub-object
                ' held in a field.
                If InStr(1, pIndex, ".") > 0 Then
                    ' Marks the write as one by path. Nothing in this class clears the flag again.
                    mData.Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath) = True
                    ' The name splits only at the first dot. For "ADDR.CITY", pos is 5, the field
                    ' "ADDR" is fetched as a sub-object, and "CITY" receives the value. For
                    ' "A.B.C", the remainder "B.C" goes to the sub-object's own Field setter.
                    Dim pos As Integer = InStr(1, pIndex, ".")
                    ' The field named before the dot must hold an ISAFObject. Any other content
                    ' makes this assignment fail.
                    Dim objStru As ISAFObject = mData.Field(Left(pIndex, pos - 1))
                    objStru.Field(Mid(pIndex, pos + 1)) = value
                Else
                    mData.Field(pIndex) = value
                End If
            End If
        End Set
    End Property

    Private Property Order() As String Implements ISAFObject.Order
        Get
            Order = mData.Order
        End Get
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property
    Private Property Filter() As String Implements ISAFObject.Filter
        Get
            Filter = mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property
    Private Property Query() As String Implements ISAFObject.Query
        Get
            Query = mData.Query
        End Get
        Set(ByVal value As String)
            mData.Query = value
        End Set
    End Property
    Private ReadOnly Property BOF() As Boolean Implements ISAFObject.BOF
        Get
            BOF = mData.BOF
        End Get
    End Property
    Private ReadOnly Property EOF() As Boolean Implements ISAFObject.EOF
        Get
            EOF = mData.EOF
        End Get
    End Property
    Private Property Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Bookmark = mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property
    ''' <summary>
    ''' Answers several attributes from fixed values in this class and forwards every other index to
    ''' mData.
    ''' </summary>
    Private Property Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Dim params As ISAFParams
            Select Case index
                Case ISAFObjectAttributeEnum.SAFOA_DependentObjects
                    ' The bounds 27 and 2 give 28 rows of three columns. Each row holds an object
                    ' type name, a field name and True. Adding a row requires raising the first
                    ' bound as well.
                    Dim DetColl(27, 2)
                    DetColl(0, 0) = "BRAccInf"
                    DetColl(0, 1) = "IDD_GAREGISTER1"
                    DetColl(0, 2) = True
                    DetColl(1, 0) = "BRAccInf"
                    DetColl(1, 1) = "IDC_GAREGISTER1"
                    DetColl(1, 2) = True
                    DetColl(2, 0) = "BRAccInf"
                    DetColl(2, 1) = "IDD_GAREGISTER2"
                    DetColl(2, 2) = True
                    DetColl(3, 0) = "BRAccInf"
                    DetColl(3, 1) = "IDC_GAREGISTER2"
                    DetColl(3, 2) = True
                    DetColl(4, 0) = "BRAccInf"
                    DetColl(4, 1) = "IDD_GAREGISTER3"
                    DetColl(4, 2) = True
                    DetColl(5, 0) = "BRAccInf"
                    DetColl(5, 1) = "IDC_GAREGISTER3"
                    DetColl(5, 2) = True
                    DetColl(6, 0) = "BRAccInf"
                    DetColl(6, 1) = "IDD_GAREGISTER4"
                    DetColl(6, 2) = True
                    DetColl(7, 0) = "BRAccInf"
                    DetColl(7, 1) = "IDC_GAREGISTER4"
                    DetColl(7, 2) = True
                    DetColl(8, 0) = "BRAccInf"
                    DetColl(8, 1) = "IDD_GAREGISTER5"
                    DetColl(8, 2) = True
                    DetColl(9, 0) = "BRAccInf"
                    DetColl(9, 1) = "IDC_GAREGISTER5"
                    DetColl(9, 2) = True
                    DetColl(10, 0) = "BRAccInf"
                    DetColl(10, 1) = "IDGBREGISTER1"
                    DetColl(10, 2) = True
                    DetColl(11, 0) = "BRAccInf"
                    DetColl(11, 1) = "IDGBREGISTER2"
                    DetColl(11, 2) = True
                    DetColl(12, 0) = "BRAccInf"
                    DetColl(12, 1) = "IDGBREGISTER3"
                    DetColl(12, 2) = True
                    DetColl(13, 0) = "BRAccInf"
                    DetColl(13, 1) = "IDGBREGISTER4"
                    DetColl(13, 2) = True
                    DetColl(14, 0) = "BRAccInf"
                    DetColl(14, 1) = "IDGBREGISTER5"
                    DetColl(14, 2) = True
                    DetColl(15, 0) = "BRAccInf"
                    DetColl(15, 1) = "IDD_DRSTORE"
                    DetColl(15, 2) = True
                    DetColl(16, 0) = "BRAccInf"
                    DetColl(16, 1) = "IDC_DRSTORE"
                    DetColl(16, 2) = True
                    DetColl(17, 0) = "BRAccInf"
                    DetColl(17, 1) = "IDC_GRDEPARTMENT"
                    DetColl(17, 2) = True
                    DetColl(18, 0) = "BRAccInf"
                    DetColl(18, 1) = "IDD_GRDEPARTMENT"
                    DetColl(18, 2) = True
                    DetColl(19, 0) = "BRAccInf"
                    DetColl(19, 1) = "IDC_GRPROJECT"
                    DetColl(19, 2) = True
                    DetColl(20, 0) = "BRAccInf"
                    DetColl(20, 1) = "IDD_GRPROJECT"
                    DetColl(20, 2) = True
                    DetColl(21, 0) = "BRAccInf"
                    DetColl(21, 1) = "IDC_GRCOMPANY"
                    DetColl(21, 2) = True
                    DetColl(22, 0) = "BRAccInf"
                    DetColl(22, 1) = "IDD_GRCOMPANY"
                    DetColl(22, 2) = True
                    DetColl(23, 0) = "BRAccInf"
                    DetColl(23, 1) = "IDC_ACCOUNT"
                    DetColl(23, 2) = True
                    DetColl(24, 0) = "BRAccInf"
                    DetColl(24, 1) = "IDD_ACCOUNT"
                    DetColl(24, 2) = True
                    DetColl(25, 0) = "BRAccInf"
                    DetColl(25, 1) = "IDWORKER"
                    DetColl(25, 2) = True
                    DetColl(26, 0) = "BRAccInf"
                    DetColl(26, 1) = "IDGRTAX"
                    DetColl(26, 2) = True
                    DetColl(27, 0) = "BRAccInf"
                    DetColl(27, 1) = "IDGRARTICLE"
                    DetColl(27, 2) = True
                    Attributes = DetColl
                ' A new parameter set is built on each read, naming "ID" as both the clustered and
                ' the primary key. This matches the primary index declared in InitFields.
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    params = mSAFConnect.Parent.newISAFParams
                    ParamsValue(params, "Clustered") = "ID"
                    ParamsValue(params, "Primary") = "ID"
                    Attributes = params
                ' Returns the text kept by IsValid, not the inner object's error, so it reflects
                ' the last IsValid call on this wrapper.
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    Attributes = mErrorDescription
                Case ISAFObjectAttributeEnum.SAFAttrCacheChilds
                    Attributes = False
                Case ISAFObjectAttributeEnum.SAFAttrDelRecursive
                    Attributes = False
                ' A fixed value returned without any conversion.
                Case ISAFObjectAttributeEnum.SAFAttrCacheTimeout
                    Attributes = 3020
                Case ISAFObjectAttributeEnum.SAFAttrLookupCaching
                    Attributes = True
                ' Indexes not listed above, including SAFOA_LetFieldByPath set by the Field
                ' setter, are read from the inner object.
                Case Else
                    Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
            ' Both branches forward every attribute write to the inner object. Writes never change
            ' the fixed values returned by the getter.
            If IsReference(value) AndAlso Not TypeOf value Is String Then
                mData.Attributes(index) = value
            Else
                mData.Attributes(index) = value
            End If
        End Set
    End Property
    Private Property Tag() As Object Implements ISAFObject.Tag
        Get
            Tag = mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning the connection is the required first call. The first assignment also builds the
    ''' inner object.
    ''' </summary>
    Private Property SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            SAFConnect = mSAFConnect
        End Get
        Set(ByVal value As ISAFConnect)
            mSAFConnect = value
            ' Later assignments replace only this object's connection. The inner object keeps the
            ' connection it received the first time.
            If mData Is Nothing Then
                ' mData.Parent is set to Me before InitFields runs, so the inner object knows its
                ' wrapper while the structure is being defined.
                mData = mSAFConnect.GetISAFObjectImpl
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored locally for callers. It has no effect on mData.
    ''' </summary>
    Private Property Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            Parent = mParent
        End Get
        Set(ByVal value As ISAFObject)
            mParent = value
        End Set
    End Property

End Class
