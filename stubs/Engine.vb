' Stand-in for the framework's record engine (the ISAFObject that a connection's GetISAFObjectImpl
' gives): rows of its query read into memory, edits buffered and written with parameters, link
' fields read as objects, and the table made from its fields.

Namespace Mellaria.SAF.SAFHost

    Public Class SAFObjectImpl
        Implements ISAFObject

        Private Enum EditMode
            None
            Edit
            AddNew
        End Enum

        Private mConnect As SAFConnection
        Private mParent As ISAFObject
        Private ReadOnly mType As String
        Private mFields As ISAFFields = New SAFFields
        Private ReadOnly mLinkProperty As ISAFProperty = New SAFProperty
        Private mRows As New List(Of Dictionary(Of String, Object))
        Private mPos As Integer
        Private mMode As EditMode
        Private ReadOnly mBuffer As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mLinks As New Dictionary(Of String, ISAFObject)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mAttributes As New Dictionary(Of ISAFObjectAttributeEnum, Object)

        Friend Sub New(ByVal pConnect As SAFConnection, Optional ByVal pType As String = "")
            mConnect = pConnect
            mType = pType
        End Sub

        Public Property Query As String = "" Implements ISAFObject.Query
        Public Property Filter As String = "" Implements ISAFObject.Filter
        Public Property Order As String = "" Implements ISAFObject.Order
        Public Property Tag As Object Implements ISAFObject.Tag

        ''' <summary>The type of the class that owns this engine (its Parent), else the type it was made for.</summary>
        Public ReadOnly Property SAFType As String Implements ISAFObject.SAFType
            Get
                Return If(mParent Is Nothing, mType, mParent.SAFType)
            End Get
        End Property

        Private ReadOnly Property Table As String
            Get
                Return Quote(SAFType)
            End Get
        End Property

        ''' <summary>What the engine reads: its Query, else its table.</summary>
        Private ReadOnly Property Source As String
            Get
                Return If(Query = "", Table, "(" & Query & ")")
            End Get
        End Property

        Public Property SAFConnect As ISAFConnect Implements ISAFObject.SAFConnect
            Get
                Return mConnect
            End Get
            Set(ByVal pValue As ISAFConnect)
                mConnect = DirectCast(pValue, SAFConnection)
            End Set
        End Property

        Public Property Parent As ISAFObject Implements ISAFObject.Parent
            Get
                Return mParent
            End Get
            Set(ByVal pValue As ISAFObject)
                mParent = pValue
            End Set
        End Property

        Public ReadOnly Property Fields As ISAFFields Implements ISAFObject.Fields
            Get
                Return mFields
            End Get
        End Property

        Public ReadOnly Property LinkProperty As ISAFProperty Implements ISAFObject.LinkProperty
            Get
                Return mLinkProperty
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean Implements ISAFObject.IsValid
            Get
                Return True
            End Get
        End Property

        ''' <summary>Kept as set; SAFEdit and SAFAddNew tell whether an edit or a new record waits for Update.</summary>
        Public Property Attributes(ByVal pIndex As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
            Get
                If pIndex = ISAFObjectAttributeEnum.SAFEdit Then Return mMode = EditMode.Edit
                If pIndex = ISAFObjectAttributeEnum.SAFAddNew Then Return mMode = EditMode.AddNew
                Dim vValue As Object = Nothing
                mAttributes.TryGetValue(pIndex, vValue)
                Return vValue
            End Get
            Set(ByVal pValue As Object)
                mAttributes(pIndex) = pValue
            End Set
        End Property

        Public ReadOnly Property Count As Integer Implements ISAFObject.Count
            Get
                Return mRows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean Implements ISAFObject.BOF
            Get
                Return mMode <> EditMode.AddNew AndAlso (mPos < 0 OrElse mRows.Count = 0)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean Implements ISAFObject.EOF
            Get
                Return mMode <> EditMode.AddNew AndAlso mPos >= mRows.Count
            End Get
        End Property

        Private ReadOnly Property OnRecord As Boolean
            Get
                Return mPos >= 0 AndAlso mPos < mRows.Count
            End Get
        End Property

        ''' <summary>A stored value of the current record (an edit not yet saved included; a stored
        ''' NULL is DBNull), or the linked object of a link field.</summary>
        Public Property Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
            Get
                Dim vField As ISAFField = mFields(pIndex)
                If vField IsNot Nothing AndAlso vField.LinkObject <> "" Then Return Linked(vField)
                Dim vValue As Object = Nothing
                If mMode <> EditMode.None AndAlso mBuffer.TryGetValue(pIndex, vValue) Then Return vValue
                If mMode = EditMode.AddNew OrElse Not OnRecord Then Return Nothing
                If mRows(mPos).TryGetValue(pIndex, vValue) AndAlso vValue Is Nothing Then Return DBNull.Value
                If vField IsNot Nothing AndAlso TypeOf vValue Is String AndAlso Kind(vField) = "DATETIME" Then
                    Return Date.Parse(CStr(vValue), CultureInfo.InvariantCulture)
                End If
                Return vValue
            End Get
            Set(ByVal pValue As Object)
                If TypeOf pValue Is ISAFObject Then
                    mLinks(pIndex) = DirectCast(pValue, ISAFObject)
                    Return
                End If
                If mFields.Count > 0 AndAlso mFields(pIndex) Is Nothing Then
                    Throw New ArgumentException("No field " & pIndex & " in " & SAFType)
                End If
                If mMode = EditMode.None Then mMode = If(OnRecord, EditMode.Edit, EditMode.AddNew)
                mBuffer(pIndex) = pValue
            End Set
        End Property

        ''' <summary>The object of LinkObject, read with LinkQuery whose &lt;?&gt; is this record's
        ''' field named by LinkProperty.Value; kept until the record changes.</summary>
        Private Function Linked(ByVal pField As ISAFField) As ISAFObject
            Dim vLinked As ISAFObject = Nothing
            If mLinks.TryGetValue(pField.Name, vLinked) Then Return vLinked
            Dim vKey As Object = Field(CStr(pField.LinkProperty.Value))
            vLinked = CType(mConnect.Parent, SAFServer).NewObject(pField.LinkObject)
            vLinked.Filter = pField.LinkQuery.Replace("<?>", If(IsNumeric(vKey), CLng(vKey).ToString(CultureInfo.InvariantCulture), "NULL"))
            vLinked.Init()
            mLinks(pField.Name) = vLinked
            Return vLinked
        End Function

        Public Function Init() As Boolean Implements ISAFObject.Init
            Return Requery()
        End Function

        Public Function Requery(Optional ByVal pMemberQuery As Boolean = True, Optional ByVal pDeep As Boolean = False, Optional ByVal pLocalQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
            Dim vSQL As String = "SELECT * FROM " & Source
            If Filter <> "" Then vSQL &= " WHERE " & Filter
            If Order <> "" Then vSQL &= " ORDER BY " & Order
            mRows = mConnect.Read(vSQL)
            Return MoveTo(0)
        End Function

        ''' <summary>Starts a new record; a field with a DefaultValue gets it as the database works it out.</summary>
        Public Function AddNew() As Boolean Implements ISAFObject.AddNew
            MoveTo(mPos)
            mMode = EditMode.AddNew
            For i As Integer = 0 To mFields.Count - 1
                Dim vField As ISAFField = mFields(i)
                If vField.DefaultValue <> "" Then mBuffer(vField.Name) = mConnect.Read("SELECT " & vField.DefaultValue & " AS V")(0)("V")
            Next
            Return True
        End Function

        Public Function CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
            mMode = EditMode.None
            mBuffer.Clear()
            Return True
        End Function

        ''' <summary>Saves this record (INSERT or UPDATE, read back) and the linked objects that
        ''' wait for Update: an outward link (matched on the linked ID) first, a new one giving its
        ''' ID to this record's key field; an inward one after, a new one taking this record's key.</summary>
        Public Function Update() As Boolean Implements ISAFObject.Update
            SaveLinks(True)
            If mMode <> EditMode.None Then
                Dim vNames As List(Of String) = mBuffer.Keys.ToList()
                Dim vValues As Object() = vNames.Select(Function(n) ToDb(mBuffer(n))).ToArray()
                Dim vID As Object
                If mMode = EditMode.AddNew Then
                    mConnect.Run("INSERT INTO " & Table & If(vNames.Count = 0, " DEFAULT VALUES", " (" & String.Join(", ", vNames.Select(AddressOf Quote)) &
                        ") VALUES (" & String.Join(", ", vNames.Select(Function(n, i) "@p" & i)) & ")"), vValues)
                    vID = mConnect.Read("SELECT last_insert_rowid() AS ID")(0)("ID")
                    mRows.Add(Nothing)
                    mPos = mRows.Count - 1
                Else
                    vID = mRows(mPos)("ID")
                    If vNames.Count > 0 Then
                        mConnect.Run("UPDATE " & Table & " SET " & String.Join(", ", vNames.Select(Function(n, i) Quote(n) & "=@p" & i)) &
                            " WHERE ID=@p" & vNames.Count, vValues.Append(vID).ToArray())
                    End If
                End If
                mRows(mPos) = mConnect.Read("SELECT * FROM " & Table & " WHERE ID=@p0", vID)(0)
                mMode = EditMode.None
                mBuffer.Clear()
            End If
            SaveLinks(False)
            Return True
        End Function

        Private Sub SaveLinks(ByVal pOutward As Boolean)
            For Each vName As String In mLinks.Keys.ToList()
                Dim vLinked As ISAFObject = mLinks(vName)
                Dim vField As ISAFField = mFields(vName)
                If vField Is Nothing OrElse String.Equals(vField.LinkProperty.Name, "ID", StringComparison.OrdinalIgnoreCase) <> pOutward Then Continue For
                Dim vNew As Boolean = CBool(If(vLinked.Attributes(ISAFObjectAttributeEnum.SAFAddNew), False))
                If Not vNew AndAlso Not CBool(If(vLinked.Attributes(ISAFObjectAttributeEnum.SAFEdit), False)) Then Continue For
                If vNew AndAlso Not pOutward Then vLinked.Field(vField.LinkProperty.Name) = Field(CStr(vField.LinkProperty.Value))
                vLinked.Update()
                If vNew AndAlso pOutward Then Field(CStr(vField.LinkProperty.Value)) = vLinked.Field("ID")
            Next
        End Sub

        Public Function Delete() As Boolean Implements ISAFObject.Delete
            If Not OnRecord Then Return False
            mConnect.Run("DELETE FROM " & Table & " WHERE ID=@p0", mRows(mPos)("ID"))
            mRows.RemoveAt(mPos)
            MoveTo(mPos)
            Return True
        End Function

        Private Function MoveTo(ByVal pPos As Integer) As Boolean
            mPos = Math.Max(-1, Math.Min(pPos, mRows.Count))
            mMode = EditMode.None
            mBuffer.Clear()
            mLinks.Clear()
            Return OnRecord
        End Function

        Public Function Move(ByVal pOff As Integer, Optional ByVal pStart As Object = Nothing) As Boolean Implements ISAFObject.Move
            Return MoveTo(If(pStart Is Nothing, mPos, CInt(pStart)) + pOff)
        End Function

        Public Function FirstRec() As Boolean Implements ISAFObject.FirstRec
            Return MoveTo(0)
        End Function

        Public Function LastRec() As Boolean Implements ISAFObject.LastRec
            Return MoveTo(mRows.Count - 1)
        End Function

        Public Function PrevRec() As Boolean Implements ISAFObject.PrevRec
            Return MoveTo(mPos - 1)
        End Function

        Public Function NextRec() As Boolean Implements ISAFObject.NextRec
            Return MoveTo(mPos + 1)
        End Function

        Public Property Bookmark As Object Implements ISAFObject.Bookmark
            Get
                Return mPos
            End Get
            Set(ByVal pValue As Object)
                MoveTo(CInt(pValue))
            End Set
        End Property

        ''' <summary>From the current record on, the first whose ID the condition selects.</summary>
        Public Function Find(ByVal pFind As String, Optional ByVal pDirection As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
            Dim vIDs As New HashSet(Of Object)(mConnect.Read("SELECT ID FROM " & Source & " WHERE " & pFind).Select(Function(r) r("ID")))
            For i As Integer = Math.Max(mPos, 0) To mRows.Count - 1
                If vIDs.Contains(mRows(i)("ID")) Then Return MoveTo(i)
            Next
            Return MoveTo(mRows.Count)
        End Function

        Public Function ChangeStructure(ByVal pFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
            mFields = pFields
            Return True
        End Function

        ''' <summary>Values by column and row, from pStart (else the current record) on; the
        ''' current record moves past them.</summary>
        Public Function GetRows(Optional ByVal pRows As Integer = -1, Optional ByVal pStart As Object = Nothing, Optional ByVal pFields As Object = Nothing, Optional ByVal pIncludeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
            Dim vFrom As Integer = If(pStart Is Nothing, Math.Max(mPos, 0), CInt(pStart))
            Dim vCount As Integer = Math.Max(0, mRows.Count - vFrom)
            If pRows >= 0 Then vCount = Math.Min(pRows, vCount)
            Dim vNames As String() = If(TypeOf pFields Is String, {CStr(pFields)}, If(CType(pFields, String()), If(vCount = 0, {}, mRows(vFrom).Keys.ToArray())))
            Dim vResult(vNames.Length - 1, vCount - 1) As Object
            For r As Integer = 0 To vCount - 1
                For c As Integer = 0 To vNames.Length - 1
                    vResult(c, r) = mRows(vFrom + r)(vNames(c))
                Next
            Next
            MoveTo(vFrom + vCount)
            Return vResult
        End Function

        ''' <summary>UpdateTableStruc makes the table from the fields that are not links (ID the
        ''' key) or adds the missing columns; GetFilterSelect gives the SQL of the IDs that the
        ''' params' Filter selects.</summary>
        Public Function Execute(ByVal pName As String, Optional ByRef pParams As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
            Select Case pName.ToUpperInvariant()
                Case "UPDATETABLESTRUC"
                    Dim vExisting As New HashSet(Of String)(mConnect.Read("SELECT name FROM pragma_table_info(@p0)", SAFType).Select(Function(r) CStr(r("name"))), StringComparer.OrdinalIgnoreCase)
                    Dim vColumns As New List(Of String)
                    For i As Integer = 0 To mFields.Count - 1
                        Dim vField As ISAFField = mFields(i)
                        If vField.LinkObject <> "" OrElse vField.Name.Equals("ID", StringComparison.OrdinalIgnoreCase) Then Continue For
                        If Not vExisting.Contains(vField.Name) Then vColumns.Add(Quote(vField.Name) & " " & Kind(vField) & If(vField.DefaultValue = "", "", " DEFAULT (" & vField.DefaultValue & ")"))
                    Next
                    If vExisting.Count = 0 Then
                        mConnect.Run("CREATE TABLE " & Table & " (" & String.Join(", ", vColumns.Prepend("ID INTEGER PRIMARY KEY")) & ")")
                    Else
                        vColumns.ForEach(Sub(c) mConnect.Run("ALTER TABLE " & Table & " ADD COLUMN " & c))
                    End If
                    Return True
                Case "GETFILTERSELECT"
                    Return "SELECT ID FROM " & Table & " WHERE " & CStr(pParams.Value("Filter"))
            End Select
            Return Nothing
        End Function

        ''' <summary>The column type of a field's kind of SAFDataType.</summary>
        Private Shared Function Kind(ByVal pField As ISAFField) As String
            Select Case CInt(pField.FType)
                Case 200 To 299 : Return "INTEGER"
                Case 300 To 399 : Return "DATETIME"
                Case 400 To 499 : Return "BLOB"
                Case Else : Return "TEXT"
            End Select
        End Function

        Private Shared Function Quote(ByVal pName As String) As String
            Return "[" & pName.Replace("]", "]]") & "]"
        End Function

        Private Shared Function ToDb(ByVal pValue As Object) As Object
            If TypeOf pValue Is Date Then Return CDate(pValue).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf pValue Is Boolean Then Return If(CBool(pValue), 1, 0)
            Return pValue
        End Function
    End Class

    Public Class SAFFields
        Implements ISAFFields

        Private ReadOnly mList As New List(Of ISAFField)

        Public ReadOnly Property Count As Integer Implements ISAFFields.Count
            Get
                Return mList.Count
            End Get
        End Property

        ''' <summary>By position, or by name in any case (Nothing where there is none).</summary>
        Default Public ReadOnly Property Item(ByVal pIndex As Object) As ISAFField Implements ISAFFields.Item
            Get
                If TypeOf pIndex Is String Then Return mList.Find(Function(f) String.Equals(f.Name, CStr(pIndex), StringComparison.OrdinalIgnoreCase))
                Return mList(CInt(pIndex))
            End Get
        End Property

        Public Sub Clear() Implements ISAFFields.Clear
            mList.Clear()
        End Sub

        Public Function newField() As ISAFField Implements ISAFFields.newField
            Return New SAFField
        End Function

        Public Sub Add(ByVal pField As ISAFField) Implements ISAFFields.Add
            mList.Add(pField)
        End Sub
    End Class

    Public Class SAFField
        Implements ISAFField

        Private ReadOnly mAttributes As New Dictionary(Of ISAFFieldAttributeEnum, Object)

        Public Property Name As String = "" Implements ISAFField.Name
        Public Property FType As SAFDataType Implements ISAFField.FType
        Public Property Size As Integer Implements ISAFField.Size
        Public Property DefaultValue As String = "" Implements ISAFField.DefaultValue
        Public Property IndexType As IndexTypeEnum Implements ISAFField.IndexType
        Public Property LinkObject As String = "" Implements ISAFField.LinkObject
        Public Property LinkAttributes As LinkAttributeEnum Implements ISAFField.LinkAttributes
        Public Property LinkQuery As String = "" Implements ISAFField.LinkQuery
        Public ReadOnly Property LinkProperty As ISAFProperty = New SAFProperty Implements ISAFField.LinkProperty

        Public Property Attributes(ByVal pIndex As ISAFFieldAttributeEnum) As Object Implements ISAFField.Attributes
            Get
                Dim vValue As Object = Nothing
                mAttributes.TryGetValue(pIndex, vValue)
                Return vValue
            End Get
            Set(ByVal pValue As Object)
                mAttributes(pIndex) = pValue
            End Set
        End Property
    End Class

    Public Class SAFProperty
        Implements ISAFProperty

        Public Property Name As String = "" Implements ISAFProperty.Name
        Public Property Value As Object Implements ISAFProperty.Value
    End Class

End Namespace
