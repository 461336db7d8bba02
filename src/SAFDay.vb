' Keeps a SAFDay table with one row per calendar day, its week number and its weekday, and exposes
' it to COM clients as an ISAFObject. Almost every interface member is forwarded to an inner
' generic object obtained from the connection, which holds the field layout and the recordset.
' Only error text, a few attributes and the table rebuild are handled here. SAFConnect must be
' assigned before anything else, because that is where the inner object is created and its fields
' defined. Option Compare Text makes the string comparisons below case-insensitive, including the
' Action check and the Select Case on name.
Option Compare Text

Imports Mellaria.SAF.ServFunctions

''' <summary>
''' COM clients create the class through the ProgId and get ISAFObject as its default interface;
''' ClassInterfaceType.None stops a separate class interface from being generated.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("SAFDay_NET.SAFDay")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(Mellaria.SAF.SAFTypeLibNET.ISAFObject))> _
Public Class SAFDay
    Implements Mellaria.SAF.SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Connection set through SAFConnect; it supplies options, SQL execution, parameter objects and
    ''' read-only recordsets.
    ''' </summary>
    Private mSAFConnect As SAFTypeLibNET.ISAFConnect
    ''' <summary>
    ''' Inner object that most members forward to; it is Nothing until SAFConnect is first assigned,
    ''' so those members cannot be used before then.
    ''' </summary>
    Private mData As SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Stored and returned by Parent only; the inner object is given this instance as its parent
    ''' instead.
    ''' </summary>
    Private mParent As Mellaria.SAF.SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Filled by IsValid when the inner object reports itself invalid, and returned through
    ''' Attributes(SAFErrorDescription); it stays empty until then.
    ''' </summary>
    Private mErrorDescription As String = ""

#Region "ISAFObject Core Implementation"

    ''' <summary>
    ''' Rebuilds the day table when Action is "Update_View" and the stored range or the
    ''' LastStrucChange option says it is stale. It then hands the call to the inner object's own
    ''' UpdateTableStruc; for any other Action only that last step happens.
    ''' </summary>
    Public Function UpdateTableStruc(ByRef params As SAFParamsTypeLib.ISAFParams) As Object

        Dim curDate As Date
        Dim i As Integer, lastStrucChange As Integer
        Dim tmpRS As SAFTypeLibNET.ISAFObject

        ' Read from the Database section of the options, with 0 when the option is missing; a
        ' value of 0 leads to a rebuild below.
        lastStrucChange = mSAFConnect.GetOption(0, "Database", "LastStrucChange", 0, False)


        If CStr(SAFServFunctions.ParamsValue(params, "Action")) = "Update_View" Then

            ' Only the newest stored date is needed to tell whether the table already reaches the
            ' end of the range.
            tmpRS = mSAFConnect.Parent.InitObject("SELECT MAX(SAFDate) AS MxDate FROM SAFDay", "", "", "", SAFTypeLibNET.SAFRecordSetType.SAFRecordSetReadOnly)

            If Not tmpRS.EOF Then

                ' A zero option overrides any stored date with the sentinel, which is
                ' Date.FromOADate(0); otherwise a non-null maximum is used, and a null one from an
                ' empty table leaves curDate at its default.
                If lastStrucChange = 0 Then
                    curDate = #12/30/1899#
                ElseIf Not IsDBNull(tmpRS.Field("MxDate")) Then
                    curDate = tmpRS.Field("MxDate")
                End If

            End If
            ' Releases the read-only recordset before the table is deleted and refilled.
            tmpRS = Nothing

            ' Rebuild when the sentinel is set, when the newest stored day is before 01-01-2050,
            ' or when LastStrucChange is below 41093. If the recordset was at EOF or the table is
            ' empty, curDate keeps the Date default of 01-01-0001, which is before 2050, so that
            ' also rebuilds.
            If curDate = #12/30/1899# Or curDate < #1/1/2050# Or lastStrucChange < 41093 Then

                ' Every row is removed first, so the inserts below cannot collide with the unique
                ' index on SAFDATE.
                mSAFConnect.ExecuteSQL("DELETE FROM SAFDay", SAFTypeLibNET.SQLExecuteEnum.SQLExecuteNormal)
                ' The counter is an OLE Automation date serial, converted by Date.FromOADate and
                ' SQLDate; consecutive integers are consecutive days.
                i = 32874 '01-01-1990
                ' The bound is inclusive, so 54789 - 32874 + 1 = 21916 rows are written and the
                ' newest stored date is exactly 01-01-2050. On the next call the curDate < 2050
                ' test is false, and only the option checks can force another rebuild.
                Do While i <= 54789 '01-01-2050

                    ' WeekNum counts weeks starting on Monday, and week 1 is the first week with
                    ' at least four days in the new year; CWeekDay counts from Monday, so Monday
                    ' is 1 and Sunday is 7.
                    mSAFConnect.ExecuteSQL("INSERT INTO SAFDay " & "([SAFDate], [WeekNum], [CWeekDay]) " & "VALUES (" & _
                        SAFServFunctions.SQLDate(i, False, True) & ", " & _
                        CStr(DatePart(DateInterval.WeekOfYear, Date.FromOADate(i), FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)) & ", " & _
                        Weekday(Date.FromOADate(i), FirstDayOfWeek.Monday) & ")", SAFTypeLibNET.SQLExecuteEnum.SQLExecuteNormal)

                    ' True for serials divisible by 100, which happens 219 times over the full
                    ' range, from 32900 to 54700.
                    If i Mod 100 = 0 Then
                        tmpRS = mSAFConnect.Parent.InitObject("SELECT TOP 1 ID FROM SAFDay", "", "", "", SAFTypeLibNET.SAFRecordSetType.SAFRecordSetReadOnly)
                        tmpRS = Nothing 'A cheap way to flush modifications to the HD
                    End If

                    i = i + 1
                Loop

            End If

        End If

        ' Runs whether or not the rebuild happened, and receives the caller's params unchanged.
        Return mData.Execute("UpdateTableStruc", params, 0)

    End Function
#End Region

#Region "ISAFObject Properties"
    ''' <summary>
    ''' Defines the five columns of the day table on the inner object and points its query at the
    ''' whole table; the SAFConnect setter calls it once, when the inner object is created.
    ''' </summary>
    Private Sub InitFields()
        Dim f As SAFTypeLibNET.ISAFField
        Dim flds As SAFTypeLibNET.ISAFFields


        flds = mData.Fields
        ' Clearing first means the list holds exactly the fields added below.
        flds.Clear()
        ' Each field is created by the collection and fully configured before it is added.
        f = flds.newField()
        With f
            .Name = "ID"
            .FType = SAFTypeLibNET.SAFDataType.SAFLongDataType
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldPrimaryKey) = True
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldHidden) = True

            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexPrimary

        End With

        ' ID is the hidden long primary key; ClusterSettings reports it as both the clustered and
        ' the primary index.
        flds.Add(f)

        f = flds.newField()
        With f
            .Name = "SYS_FLAGS"
            .FType = SAFTypeLibNET.SAFDataType.SAFSmallIntDataType
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldHidden) = True

        End With

        ' SYS_FLAGS is hidden, and the rebuild does not write it.
        flds.Add(f)

        f = flds.newField()
        With f
            .Name = "WEEKNUM"
            .FType = SAFTypeLibNET.SAFDataType.SAFSmallIntDataType
            'acum le punem vizibile, ca sa le setam din projectDefault!
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldReadOnly) = True

        End With

        ' WEEKNUM, SAFDATE and CWEEKDAY are the three columns the rebuild fills, and they are
        ' read-only through this object.
        flds.Add(f)

        f = flds.newField()
        With f
            .Name = "SAFDATE"
            .FType = SAFTypeLibNET.SAFDataType.SAFDateDataType
            'acum le punem vizibile, ca sa le setam din projectDefault!
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
            ' The unique index means the table holds at most one row per date. The
            ' SAFOA_ClusterSettings attribute reports the same index.
            .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexUnique
        End With

        flds.Add(f)

        f = flds.newField()
        With f
            .Name = "CWEEKDAY"
            .FType = SAFTypeLibNET.SAFDataType.SAFSmallIntDataType
            'acum le punem vizibile, ca sa le setam din projectDefault!
            .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.SAFFieldReadOnly) = True
        End With

        flds.Add(f)

        ' The query has no filter, so a requery loads every stored day.
        mData.Query = "SELECT * FROM SAFDAY"

    End Sub

    ''' <summary>
    ''' Type name reported for this object.
    ''' </summary>
    Private ReadOnly Property SAFType() As String Implements SAFTypeLibNET.ISAFObject.SAFType
        Get
            SAFType = "SAFDay"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The members from here on forward straight to the inner object and return its result unless
    ''' noted.
    ''' </summary>
    Private Function Init() As Boolean Implements SAFTypeLibNET.ISAFObject.Init
        Init = mData.Init
    End Function

    Private Function AddNew() As Boolean Implements SAFTypeLibNET.ISAFObject.AddNew
        Dim res As Boolean

        res = mData.AddNew

        AddNew = res
    End Function

    Private Function Update() As Boolean Implements SAFTypeLibNET.ISAFObject.Update
        Dim res As Boolean

        res = mData.Update
        Update = res
    End Function

    Private Function CancelUpdate() As Boolean Implements SAFTypeLibNET.ISAFObject.CancelUpdate
        CancelUpdate = mData.CancelUpdate
    End Function

    Private Function Delete() As Boolean Implements SAFTypeLibNET.ISAFObject.Delete
        Delete = mData.Delete

    End Function

    Private Function Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements SAFTypeLibNET.ISAFObject.Move
        Move = mData.Move(off, start)
    End Function

    Private Function FirstRec() As Boolean Implements SAFTypeLibNET.ISAFObject.FirstRec
        FirstRec = mData.FirstRec
    End Function

    Private Function LastRec() As Boolean Implements SAFTypeLibNET.ISAFObject.LastRec
        LastRec = mData.LastRec
    End Function

    Private Function PrevRec() As Boolean Implements SAFTypeLibNET.ISAFObject.PrevRec
        PrevRec = mData.PrevRec
    End Function

    Private Function NextRec() As Boolean Implements SAFTypeLibNET.ISAFObject.NextRec
        NextRec = mData.NextRec
    End Function

    Private ReadOnly Property Count() As Integer Implements SAFTypeLibNET.ISAFObject.Count
        Get
            Count = mData.Count
        End Get
    End Property

    Private Function Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements SAFTypeLibNET.ISAFObject.Requery
        Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function



    Private Function Find(ByVal vFind As String, Optional ByVal direction As SAFTypeLibNET.SAFFindDirectionEnum = SAFTypeLibNET.SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements SAFTypeLibNET.ISAFObject.Find
        Find = mData.Find(vFind, direction)
    End Function

    Private Function ChangeStructure(ByVal newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements SAFTypeLibNET.ISAFObject.ChangeStructure
        ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property LinkProperty() As Mellaria.SAF.SAFTypeLibNET.ISAFProperty Implements SAFTypeLibNET.ISAFObject.LinkProperty
        Get
            LinkProperty = mData.LinkProperty
        End Get
    End Property

    Private Function GetRows(Optional ByVal rows As Integer = (-1), Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements SAFTypeLibNET.ISAFObject.GetRows
        GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property Fields() As SAFTypeLibNET.ISAFFields Implements SAFTypeLibNET.ISAFObject.Fields
        Get
            Fields = mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' Reading forwards directly; writing chooses a path by the kind of value and the shape of the
    ''' name.
    ''' </summary>
    Private Property Field(ByVal pIndex As String) As Object Implements SAFTypeLibNET.ISAFObject.Field
        Get
            Field = mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            Dim pos As Integer
            Dim tmpObj As SAFTypeLibNET.ISAFObject

            ' A non-string object is assigned by reference through the Field property, and any dot
            ' in the name is ignored; strings and plain values continue below.
            If IsReference(Value) Then
                If Not TypeOf Value Is String Then
                    mData.Field(pIndex) = Value
                    Exit Property
                End If
            End If

            ' Only the first dot splits the name: for "Owner.Code.Name" the inner field "Owner"
            ' receives the path "Code.Name".
            pos = InStr(1, pIndex, ".")

            If pos > 0 Then
                ' This attribute remains set on mData after this call.
                mData.let_Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                ' The field before the dot has to hold an object, because the rest of the path is
                ' set on it.
                tmpObj = mData.Field(Left(pIndex, pos - 1))
                tmpObj.Field(Mid(pIndex, pos + 1)) = Value
            Else
                ' Without a dot, the value is set on the inner object by value.
                mData.let_Field(pIndex, Value)
            End If
        End Set
    End Property

    Private Property Order() As String Implements SAFTypeLibNET.ISAFObject.Order
        Get
            Order = mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property

    Private Property Filter() As String Implements SAFTypeLibNET.ISAFObject.Filter
        Get
            Filter = mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property

    Private Property Query() As String Implements SAFTypeLibNET.ISAFObject.Query
        Get
            Query = mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property

    Private ReadOnly Property BOF() As Boolean Implements SAFTypeLibNET.ISAFObject.BOF
        Get
            BOF = mData.BOF
        End Get
    End Property

    Private ReadOnly Property EOF() As Boolean Implements SAFTypeLibNET.ISAFObject.EOF
        Get
            EOF = mData.EOF
        End Get
    End Property

    ''' <summary>
    ''' When mData is invalid, its last error is copied here so that Attributes(SAFErrorDescription)
    ''' can return it.
    ''' </summary>
    Private ReadOnly Property IsValid() As Boolean Implements SAFTypeLibNET.ISAFObject.IsValid
        Get
            Dim res As Boolean

            ' An invalid inner object yields False; otherwise the result is True whether or not
            ' the recordset is at EOF.
            res = mData.IsValid

            If res = False Then
                mErrorDescription = mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription)
                IsValid = False
                Exit Property
            End If

            If mData.EOF Then IsValid = True : Exit Property
            IsValid = res
        End Get

    End Property

    Private Property Bookmark() As Object Implements SAFTypeLibNET.ISAFObject.Bookmark
        Get
            Bookmark = mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property

    ''' <summary>
    ''' A few attributes are answered here without asking the inner object; all others fall through
    ''' to it.
    ''' </summary>
    Private Property Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements SAFTypeLibNET.ISAFObject.Attributes
        Get

            Dim tmpPrms As SAFParamsTypeLib.ISAFParams

            Select Case index

                ' Built fresh on each read: a clustered and primary index on ID, plus index
                ' I_SAFDay_SAFDATE whose Field_1 is SAFDATE.
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    tmpPrms = mSAFConnect.Parent.newISAFParams()
                    SAFServFunctions.ParamsValue(tmpPrms, "Clustered") = "ID"
                    SAFServFunctions.ParamsValue(tmpPrms, "Primary") = "ID"
                    SAFServFunctions.ParamsValue(tmpPrms, "I_SAFDay_SAFDATE", "Field_1") = "SAFDATE"
                    Attributes = tmpPrms

                    Exit Property

                ' Returns the text saved by the last failing IsValid call, or an empty string if
                ' none has failed.
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription
                    Attributes = mErrorDescription : Exit Property
                ' Filtering on the fly and caching are reported off, and field creation on,
                ' whatever the inner object's settings are.
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFObjectFilterOnFly
                    Attributes = False : Exit Property
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFObjectCache
                    Attributes = False : Exit Property
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFObjectCreateFields
                    Attributes = True : Exit Property
            End Select
            Attributes = mData.Attributes(index)
        End Get
        Set(ByVal Value As Object)
            ' Same split as the Field setter: non-string objects go through the Attributes
            ' property, and everything else goes through let_Attributes.
            If IsReference(Value) Then
                If Not TypeOf Value Is String Then
                    mData.Attributes(index) = Value
                    Exit Property
                End If
            End If
            mData.let_Attributes(index, Value)
        End Set
    End Property

    Private Property Tag() As Object Implements SAFTypeLibNET.ISAFObject.Tag
        Get
            Tag = mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value
        End Set
    End Property
    Private Property SAFConnect() As SAFTypeLibNET.ISAFConnect Implements SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            SAFConnect = mSAFConnect
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFConnect)
            ' Only the first assignment creates the inner object; later assignments replace the
            ' stored connection alone.
            mSAFConnect = Value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl()
                ' The inner object gets this wrapper as its parent and the same connection before
                ' its fields are defined.
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()

            End If
        End Set
    End Property

    Private Property Parent() As Mellaria.SAF.SAFTypeLibNET.ISAFObject Implements SAFTypeLibNET.ISAFObject.Parent
        Get
            Parent = mParent
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFObject)
            mParent = Value
        End Set
    End Property

    ''' <summary>
    ''' Handles only "UpdateTableStruc" itself and forwards every other name to the inner object.
    ''' </summary>
    Private Function Execute(ByVal name As String, Optional ByRef params As Mellaria.SAF.SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements SAFTypeLibNET.ISAFObject.Execute
        ' Because params is ByRef, a caller that passes a variable holding Nothing gets the new
        ' parameter object back.
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams()
            ' A nonzero pID is stored as parameter ID under "1". It is discarded when params was
            ' supplied, and the inner object always receives 0.
            If pID Then
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If

        ' Under Option Compare Text this match ignores case, so "updatetablestruc" is routed here
        ' too.
        Select Case name

            Case "UpdateTableStruc"
                Return UpdateTableStruc(params)

        End Select

        Return mData.Execute(name, params, 0)

    End Function

End Class
