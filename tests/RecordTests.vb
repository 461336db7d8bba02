''' <summary>Each class's record job through NewObject, as the example runs it, and the rules on that path.</summary>
Public Class RecordTests

    ''' <summary>
    ''' Runs each class's full record cycle through the server. It stores one row, reads it with
    ''' NewObject and Init, edits one field, saves, reads it back through a second object, deletes
    ''' it and finds the table empty. ISAFObjectImpl gets an empty row and skips the edit.
    ''' </summary>
    <Theory>
    <InlineData("GRFilter", "NAME", "F", "G")>
    <InlineData("ISAFObjectImpl", "", "", "")>
    <InlineData("SAFActionLog", "USERNAME", "anna", "bea")>
    <InlineData("SAFCheckDelete", "TABLENAME", "GRArticle", "GRCompany")>
    <InlineData("SAFDay", "WEEKNUM", "5", "6")>
    <InlineData("SAFFile", "FILEGUID", "g-1", "g-2")>
    <InlineData("SAFForms", "CODE", "F1", "F2")>
    <InlineData("SAFLanguage", "SYSTEM", "Code", "Name")>
    <InlineData("SAFNote", "DESCRIPTION", "call", "write")>
    <InlineData("SAFNoteRow", "DESCRIPTION", "call", "write")>
    <InlineData("SAFOptionList", "NAME", "DocNo", "Other")>
    <InlineData("SAFScript", "CODE", "S1", "S2")>
    <InlineData("SAFShortcut", "NAME", "Home", "Away")>
    <InlineData("SAFTree", "NAME", "Root", "Leaf")>
    <InlineData("SAFUDefault", "COMMENTS", "a", "b")>
    <InlineData("SAFUGroup", "IDGROUP", "1", "2")>
    <InlineData("SAFURights", "OBJECTNAME", "SAFUser", "SAFTree")>
    <InlineData("SAFUTrees", "SAFINDEX", "t1", "t2")>
    <InlineData("SAFUser", "NAME", "Anna", "Bea")>
    <InlineData("SAFUserOption", "OPTVALUE", "1", "0")>
    <InlineData("SAFWidget", "CODE", "W1", "W2")>
    Public Sub RecordJob(ByVal pType As String, ByVal pField As String, ByVal pValue As String, ByVal pEdited As String)
        Using vDb As New TestDb
            ' SAFUDefault is made for every type because deleting a form also deletes its
            ' SAFUDefault rows (see DeletingAFormDeletesItsDefaults).
            vDb.Make(pType, "SAFUDefault")
            Dim vID As Integer = If(pField = "", vDb.Add(pType), vDb.Add(pType, pField, pValue))
            Dim vObject As ISAFObject = vDb.Server.NewObject(pType)
            ' The server's NewObject only sets the query and connection; Init is what reads the
            ' rows.
            vObject.Init()
            Assert.Equal(1, vObject.Count)
            Assert.Equal(vID, CInt(vObject.Field("ID")))
            If pField <> "" Then
                Assert.Equal(pValue, CStr(vObject.Field(pField)))
                vObject.Field(pField) = pEdited
                Assert.True(vObject.IsValid)
                vObject.Update()
                ' A second object reads from the table, so the edit is checked as stored, not as
                ' still held in vObject.
                Dim vRead As ISAFObject = vDb.Server.NewObject(pType)
                vRead.Init()
                Assert.Equal(pEdited, CStr(vRead.Field(pField)))
            End If
            Assert.True(vObject.Delete())
            vObject = vDb.Server.NewObject(pType)
            vObject.Init()
            ' EOF right after Init on a fresh object means no row is left.
            Assert.True(vObject.EOF)
        End Using
    End Sub

    ''' <summary>
    ''' A field name of the form TABLE.FIELD writes into the record reached through the link.
    ''' </summary>
    <Fact>
    Public Sub DottedNameWritesTheLinkedRecord()
        Using vDb As New TestDb
            vDb.Make("SAFUTrees", "SAFUser")
            Dim vUser As Integer = vDb.Add("SAFUser", "NAME", "Anna")
            ' With IDSAFUSER already set, the write changes the linked user from Anna to Bea
            ' instead of making a new user.
            vDb.Add("SAFUTrees", "IDSAFUSER", vUser, "SAFUSER.NAME", "Bea")
            Assert.Equal("Bea", vDb.Value("SELECT NAME AS V FROM SAFUser WHERE ID=" & vUser))
            ' With no linked record yet, the write makes one and the link field takes its ID.
            Dim vTree As Integer = vDb.Add("SAFUTrees", "SAFUSER.NAME", "Cid")
            Assert.Equal("Cid", vDb.Value("SELECT U.NAME AS V FROM SAFUTrees T JOIN SAFUser U ON U.ID=T.IDSAFUSER WHERE T.ID=" & vTree))
            ' An inward link: the new linked record takes this record's ID.
            vDb.Make("SAFForms", "SAFUDefault")
            ' SAFUDefault points at the form through its own IDSAFFORMS, the reverse of SAFUTrees
            ' pointing at SAFUser.
            Dim vForm As Integer = vDb.Add("SAFForms", "CODE", "F1", "SAFUDEFAULT.COMMENTS", "note")
            Assert.Equal("note", vDb.Value("SELECT COMMENTS AS V FROM SAFUDefault WHERE IDSAFFORMS=" & vForm))
        End Using
    End Sub

    ''' <summary>
    ''' Saving a form fills SAVEDATE and TS as dates, gives it a DXCODE and copies CODE into an
    ''' empty SAFINDEX (F1 here). This stub's GetDXCode returns the prefix, the type, an underscore
    ''' and a new GUID, so a generated DXCODE is never empty.
    ''' </summary>
    <Fact>
    Public Sub FormsUpdateFillsItsFields()
        Using vDb As New TestDb
            vDb.Make("SAFForms")
            Dim vID As Integer = vDb.Add("SAFForms", "CODE", "F1")
            Dim vForm As ISAFObject = vDb.Server.NewObject("SAFForms")
            vForm.Init()
            Assert.IsType(Of Date)(vForm.Field("SAVEDATE"))
            Assert.IsType(Of Date)(vForm.Field("TS"))
            Assert.NotEqual("", CStr(vForm.Field("DXCODE")))
            Assert.Equal("F1", CStr(vForm.Field("SAFINDEX")))
            ' DXCODE is cleared in SQL, and Init then rereads the row. So Update meets a stored
            ' record with no DXCODE and must generate one.
            vDb.Connect.ExecuteSQL("UPDATE SAFForms SET DXCODE=NULL")
            vForm.Init()
            vForm.Update()
            Assert.NotEqual("", CStr(vForm.Field("DXCODE")))
            ' A set DXCODE and SAFINDEX stay as they are.
            vDb.Add("SAFForms", "CODE", "F2", "DXCODE", "D2", "SAFINDEX", "I2")
            Assert.Equal("D2|I2", vDb.Value("SELECT DXCODE || '|' || SAFINDEX AS V FROM SAFForms WHERE CODE='F2'"))
        End Using
    End Sub

    ''' <summary>
    ''' No SAFLanguage table exists here, so the server's Translate falls back to each key. The
    ''' message therefore shows the untranslated parts run together: Code followed by
    ''' Err_MustHaveAValue.
    ''' </summary>
    <Fact>
    Public Sub FormsRefuseAnEmptyCodeAndSystemRecords()
        Using vDb As New TestDb
            vDb.Make("SAFForms", "SAFUDefault")
            Dim vForm As ISAFObject = vDb.Server.NewObject("SAFForms")
            vForm.AddNew()
            vForm.Field("NAME") = "no code"
            Assert.False(vForm.IsValid)
            Assert.Equal("CodeErr_MustHaveAValue", CStr(vForm.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)))

            ' A form with CODE SAFMain counts as a system record. Editing it makes it invalid, and
            ' Delete throws with Err_SysRecordDelete as the message.
            vDb.Add("SAFForms", "CODE", "SAFMain")
            vForm = vDb.Server.NewObject("SAFForms")
            vForm.Init()
            vForm.Field("NAME") = "changed"
            Assert.False(vForm.IsValid)
            Assert.Equal("Err_SysRecordChange", CStr(vForm.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)))
            ' Drops the refused edit before the delete is tried.
            vForm.CancelUpdate()
            Dim vError As Exception = Assert.ThrowsAny(Of Exception)(Function() vForm.Delete())
            Assert.Equal("Err_SysRecordDelete", vError.Message)

            ' The server reports False for this attribute until it is set here. With it on, both
            ' the edit and the delete go through.
            vDb.Server.Attributes(SAFServerAttributeEnum.SysDiagnostic) = True
            vForm.Field("NAME") = "changed"
            Assert.True(vForm.IsValid)
            vForm.CancelUpdate()
            Assert.True(vForm.Delete())
        End Using
    End Sub

    ''' <summary>
    ''' Only the form selected by the ID filter is deleted, together with both SAFUDefault rows
    ''' pointing at it. The kept form's row remains, so group_concat returns that ID alone.
    ''' </summary>
    <Fact>
    Public Sub DeletingAFormDeletesItsDefaults()
        Using vDb As New TestDb
            vDb.Make("SAFForms", "SAFUDefault")
            Dim vKept As Integer = vDb.Add("SAFForms", "CODE", "F1")
            Dim vGone As Integer = vDb.Add("SAFForms", "CODE", "F2")
            vDb.Add("SAFUDefault", "IDSAFFORMS", vKept)
            vDb.Add("SAFUDefault", "IDSAFFORMS", vGone)
            vDb.Add("SAFUDefault", "IDSAFFORMS", vGone)
            Dim vForm As ISAFObject = vDb.Server.NewObject("SAFForms")
            vForm.Filter = "ID=" & vGone
            vForm.Init()
            vForm.Delete()
            Assert.Equal(CStr(vKept), vDb.Value("SELECT group_concat(IDSAFFORMS) AS V FROM SAFUDefault"))
            Assert.Equal("1", vDb.Value("SELECT COUNT(*) AS V FROM SAFForms"))
        End Using
    End Sub

    ''' <summary>
    ''' Scripts and widgets share these rules. A new record without CODE is invalid, saving fills
    ''' DXCODE and TS, and the stored SYS_FLAGS loses a high bit.
    ''' </summary>
    <Theory>
    <InlineData("SAFScript")>
    <InlineData("SAFWidget")>
    Public Sub ScriptsAndWidgetsNeedACodeAndFillTheirFields(ByVal pType As String)
        Using vDb As New TestDb
            vDb.Make(pType)
            Dim vObject As ISAFObject = vDb.Server.NewObject(pType)
            vObject.AddNew()
            Assert.False(vObject.IsValid)
            Assert.Equal("CodeErr_MustHaveAValue", CStr(vObject.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)))

            vDb.Add(pType, "CODE", "C1", "SYS_FLAGS", &H105)
            vObject.Init()
            Assert.NotEqual("", CStr(vObject.Field("DXCODE")))
            Assert.IsType(Of Date)(vObject.Field("TS"))
            ' Worked: &H105 is 261 and reads back as 5, so the 256 bit was cleared on save.
            Assert.Equal(5L, CLng(vObject.Field("SYS_FLAGS")))
            ' A record stored with no DXCODE gets one when it is saved again.
            vDb.Connect.ExecuteSQL("UPDATE " & pType & " SET DXCODE=NULL")
            vObject.Init()
            vObject.Update()
            Assert.NotEqual("", CStr(vObject.Field("DXCODE")))

            ' With the user option on, a set DXCODE takes the CODE.
            vDb.Make("SAFUserOption")
            ' The option row is user 0, category GDocument, name UpdateRegisterXML. Its table is
            ' made only just above, so every earlier save in this test ran without the option.
            vDb.Add("SAFUserOption", "IDSAFUSER", 0, "CATEGORY", "GDocument", "NAME", "UpdateRegisterXML", "OPTVALUE", 1)
            vObject.Field("CODE") = "C2"
            vObject.Update()
            Assert.Equal("C2", CStr(vObject.Field("DXCODE")))
        End Using
    End Sub

    ''' <summary>
    ''' A shortcut saved with no SAFINDEX gets one that parses as a GUID. A SAFINDEX given
    ''' explicitly is kept.
    ''' </summary>
    <Fact>
    Public Sub ShortcutGetsAGuidIndex()
        Using vDb As New TestDb
            vDb.Make("SAFShortcut")
            vDb.Add("SAFShortcut", "NAME", "Home")
            vDb.Add("SAFShortcut", "NAME", "Away", "SAFINDEX", "kept")
            Dim vFirst As Guid
            Assert.True(Guid.TryParse((vDb.Value("SELECT SAFINDEX AS V FROM SAFShortcut WHERE NAME='Home'")), vFirst))
            Assert.Equal("kept", vDb.Value("SELECT SAFINDEX AS V FROM SAFShortcut WHERE NAME='Away'"))
        End Using
    End Sub

    ''' <summary>
    ''' Two files saved without FILEGUID get two different GUIDs. vFile was made before the rows
    ''' existed, so it needs Init to read them. Clearing FILEGUID on the current record then fails
    ''' with the untranslated keys FileGUID and Err_MustHaveAValue.
    ''' </summary>
    <Fact>
    Public Sub FileGetsAGuidAndNeedsOne()
        Using vDb As New TestDb
            Dim vFile As ISAFObject = vDb.Make("SAFFile")
            vDb.Add("SAFFile", "NAME", "a", "FILENAME", "a.txt")
            vDb.Add("SAFFile", "NAME", "b", "FILENAME", "b.txt")
            Assert.Equal("2", vDb.Value("SELECT COUNT(DISTINCT FILEGUID) AS V FROM SAFFile"))
            vFile.Init()
            vFile.Field("FILEGUID") = ""
            Assert.False(vFile.IsValid)
            Assert.Equal("FileGUIDErr_MustHaveAValue", CStr(vFile.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)))
        End Using
    End Sub

    ''' <summary>
    ''' A SAFINDEX of " safDocNo", leading space included, makes the new entry a system record.
    ''' After SysDiagnostic is set, IsValid is asked again on the same unsaved record and now
    ''' passes.
    ''' </summary>
    <Fact>
    Public Sub OptionListRefusesSystemRecordsUnlessDiagnostic()
        Using vDb As New TestDb
            Dim vOption As ISAFObject = vDb.Make("SAFOptionList")
            vOption.AddNew()
            vOption.Field("SAFINDEX") = " safDocNo"
            Assert.False(vOption.IsValid)
            Assert.Equal("Err_SysRecordChange", CStr(vOption.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)))
            vDb.Server.Attributes(SAFServerAttributeEnum.SysDiagnostic) = True
            Assert.True(vOption.IsValid)
        End Using
    End Sub

    ''' <summary>
    ''' An ISAFObjectImpl hands SAFType, Parent, Init, Field and Update to the object held in its
    ''' SAFOA_Container attribute. Its initial embedded container gives SAFType ISAFObject, has no
    ''' fields and has the impl as Parent.
    ''' </summary>
    <Fact>
    Public Sub ObjectImplHandsWorkToItsContainer()
        Using vDb As New TestDb
            Dim vImpl As ISAFObject = vDb.Make("ISAFObjectImpl", "SAFUTrees", "SAFUser")
            Assert.Equal("ISAFObject", vImpl.SAFType)
            Assert.Same(vDb.Connect, vImpl.SAFConnect)
            Dim vEmbedded As ISAFObject = vImpl.Attributes(ISAFObjectAttributeEnum.SAFOA_Container)
            Assert.Same(vImpl, vEmbedded.Parent)
            Assert.Equal(0, vImpl.Fields.Count)

            Dim vUser As Integer = vDb.Add("SAFUser", "NAME", "Anna")
            vDb.Add("SAFUTrees", "IDSAFUSER", vUser)
            Dim vTrees As ISAFObject = vDb.Server.NewObject("SAFUTrees")
            ' Swapping the container changes SAFType at once. A Parent set afterwards goes to the
            ' new container, not the old one.
            vImpl.Attributes(ISAFObjectAttributeEnum.SAFOA_Container) = vTrees
            Assert.Equal("SAFUTrees", vImpl.SAFType)
            vImpl.Parent = vEmbedded
            Assert.Same(vEmbedded, vTrees.Parent)
            vImpl.Init()
            ' The dotted name writes the linked SAFUser row while SAFINDEX goes to the SAFUTrees
            ' row, and the one Update stores both.
            vImpl.Field("SAFUSER.NAME") = "Bea"
            vImpl.Field("SAFINDEX") = "t1"
            vImpl.Update()
            Assert.Equal("Bea", vDb.Value("SELECT NAME AS V FROM SAFUser"))
            Assert.Equal("t1", vDb.Value("SELECT SAFINDEX AS V FROM SAFUTrees"))
        End Using
    End Sub

    ''' <summary>
    ''' Every class, without any Init, returns SAFOA_ClusterSettings params whose Primary value is
    ''' ID.
    ''' </summary>
    <Theory>
    <InlineData("GRFilter")>
    <InlineData("SAFActionLog")>
    <InlineData("SAFCheckDelete")>
    <InlineData("SAFDay")>
    <InlineData("SAFFile")>
    <InlineData("SAFForms")>
    <InlineData("SAFLanguage")>
    <InlineData("SAFNote")>
    <InlineData("SAFNoteRow")>
    <InlineData("SAFOptionList")>
    <InlineData("SAFScript")>
    <InlineData("SAFShortcut")>
    <InlineData("SAFTree")>
    <InlineData("SAFUDefault")>
    <InlineData("SAFUGroup")>
    <InlineData("SAFURights")>
    <InlineData("SAFUTrees")>
    <InlineData("SAFUser")>
    <InlineData("SAFUserOption")>
    <InlineData("SAFWidget")>
    Public Sub EachClassAnswersItsIndexLayout(ByVal pType As String)
        Using vDb As New TestDb
            Dim vLayout As ISAFParams = vDb.Server.NewObject(pType).Attributes(ISAFObjectAttributeEnum.SAFOA_ClusterSettings)
            Assert.Equal("ID", CStr(vLayout.Value("Primary")))
        End Using
    End Sub

    ''' <summary>
    ''' SAFOA_DependentObjects is a two-dimensional array with one dependent per row: column 0 names
    ''' its table and column 1 a field. Index 79 is SAFUser's 80th entry: SAFUGroup through
    ''' IDGROUPMEMBER, with True in column 2.
    ''' </summary>
    <Fact>
    Public Sub ClassesAnswerTheirDependencyLists()
        Using vDb As New TestDb
            Dim vDepends(,) As Object = vDb.Server.NewObject("SAFUser").Attributes(ISAFObjectAttributeEnum.SAFOA_DependentObjects)
            Assert.Equal({"SAFUGroup", "IDGROUPMEMBER", True}, {vDepends(79, 0), vDepends(79, 1), vDepends(79, 2)})
            Dim vCascade(,) As Object = vDb.Server.NewObject("SAFForms").Attributes(ISAFObjectAttributeEnum.SAFOA_DependentObjects)
            Assert.Equal("SAFUDefault", CStr(vCascade(2, 0)))
            Dim vTree(,) As Object = vDb.Server.NewObject("SAFTree").Attributes(ISAFObjectAttributeEnum.SAFOA_DependentObjects)
            Assert.Equal("SAFUTrees", CStr(vTree(1, 0)))
        End Using
    End Sub

End Class
