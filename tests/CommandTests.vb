''' <summary>The classes' own commands on the stand-in database.</summary>
Public Class CommandTests

    ''' <summary>Keeps each notification as "type: text".</summary>
    Private Class Recorder
        Implements ISAFCallback
        ''' <summary>
        ''' Keeps only the name of each notification's type, as the enuSAFNotifies value's ToString
        ''' gives it. The ID, text and value are dropped, so the tests compare lists of enum names
        ''' in the order the notifications arrived.
        ''' </summary>
        Public ReadOnly Notes As New List(Of String)

        Public Sub Notify(ByVal pID As Integer, ByVal pType As enuSAFNotifies, ByVal pText As String, ByVal pValue As Object) Implements ISAFCallback.Notify
            Notes.Add(pType.ToString())
        End Sub
    End Class

    ''' <summary>
    ''' Runs the language mapping with a Recorder passed as the Callback param, then reads texts
    ''' through both the server's Translate and the SAFLanguage class. The server starts on the
    ''' ENGLISH column. Switching Language to ESTONIAN partway through changes what every later
    ''' Translate reads, including the error text that a new widget reports.
    ''' </summary>
    <Fact>
    Public Sub LanguageMappingGivesTheTexts()
        Using vDb As New TestDb
            Dim vLanguage As ISAFObject = vDb.Make("SAFLanguage", "SAFWidget")
            vDb.Add("SAFLanguage", "SYSTEM", "Old")
            Dim vRecorder As New Recorder
            TestDb.Run(vLanguage, "UpdateLanguageMapping", "Callback", vRecorder)
            ' A run with a callback sends exactly three notices in this order: a start, one other
            ' and a completion.
            Assert.Equal({"SAFNotify_Start", "SAFNotifyOther", "enuSAFNotifyComplete"}, vRecorder.Notes)
            ' Counted after the run, with the Old row stored beforehand, so this checks the table
            ' as the mapping leaves it.
            Assert.Equal("5", vDb.Value("SELECT COUNT(*) AS V FROM SAFLanguage"))
            ' Worked: "Code" translates to itself and Err_MustHaveAValue to " must have a value",
            ' leading space included, so joining them gives the sentence. The widget's error below
            ' joins the same two parts in Estonian.
            Assert.Equal("Code must have a value", vDb.Server.Translate("Code") & vDb.Server.Translate("Err_MustHaveAValue"))
            vDb.Server.Language = "ESTONIAN"
            ' The class's own Translate, asked for the current language, gives the Estonian text
            ' once the server's Language is ESTONIAN.
            Assert.Equal("Kood", CStr(DirectCast(vLanguage, SAFLanguage).Translate("Code", SAFLanguageEnum.langCurrent, SAFLanguageEnum.langEnglish)))
            ' A key with no SAFLanguage row comes back unchanged.
            Assert.Equal("Unknown", vDb.Server.Translate("Unknown"))
            ' A new widget with no CODE fails validation. Its error text comes out as the Estonian
            ' parts of the two keys joined together.
            Dim vWidget As ISAFObject = vDb.Server.NewObject("SAFWidget")
            vWidget.AddNew()
            Assert.False(vWidget.IsValid)
            Assert.Equal("Kood peab olema täidetud", CStr(vWidget.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)))
        End Using
    End Sub

    ''' <summary>
    ''' Fills the check-delete list twice: first with no callback, then on a fresh object with one.
    ''' The count staying at 1179 after the second run shows the list is refilled rather than added
    ''' to.
    ''' </summary>
    <Fact>
    Public Sub CheckDeleteListIsRefilled()
        Using vDb As New TestDb
            Dim vCheck As ISAFObject = vDb.Make("SAFCheckDelete")
            TestDb.Run(vCheck, "UpdateCheckDeleteList")
            Dim vRecorder As New Recorder
            TestDb.Run(vDb.Server.NewObject("SAFCheckDelete"), "UpdateCheckDeleteList", "Callback", vRecorder)
            Assert.Equal("1179", vDb.Value("SELECT COUNT(*) AS V FROM SAFCheckDelete"))
            Assert.Equal("SAFNotify_Start", vRecorder.Notes.First())
            ' Between the start and end notices there are exactly twelve Info notices. Other
            ' notice types in between are not checked.
            Assert.Equal(12, vRecorder.Notes.Where(Function(n) n = "SAFNotify_Info").Count())
            Assert.Equal("SAFNotify_End", vRecorder.Notes.Last())
        End Using
    End Sub

    ''' <summary>
    ''' Fills SAFDay through the view step, once with no stored structure-change value and once with
    ''' 40000. The whole run must finish within 30 seconds.
    ''' </summary>
    <Theory>
    <InlineData(0)>
    <InlineData(40000)>
    Public Sub DaysAreFilledInSeconds(ByVal pLastStrucChange As Integer)
        Using vDb As New TestDb
            Dim vDay As ISAFObject = vDb.Make("SAFDay")
            ' Set, it is below 41093; with no day stored yet the newest day is NULL.
            If pLastStrucChange <> 0 Then vDb.SetLastStrucChange(pLastStrucChange)
            Dim vWatch As Stopwatch = Stopwatch.StartNew()
            TestDb.Run(vDay, "UpdateTableStruc", "Action", "Update_View")
            Assert.True(vWatch.Elapsed.TotalSeconds < 30)
            ' Worked: 1990-01-01 to 2050-01-01 spans 60 years with 15 leap days. That is 60 × 365
            ' + 15 = 21915 days apart, so counting both ends gives 21916 rows.
            Assert.Equal("21916|1990-01-01|2050-01-01", vDb.Value("SELECT COUNT(*) || '|' || MIN(SAFDATE) || '|' || MAX(SAFDATE) AS V FROM SAFDay"))
            ' 1990-01-01 is a Monday in week 1; 1996-12-29 a Sunday in week 52.
            Assert.Equal("1|1", vDb.Value("SELECT WEEKNUM || '|' || CWEEKDAY AS V FROM SAFDay WHERE SAFDATE='1990-01-01'"))
            Assert.Equal("52|7", vDb.Value("SELECT WEEKNUM || '|' || CWEEKDAY AS V FROM SAFDay WHERE SAFDATE='1996-12-29'"))
        End Using
    End Sub

    ''' <summary>
    ''' The step that gives files a FILEGUID runs with no stored value and at 43058, and is skipped
    ''' at 43059. So the NULL FILEGUID stays NULL only in the last case.
    ''' </summary>
    <Theory>
    <InlineData(0, True)>
    <InlineData(43058, True)>
    <InlineData(43059, False)>
    Public Sub FilesWithoutGuidGetOne(ByVal pLastStrucChange As Integer, ByVal pFilled As Boolean)
        Using vDb As New TestDb
            Dim vFile As ISAFObject = vDb.Make("SAFFile")
            If pLastStrucChange <> 0 Then vDb.SetLastStrucChange(pLastStrucChange)
            ' Raw SQL is used because vDb.Add stores files with a GUID already (see
            ' FileGetsAGuidAndNeedsOne), and the row must start with FILEGUID NULL.
            vDb.Connect.ExecuteSQL("INSERT INTO SAFFile (NAME, FILEGUID) VALUES ('a', NULL)")
            TestDb.Run(vFile, "UpdateTableStruc", "Action", "Update_View")
            Assert.Equal(If(pFilled, "0", "1"), vDb.Value("SELECT COUNT(*) AS V FROM SAFFile WHERE FILEGUID IS NULL"))
        End Using
    End Sub

    ''' <summary>
    ''' The view step deletes rows of TYPE 4 only below each type's threshold. SAFForms loses its
    ''' TYPE 4 row at 44161 and keeps both rows at 44162. SAFShortcut loses it with no stored value
    ''' and keeps both at 44162.
    ''' </summary>
    <Theory>
    <InlineData("SAFForms", 44161, "1")>
    <InlineData("SAFForms", 44162, "2")>
    <InlineData("SAFShortcut", 0, "1")>
    <InlineData("SAFShortcut", 44162, "2")>
    Public Sub ViewStepDeletesType4(ByVal pType As String, ByVal pLastStrucChange As Integer, ByVal pLeft As String)
        Using vDb As New TestDb
            Dim vObject As ISAFObject = vDb.Make(pType)
            If pLastStrucChange <> 0 Then vDb.SetLastStrucChange(pLastStrucChange)
            ' SAFForms refuses a record without CODE (see FormsRefuseAnEmptyCodeAndSystemRecords),
            ' so forms get CODE and shortcuts get SAFINDEX.
            Dim vKey As String = If(pType = "SAFForms", "CODE", "SAFINDEX")
            vDb.Add(pType, vKey, "A", "TYPE", 4)
            vDb.Add(pType, vKey, "B", "TYPE", 3)
            TestDb.Run(vObject, "UpdateTableStruc", "Action", "Update_View")
            Assert.Equal(pLeft, vDb.Value("SELECT COUNT(*) AS V FROM " & pType))
        End Using
    End Sub

    ''' <summary>
    ''' Six stored options are read back after the view step and joined with |, with an empty field
    ''' reading as an empty string. With no stored value nothing changes. At 37000 every row
    ''' changes: Auto to -1, DocNo to SourceDocNo, APInvoice to APSDInvoice, Export to E_Invoice,
    ''' CombinedInvoice 1 to Yes, and Pick from empty to 0. At 43900 only CombinedInvoice changes,
    ''' and at 43909 none does.
    ''' </summary>
    <Theory>
    <InlineData(0, "Auto|DocNo|APInvoice|Export|1|")>
    <InlineData(37000, "-1|SourceDocNo|APSDInvoice|E_Invoice|Yes|0")>
    <InlineData(43900, "Auto|DocNo|APInvoice|Export|Yes|")>
    <InlineData(43909, "Auto|DocNo|APInvoice|Export|1|")>
    Public Sub UserOptionStepsRunBelowTheirThresholds(ByVal pLastStrucChange As Integer, ByVal pExpected As String)
        Using vDb As New TestDb
            Dim vOption As ISAFObject = vDb.Make("SAFUserOption", "SAFOptionList")
            If pLastStrucChange <> 0 Then vDb.SetLastStrucChange(pLastStrucChange)
            ' The option list entry gives Pick the TYPE ID. Pick's own OPTVALUE is stored empty
            ' and becomes 0 only in the 37000 case.
            vDb.Add("SAFOptionList", "CATEGORY", "C", "NAME", "Pick", "TYPE", "ID")
            vDb.Add("SAFUserOption", "IDSAFUSER", 1, "CATEGORY", "C", "NAME", "EnterDocument", "OPTVALUE", "Auto")
            vDb.Add("SAFUserOption", "IDSAFUSER", 1, "CATEGORY", "C", "NAME", "DocNo")
            vDb.Add("SAFUserOption", "IDSAFUSER", 1, "CATEGORY", "APInvoice", "NAME", "X")
            vDb.Add("SAFUserOption", "IDSAFUSER", 1, "CATEGORY", "Export", "NAME", "AddDebtsToDirectDebits")
            vDb.Add("SAFUserOption", "IDSAFUSER", 1, "CATEGORY", "A.SDInvoice", "NAME", "CombinedInvoice", "OPTVALUE", "1")
            vDb.Add("SAFUserOption", "IDSAFUSER", 1, "CATEGORY", "C", "NAME", "Pick")
            TestDb.Run(vOption, "UpdateTableStruc", "Action", "Update_View")
            Dim vFound As New List(Of String)
            ' Each entry names one column. The Replace inserts the alias V before FROM, matching
            ' the V column that every vDb.Value query here reads.
            For Each vSQL As String In {"OPTVALUE FROM SAFUserOption WHERE NAME='EnterDocument'", "NAME FROM SAFUserOption WHERE NAME LIKE '%DocNo'",
                                        "CATEGORY FROM SAFUserOption WHERE NAME='X'", "CATEGORY FROM SAFUserOption WHERE NAME='AddDebtsToDirectDebits'",
                                        "OPTVALUE FROM SAFUserOption WHERE NAME='CombinedInvoice'", "OPTVALUE FROM SAFUserOption WHERE NAME='Pick'"}
                vFound.Add(vDb.Value("SELECT " & vSQL.Replace(" FROM", " AS V FROM")))
            Next
            Assert.Equal(pExpected, String.Join("|", vFound))
        End Using
    End Sub

    ''' <summary>
    ''' The filter condition turns into SQL only at 40780. Above that, or with no stored value,
    ''' FSQLCONDITION stays empty. Worked: OBJECTNAME SAFUser with #.NAME='Anna' gives SELECT ID
    ''' FROM [SAFUser] WHERE NAME='Anna', with the #. prefix dropped.
    ''' </summary>
    <Theory>
    <InlineData(0, "")>
    <InlineData(40780, "SELECT ID FROM [SAFUser] WHERE NAME='Anna'")>
    <InlineData(40781, "")>
    Public Sub RightsGetTheirFilterSql(ByVal pLastStrucChange As Integer, ByVal pExpected As String)
        Using vDb As New TestDb
            Dim vRights As ISAFObject = vDb.Make("SAFURights", "SAFUser")
            If pLastStrucChange <> 0 Then vDb.SetLastStrucChange(pLastStrucChange)
            vDb.Add("SAFURights", "OBJECTNAME", "SAFUser", "FCONDITION", "#.NAME='Anna'")
            TestDb.Run(vRights, "UpdateTableStruc", "Action", "Update_View")
            Assert.Equal(pExpected, vDb.Value("SELECT FSQLCONDITION AS V FROM SAFURights"))
        End Using
    End Sub

    ''' <summary>
    ''' Of the three notes, AfterUpdate closes (STATUS F, ENDDATE today) only the TYPE 2 note whose
    ''' one row is F. The TYPE 2 note with an open row and the TYPE 1 note with no rows stay O. Once
    ''' all rows are finished, AfterUpdate on a row closes that row's note as well.
    ''' </summary>
    <Fact>
    Public Sub NoteClosesWhenAllRowsAreFinished()
        Using vDb As New TestDb
            Dim vNote As ISAFObject = vDb.Make("SAFNote", "SAFNoteRow")
            Dim vDone As Integer = vDb.Add("SAFNote", "TYPE", "2", "STATUS", "O")
            Dim vOpen As Integer = vDb.Add("SAFNote", "TYPE", "2", "STATUS", "O")
            Dim vType1 As Integer = vDb.Add("SAFNote", "TYPE", "1", "STATUS", "O")
            vDb.Add("SAFNoteRow", "IDSAFNOTE", vDone, "STATUS", "F")
            Dim vRow As Integer = vDb.Add("SAFNoteRow", "IDSAFNOTE", vOpen, "STATUS", "O")
            For Each vID As Integer In {vDone, vOpen, vType1}
                ' Each call hands back the ID it was given as ReturnID.
                Assert.Equal(vID, CInt(TestDb.Run(vNote, "AfterUpdate", "ID", vID).Value("ReturnID")))
            Next
            ' Ordering by ID makes the joined statuses read in the order done, open, type 1. A
            ' missing ENDDATE shows as '-'.
            Dim vStatus As String = "SELECT group_concat(STATUS || COALESCE(ENDDATE, '-'), '|') AS V FROM (SELECT * FROM SAFNote ORDER BY ID)"
            Dim vToday As String = Date.Today.ToString("yyyy-MM-dd")
            Assert.Equal("F" & vToday & "|O-|O-", vDb.Value(vStatus))
            vDb.Connect.ExecuteSQL("UPDATE SAFNoteRow SET STATUS='F'")
            ' The row object's AfterUpdate closes the note that was still open. The TYPE 1 note is
            ' left as it was.
            Assert.Equal(vRow, CInt(TestDb.Run(vDb.Server.NewObject("SAFNoteRow"), "AfterUpdate", "ID", vRow).Value("ReturnID")))
            Assert.Equal("F" & vToday & "|F" & vToday & "|O-", vDb.Value(vStatus))
        End Using
    End Sub

End Class
