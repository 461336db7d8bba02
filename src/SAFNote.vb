' Presents the SAFNote table as a COM-visible ISAFObject by wrapping an inner data object that it
' gets from the connection, and passes nearly every member on to it. Setting SAFConnect creates
' that inner object, points its Parent and SAFConnect back here and builds the field list, so it
' must come before any other member is used; until then mData is Nothing and every forwarded call
' fails. Execute adds one local command, AfterUpdate, which marks a note finished in the database
' once none of its rows is still open. Field and Attributes pick between object assignment and
' value assignment on the inner object, and Attributes answers some queries itself. Option Compare
' Text makes string comparisons in this file case-insensitive unless a call asks for binary
' comparison.
Option Compare Text

Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.ServFunctions.SAFServFunctions

''' <summary>
''' ClassInterfaceType.None means no class interface is generated, so COM clients creating the
''' object by this ProgId reach it only through the default ISAFObject interface.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComDefaultInterface(GetType(SAFTypeLibNET.ISAFObject))>
<System.Runtime.InteropServices.ProgId("SAFNote_NET.SAFNote")>
Public Class SAFNote
    Implements SAFTypeLibNET.ISAFObject

    ''' <summary>
    ''' Set only by the SAFConnect setter; AfterUpdate runs its SQL through it, and Execute and the
    ''' ClusterSettings attribute create new parameter sets from its Parent.
    ''' </summary>
    Private mSAFConnect   As SAFTypeLibNET.ISAFConnect
    ''' <summary>
    ''' Inner object that does the real work; created once, on the first SAFConnect assignment, and
    ''' never replaced afterwards.
    ''' </summary>
    Private mData         As SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Only stored and returned by the Parent property; the inner object's Parent is this wrapper,
    ''' not this value.
    ''' </summary>
    Private mParent       As SAFTypeLibNET.ISAFObject
    ''' <summary>
    ''' Written only when IsValid fails and never cleared. After a later successful check,
    ''' SAFErrorDescription still returns the previous text.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' Reads the note ID from parameter "ID", index 1, and runs one UPDATE that sets Status to 'F'
    ''' and EndDate to today, but only when the note's Type is not '1' and the count of its
    ''' SAFNoteRow rows with Status other than 'F' is zero. For ID 42 with two rows, both 'F', the
    ''' count is 0 and the note closes; with one row at 'O' the count is 1 and nothing changes. A
    ''' note with no rows at all also closes. ReturnID is written after the statement whether or not
    ''' a row was changed. The function's result is never assigned, so it returns Nothing.
    ''' </summary>
    Public Function AfterUpdate(ByRef pParams As ISAFParams) As Object
        ' Any runtime error, including a missing connection, jumps to CatchErr; the error is
        ' swallowed, the caller sees no failure, and ReturnID is left unset.
        On Error GoTo CatchErr
        ' pID is an Integer, so it is the converted ID parameter that is joined into the SQL text;
        ' an ID of 0 ends the function before any SQL runs.
        Dim pID As Integer
1:      pID = ParamsValue(pParams, "ID", 1)
2:      If pID = 0 Then Exit Function
3:      mSAFConnect.ExecuteSQL("UPDATE N  SET Status=N'F', EndDate=" & SQLDate(Today) & " from SAFNote N WHERE N.ID=" & pID & " AND N.Type<>'1' AND (SELECT COUNT(*) FROM SAFNoteRow X WHERE N.ID=X.IDSAFNote AND X.Status<>'F')=0", SAFTypeLibNET.SQLExecuteEnum.SQLExecuteNormal)
4:      ParamsValue(pParams, "ReturnID") = pID

' Reached both after normal completion and on error; no code follows it, so the function ends here
' either way.
CatchErr:
    End Function

    ''' <summary>
    ''' Builds a parameter set when the caller passes none and puts a nonzero pID into it under
    ''' "ID", index 1; because params is ByRef, a caller that passes a variable holding Nothing gets
    ''' the new set back. When params is supplied, pID is ignored even if it is nonzero.
    ''' </summary>
    Private Function SAFTypeLibNET_ISAFObject_Execute(ByVal name As String, _
                        Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, _
                        Optional ByVal pID As Integer = 0) As Object Implements SAFTypeLibNET.ISAFObject.Execute
        If params Is Nothing Then
            params = mSAFConnect.Parent.newISAFParams
            If (Not pID = 0) Then
                ParamsValue(params, "ID", 1) = pID
            End If
        End If
        ' Under Option Compare Text, "afterupdate" or any other casing also selects the local
        ' AfterUpdate.
        Select Case name
            Case "AfterUpdate"
                SAFTypeLibNET_ISAFObject_Execute = AfterUpdate(params)
            Case Else
                ' pID is passed as 0 here because any ID the caller gave has already been copied
                ' into params above.
                SAFTypeLibNET_ISAFObject_Execute = mData.Execute(name, params, 0)
        End Select
    End Function


    ''' <summary>
    ''' Rebuilds the inner object's field list in a fixed order: the key ID, SYS_FLAGS, the plain
    ''' data columns, the link-ID columns, then the linked-object fields that resolve those IDs.
    ''' Called once, from the SAFConnect setter, and finishes by setting the base query. The
    ''' IndexType values chosen here must match the index list that the ClusterSettings attribute
    ''' returns.
    ''' </summary>
    Private Sub InitFields()
        Dim tmpField As SAFTypeLibNET.ISAFField

        With mData.Fields
            ' Clearing first means a second call replaces the list rather than appending duplicate
            ' field definitions.
            .Clear()
            '---------------------------------------- SAFNote
            tmpField = .newField
            With tmpField
                .Name = "ID"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaCanSort) = True
                ' ID carries both sfaKey and IndexPrimary, matching the "Primary" and "Clustered"
                ' entries in the ClusterSettings attribute.
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexPrimary
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "SYS_FLAGS"
                .FType = SAFTypeLibNET.SAFDataType.sdtSHORT
                ' Marked as a key field but given no IndexType, so it produces no index entry.
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "TYPE"
                .FType = SAFTypeLibNET.SAFDataType.sdtSTRING
                ' Every sdtSTRING field in this list uses Size 127 and is marked as an indexer.
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaIsIndexer) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "TS"
                .FType = SAFTypeLibNET.SAFDataType.sdtDATETIME
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "TERM"
                .FType = SAFTypeLibNET.SAFDataType.sdtDATETIME
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "STATUS"
                .FType = SAFTypeLibNET.SAFDataType.sdtSTRING
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaIsIndexer) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "SAFTYPE"
                .FType = SAFTypeLibNET.SAFDataType.sdtSTRING
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaIsIndexer) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "RECID"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "PRIORITY"
                .FType = SAFTypeLibNET.SAFDataType.sdtSTRING
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaIsIndexer) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "ISPUBLIC"
                .FType = SAFTypeLibNET.SAFDataType.sdtBOOLEAN
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "ISDOCUMENT"
                .FType = SAFTypeLibNET.SAFDataType.sdtBOOLEAN
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "FILESOURCE"
                .FType = SAFTypeLibNET.SAFDataType.sdtSTRING
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaIsIndexer) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "EXPLANATION"
                ' The only memo field, and the only text field set without a Size.
                .FType = SAFTypeLibNET.SAFDataType.sdtMEMO
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "ENDDATE"
                .FType = SAFTypeLibNET.SAFDataType.sdtDATETIME
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "DESCRIPTION"
                .FType = SAFTypeLibNET.SAFDataType.sdtSTRING
                .Size = 127
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaIsIndexer) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaWriteOnce) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "IDSAFUSER"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaRequired) = True
                ' Each IndexSecondary link ID below has a matching I_SAFNote_<field> entry in the
                ' ClusterSettings attribute; adding or removing one here needs the same change
                ' there.
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "IDSAFFORMS"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaRequired) = True
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "IDSAFSHORTCUT"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaRequired) = True
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "IDCREATOR"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaRequired) = True
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                ' Unlike the other link IDs, IDEREMPLOYEE and IDSAFNOTETYPE get no IndexType. They
                ' are also absent from the index list in SAFOA_ClusterSettings, and the two places
                ' must stay in step.
                .Name = "IDEREMPLOYEE"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaRequired) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "IDGDOCUMENT"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaRequired) = True
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "IDSAFFILE"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaRequired) = True
                .IndexType = SAFTypeLibNET.IndexTypeEnum.IndexSecondary
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "IDSAFNOTETYPE"
                .FType = SAFTypeLibNET.SAFDataType.sdtINT
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaKey) = True
                .Attributes(SAFTypeLibNET.ISAFFieldAttributeEnum.sfaRequired) = True
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                ' Links the note to its SAFNoteRow child records; it is the only link marked
                ' eLinkOwner, combined with eLinkCurrentRow by Or, while every other link uses
                ' eLinkByeByeParent. The same object and IDSAFNOTE field appear in the
                ' DependentObjects attribute.
                .Name = "SAFNOTEROW"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "SAFNOTEROW"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkOwner Or _
                                SAFTypeLibNET.LinkAttributeEnum.eLinkCurrentRow
                ' In each LinkQuery, <?> takes the value named by LinkProperty: Name is the field
                ' on the linked object and Value is the field on this note that supplies it, so
                ' here a child's IDSAFNOTE is matched to this note's ID.
                .LinkQuery = "IDSAFNOTE=<?>"
                With .LinkProperty
                    .Name = "IDSAFNOTE"
                    .Value = "ID"
                End With
            End With
            .Add(tmpField)

            tmpField = .newField
            With tmpField
                ' This and the following links each resolve one link-ID column of this note to a
                ' single record looked up with ID=<?>.
                .Name = "SAFUSER"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "SAFUSER"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkByeByeParent
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDSAFUSER"
                End With
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "SAFFORMS"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "SAFFORMS"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkByeByeParent
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDSAFFORMS"
                End With
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "SAFSHORTCUT"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "SAFSHORTCUT"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkByeByeParent
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDSAFSHORTCUT"
                End With
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                ' A second link to SAFUSER, through IDCREATOR instead of IDSAFUSER; the separate
                ' field names let both users be reached on the same note.
                .Name = "CREATOR"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "SAFUSER"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkByeByeParent
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDCREATOR"
                End With
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "EREMPLOYEE"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "EREMPLOYEE"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkByeByeParent
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDEREMPLOYEE"
                End With
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "GDOCUMENT"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "GDOCUMENT"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkByeByeParent
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDGDOCUMENT"
                End With
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "SAFFILE"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "SAFFILE"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkByeByeParent
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDSAFFILE"
                End With
            End With
            .Add(tmpField)
            tmpField = .newField
            With tmpField
                .Name = "SAFNOTETYPE"
                .FType = SAFTypeLibNET.SAFDataType.sdtLINKEDOBJ
                .LinkObject = "SAFNOTETYPE"
                .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.eLinkByeByeParent
                .LinkQuery = "ID=<?>"
                With .LinkProperty
                    .Name = "ID"
                    .Value = "IDSAFNOTETYPE"
                End With
            End With
            .Add(tmpField)
        End With

        ' Set after the fields are defined; it selects the whole table, and narrowing is left to
        ' the Filter and Order properties.
        mData.Query = "SELECT * FROM SAFNOTE"
    End Sub


    ''' <summary>
    ''' Returns a constant type name, the same for every instance and independent of connection or
    ''' data.
    ''' </summary>
    Private ReadOnly Property SAFTypeLibNET_ISAFObject_SAFType() As String Implements SAFTypeLibNET.ISAFObject.SAFType
        Get
            SAFTypeLibNET_ISAFObject_SAFType = "SAFNote"
        End Get
    End Property

    ''' <summary>
    ''' This and the simple members that follow forward to the inner object unchanged and need
    ''' SAFConnect to have been set first.
    ''' </summary>
    Private Function SAFTypeLibNET_ISAFObject_Init() As Boolean Implements SAFTypeLibNET.ISAFObject.Init
        SAFTypeLibNET_ISAFObject_Init = mData.Init
    End Function

    Private Function SAFTypeLibNET_ISAFObject_AddNew() As Boolean Implements SAFTypeLibNET.ISAFObject.AddNew
        SAFTypeLibNET_ISAFObject_AddNew = mData.AddNew
    End Function

    Private Function SAFTypeLibNET_ISAFObject_Update() As Boolean Implements SAFTypeLibNET.ISAFObject.Update
        SAFTypeLibNET_ISAFObject_Update = mData.Update
    End Function

    Private Function SAFTypeLibNET_ISAFObject_CancelUpdate() As Boolean Implements SAFTypeLibNET.ISAFObject.CancelUpdate
        SAFTypeLibNET_ISAFObject_CancelUpdate = mData.CancelUpdate
    End Function

    Private Function SAFTypeLibNET_ISAFObject_Delete() As Boolean Implements SAFTypeLibNET.ISAFObject.Delete
        SAFTypeLibNET_ISAFObject_Delete = mData.Delete
    End Function

    ''' <summary>
    ''' The optional start is passed on as given, including Nothing.
    ''' </summary>
    Private Function SAFTypeLibNET_ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements SAFTypeLibNET.ISAFObject.Move
        SAFTypeLibNET_ISAFObject_Move = mData.Move(off, start)
    End Function

    Private Function SAFTypeLibNET_ISAFObject_FirstRec() As Boolean Implements SAFTypeLibNET.ISAFObject.FirstRec
        SAFTypeLibNET_ISAFObject_FirstRec = mData.FirstRec
    End Function

    Private Function SAFTypeLibNET_ISAFObject_LastRec() As Boolean Implements SAFTypeLibNET.ISAFObject.LastRec
        SAFTypeLibNET_ISAFObject_LastRec = mData.LastRec
    End Function

    Private Function SAFTypeLibNET_ISAFObject_PrevRec() As Boolean Implements SAFTypeLibNET.ISAFObject.PrevRec
        SAFTypeLibNET_ISAFObject_PrevRec = mData.PrevRec
    End Function

    Private Function SAFTypeLibNET_ISAFObject_NextRec() As Boolean Implements SAFTypeLibNET.ISAFObject.NextRec
        SAFTypeLibNET_ISAFObject_NextRec = mData.NextRec
    End Function

    Private ReadOnly Property SAFTypeLibNET_ISAFObject_Count() As Integer Implements SAFTypeLibNET.ISAFObject.Count
        Get
            SAFTypeLibNET_ISAFObject_Count = mData.Count
        End Get
    End Property

    ''' <summary>
    ''' The defaults here (member query on, not deep, not local) are the ones the inner object
    ''' receives when a caller omits them.
    ''' </summary>
    Private Function SAFTypeLibNET_ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements SAFTypeLibNET.ISAFObject.Requery
        SAFTypeLibNET_ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function SAFTypeLibNET_ISAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFTypeLibNET.SAFFindDirectionEnum = SAFTypeLibNET.SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements SAFTypeLibNET.ISAFObject.Find
        SAFTypeLibNET_ISAFObject_Find = mData.Find(vFind, direction)
    End Function

    Private Function SAFTypeLibNET_ISAFObject_ChangeStructure(ByVal newFields As SAFTypeLibNET.ISAFFields) As Boolean Implements SAFTypeLibNET.ISAFObject.ChangeStructure
        SAFTypeLibNET_ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property SAFTypeLibNET_ISAFObject_LinkProperty() As SAFTypeLibNET.ISAFProperty Implements SAFTypeLibNET.ISAFObject.LinkProperty
        Get
            SAFTypeLibNET_ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property

    ''' <summary>
    ''' The default of -1 rows is passed through unchanged; what it selects is decided by the inner
    ''' object.
    ''' </summary>
    Private Function SAFTypeLibNET_ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements SAFTypeLibNET.ISAFObject.GetRows
        SAFTypeLibNET_ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    Private ReadOnly Property SAFTypeLibNET_ISAFObject_Fields() As SAFTypeLibNET.ISAFFields Implements SAFTypeLibNET.ISAFObject.Fields
        Get
            SAFTypeLibNET_ISAFObject_Fields = mData.Fields
        End Get
    End Property

    ''' <summary>
    ''' The getter forwards as is. The setter sends object values, meaning reference types other
    ''' than String, through a reference assignment, and strings and other values through let_Field.
    ''' A value name with a dot is treated as a path: "SAFUSER.NAME" reads the linked object SAFUSER
    ''' and sets NAME on it.
    ''' </summary>
    Private Property SAFTypeLibNET_ISAFObject_Field(ByVal pIndex As String) As Object Implements SAFTypeLibNET.ISAFObject.Field
        Get
            SAFTypeLibNET_ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal pValue As Object)
            ' IsReference is True for strings, so strings are excluded here to make them go down
            ' the value path.
            If IsReference(pValue) AndAlso Not TypeOf pValue Is String Then
                mData.Field(pIndex) = pValue
            Else
                ' Only the first dot splits the path; for "A.B.C", the object in field A receives
                ' the value under the name "B.C" and its own Field setter handles the rest.
                If InStr(1, pIndex, ".", CompareMethod.Binary) > 0 Then
                    ' This sets SAFOA_LetFieldByPath on mData, and nothing here resets it afterwards.
                    mData.let_Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_LetFieldByPath, True)
                    Dim pPos As Integer
                    pPos = InStr(1, pIndex, ".", CompareMethod.Binary)
                    Dim tmpObject As SAFTypeLibNET.ISAFObject
                    tmpObject = mData.Field(Left(pIndex, pPos - 1))
                    tmpObject.Field(Mid(pIndex, pPos + 1)) = pValue
                    Exit Property
                End If
                ' Plain field names with no dot go straight to the inner object's value setter.
                mData.let_Field(pIndex, pValue)
            End If
        End Set
    End Property

    Private Property SAFTypeLibNET_ISAFObject_Order() As String Implements SAFTypeLibNET.ISAFObject.Order
        Get
            SAFTypeLibNET_ISAFObject_Order = mData.Order
        End Get
        Set(ByVal RHS As String)
            mData.Order = RHS
        End Set
    End Property

    Private Property SAFTypeLibNET_ISAFObject_Filter() As String Implements SAFTypeLibNET.ISAFObject.Filter
        Get
            SAFTypeLibNET_ISAFObject_Filter = mData.Filter
        End Get
        Set(ByVal RHS As String)
            mData.Filter = RHS
        End Set
    End Property

    Private Property SAFTypeLibNET_ISAFObject_Query() As String Implements SAFTypeLibNET.ISAFObject.Query
        Get
            SAFTypeLibNET_ISAFObject_Query = mData.Query
        End Get
        Set(ByVal RHS As String)
            mData.Query = RHS
        End Set
    End Property

    Private ReadOnly Property SAFTypeLibNET_ISAFObject_BOF() As Boolean Implements SAFTypeLibNET.ISAFObject.BOF
        Get
            SAFTypeLibNET_ISAFObject_BOF = mData.BOF
        End Get
    End Property

    Private ReadOnly Property SAFTypeLibNET_ISAFObject_EOF() As Boolean Implements SAFTypeLibNET.ISAFObject.EOF
        Get
            SAFTypeLibNET_ISAFObject_EOF = mData.EOF
        End Get
    End Property

    ''' <summary>
    ''' On failure, the data layer's error text is copied so that SAFErrorDescription can return it.
    ''' At EOF the result is True, the same as for a valid record.
    ''' </summary>
    Private ReadOnly Property SAFTypeLibNET_ISAFObject_IsValid() As Boolean Implements SAFTypeLibNET.ISAFObject.IsValid
        Get
            Dim mRet As Boolean
            ' Validation itself is done by the inner object; this wrapper adds no checks of its
            ' own and only records the failure text.
            mRet = mData.IsValid
            If Not mRet Then
                mErrorDescription = CStr(mData.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription))
                SAFTypeLibNET_ISAFObject_IsValid = False
                Exit Property
            ElseIf mData.EOF Then
                SAFTypeLibNET_ISAFObject_IsValid = True
                Exit Property
            End If
            SAFTypeLibNET_ISAFObject_IsValid = mRet
        End Get
    End Property

    Private Property SAFTypeLibNET_ISAFObject_Bookmark() As Object Implements SAFTypeLibNET.ISAFObject.Bookmark
        Get
            SAFTypeLibNET_ISAFObject_Bookmark = mData.Bookmark
        End Get
        Set(ByVal RHS As Object)
            mData.Bookmark = RHS
        End Set
    End Property

    ''' <summary>
    ''' Answers some attribute indexes itself and forwards every other index to the inner object.
    ''' The setter follows the same rule as the Field setter: non-string reference values are
    ''' assigned as objects, and anything else goes through let_Attributes.
    ''' </summary>
    Private Property SAFTypeLibNET_ISAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements SAFTypeLibNET.ISAFObject.Attributes
        Get
            Dim tmpParams As SAFParamsTypeLib.ISAFParams
            Dim data(,) As Object
            Select Case index
                ' Describes the table's indexes: ID clustered and primary, plus one single-field
                ' index I_SAFNote_<field> for each field marked IndexSecondary in InitFields.
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    ' A new parameter set is built on every read, so callers get a fresh copy that
                    ' they can change without affecting later reads.
                    tmpParams = mSAFConnect.Parent.newISAFParams
                    With tmpParams
                        ParamsValue(tmpParams, "Clustered") = "ID"
                        ParamsValue(tmpParams, "Primary") = "ID"
                        ParamsValue(tmpParams, "I_SAFNote_IDSAFUSER", "Field_1") = "IDSAFUSER"
                        ParamsValue(tmpParams, "I_SAFNote_IDSAFFORMS", "Field_1") = "IDSAFFORMS"
                        ParamsValue(tmpParams, "I_SAFNote_IDSAFSHORTCUT", "Field_1") = "IDSAFSHORTCUT"
                        ParamsValue(tmpParams, "I_SAFNote_IDCREATOR", "Field_1") = "IDCREATOR"
                        ParamsValue(tmpParams, "I_SAFNote_IDGDOCUMENT", "Field_1") = "IDGDOCUMENT"
                        ParamsValue(tmpParams, "I_SAFNote_IDSAFFILE", "Field_1") = "IDSAFFILE"
                    End With
                    SAFTypeLibNET_ISAFObject_Attributes = tmpParams
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFOA_DependentObjects
                    ' Returns a 1-by-3 array with one dependent: row 0 holds the object name, the
                    ' field on it that points back to this note's ID, and a False flag. A second
                    ' dependent would need ReDim data(1, 2).
                    ReDim data(0, 2)
                    data(0, 0) = "SAFNoteRow"
                    data(0, 1) = "IDSAFNOTE"
                    data(0, 2) = False
                    SAFTypeLibNET_ISAFObject_Attributes = data
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.SAFErrorDescription
                    SAFTypeLibNET_ISAFObject_Attributes = mErrorDescription
                ' These two answers are fixed at False here and are never taken from the inner
                ' object.
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.etNoXMLDataIsLoaded
                    SAFTypeLibNET_ISAFObject_Attributes = False
                Case SAFTypeLibNET.ISAFObjectAttributeEnum.etReadOnly
                    SAFTypeLibNET_ISAFObject_Attributes = False
                Case Else
                    SAFTypeLibNET_ISAFObject_Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal RHS As Object)
            ' IsReference is True for strings, so the String test sends string attribute values
            ' down the let_Attributes path.
            If IsReference(RHS) AndAlso Not TypeOf RHS Is String Then
                mData.Attributes(index) = RHS
            Else
                mData.let_Attributes(index, RHS)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tag is kept entirely on the inner object; this wrapper stores no copy.
    ''' </summary>
    Private Property SAFTypeLibNET_ISAFObject_Tag() As Object Implements SAFTypeLibNET.ISAFObject.Tag
        Get
            SAFTypeLibNET_ISAFObject_Tag = mData.Tag
        End Get
        Set(ByVal RHS As Object)
            mData.Tag = RHS
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the connection and, on the first call only, creates the inner object from
    ''' it, makes this wrapper its Parent, gives it the same connection, and builds the fields. It
    ''' must run before any other member is used.
    ''' </summary>
    Private Property SAFTypeLibNET_ISAFObject_SAFConnect() As SAFTypeLibNET.ISAFConnect Implements SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            SAFTypeLibNET_ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set(ByVal RHS As SAFTypeLibNET.ISAFConnect)
            mSAFConnect = RHS
            ' A later assignment replaces mSAFConnect, which AfterUpdate and the parameter-set
            ' builders use, but the inner object keeps the connection it was given first.
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The parent is only stored here and returned as is; the inner object never sees it, since its
    ''' own Parent is this wrapper.
    ''' </summary>
    Private Property SAFTypeLibNET_ISAFObject_Parent() As SAFTypeLibNET.ISAFObject Implements SAFTypeLibNET.ISAFObject.Parent
        Get
            SAFTypeLibNET_ISAFObject_Parent = mParent
        End Get
        Set(ByVal RHS As SAFTypeLibNET.ISAFObject)
            mParent = RHS
        End Set
    End Property

End Class
