''' <summary>SAFForms duplicate, FormToScript, ScriptToForm; SAFTree TreeToScript, ScriptToTree.</summary>
Public Class ScriptTests

    ''' <summary>
    ''' Joins the listed columns with SQLite's || operator and a '|' separator, so "CODE,NAME"
    ''' becomes CODE || '|' || NAME and the row reads as "F1|First"; the ID goes through CInt so the
    ''' query gets a plain number.
    ''' </summary>
    Private Shared Function Row(ByVal pDb As TestDb, ByVal pType As String, ByVal pID As Object, ByVal pColumns As String) As String
        Return pDb.Value("SELECT " & pColumns.Replace(",", " || '|' || ") & " AS V FROM " & pType & " WHERE ID=" & CInt(pID))
    End Function

    <Fact>
    Public Sub FormToScriptGivesTheStoredFields()
        Using vDb As New TestDb
            Dim vForms As ISAFObject = vDb.Make("SAFForms")
            Dim vID As Integer = vDb.Add("SAFForms", "CODE", "F1", "NAME", "First", "HEIGHT", 40)
            Dim vParams As ISAFParams = TestDb.Run(vForms, "FormToScript", "ID", vID)
            Dim vScript As String = CStr(vParams.Value("Script"))
            Assert.Contains("CODE=F1" & vbLf, vScript)
            Assert.Contains("NAME=First" & vbLf, vScript)
            Assert.Contains("HEIGHT=40" & vbLf, vScript)
            ' HELPID is removed first because its "HELPID=…" line would otherwise match "ID=…";
            ' only then can the check show the record ID itself is not written out.
            Assert.DoesNotContain("ID=" & vID & vbLf, vScript.Replace("HELPID", ""))
        End Using
    End Sub

    <Fact>
    Public Sub FormComesBackFromItsScript()
        Using vDb As New TestDb
            Dim vForms As ISAFObject = vDb.Make("SAFForms")
            ' The text mixes CRLF, LF, a literal backslash-n and a trailing backslash, so the
            ' round trip has to keep real line breaks and backslashes apart.
            Dim vText As String = "line 1" & vbCrLf & "line\n 2" & vbLf & "\"
            Dim vID As Integer = vDb.Add("SAFForms", "CODE", "F1", "SCRIPT", vText, "LAYOUT", "a=b", "WIDTH", 7)
            Dim vScript As Object = TestDb.Run(vForms, "FormToScript", "ID", vID).Value("Script")
            ' With the table emptied, the form can only come back from the script.
            vDb.Connect.ExecuteSQL("DELETE FROM SAFForms")
            Dim vParams As ISAFParams = TestDb.Run(vForms, "ScriptToForm", "Script", vScript)
            Dim vNew As Integer = CInt(vParams.Value("ReturnID"))
            ' After Init, a fresh object is expected to sit on the restored record, the only row
            ' left.
            Dim vForm As ISAFObject = vDb.Server.NewObject("SAFForms")
            vForm.Init()
            Assert.Equal(vNew, CInt(vForm.Field("ID")))
            Assert.Equal(vText, CStr(vForm.Field("SCRIPT")))
            ' SAFINDEX is expected to come back equal to the code, F1.
            Assert.Equal("F1|a=b|7|F1", Row(vDb, "SAFForms", vNew, "CODE,LAYOUT,WIDTH,SAFINDEX"))
            Assert.Equal("CodeErr_MustHaveAValue", Assert.ThrowsAny(Of Exception)(Sub() TestDb.Run(vForms, "ScriptToForm", "Script", "NAME=No code")).Message)
            Assert.Equal("Err_SysRecordChange", Assert.ThrowsAny(Of Exception)(Sub() TestDb.Run(vForms, "ScriptToForm", "Script", "CODE=F2" & vbLf & "SAFINDEX=SAFX")).Message)
            ' A count of 1 shows that neither rejected script added a record.
            Assert.Equal("1", vDb.Value("SELECT COUNT(*) AS V FROM SAFForms"))
        End Using
    End Sub

    <Fact>
    Public Sub DuplicateMakesANewCodeAndIndex()
        Using vDb As New TestDb
            Dim vForms As ISAFObject = vDb.Make("SAFForms")
            Dim vID As Integer = vDb.Add("SAFForms", "CODE", "F1", "NAME", "First", "SAFINDEX", "IX", "DXCODE", "DX")
            Dim vCopy As Object = TestDb.Run(vForms, "duplicate", "ID", vID).Value("ReturnID")
            ' The copy is expected to keep CODE and NAME and have SAFINDEX F1 instead of IX, while
            ' DXCODE must differ from DX.
            Assert.Equal("F1|First|F1", Row(vDb, "SAFForms", vCopy, "CODE,NAME,SAFINDEX"))
            Assert.NotEqual("DX", Row(vDb, "SAFForms", vCopy, "DXCODE"))
            Assert.Equal("2", vDb.Value("SELECT COUNT(*) AS V FROM SAFForms"))
        End Using
    End Sub

    <Fact>
    Public Sub TreeGoesOutAndComesBack()
        Using vDb As New TestDb
            Dim vTree As ISAFObject = vDb.Make("SAFTree")
            ' NAMEEST holds a line break, to check that it survives the script.
            Dim vID As Integer = vDb.Add("SAFTree", "NAME", "Root", "NAMEEST", "Juur" & vbLf & "puu", "NLEVEL", 1)
            Dim vScript As Object = TestDb.Run(vTree, "TreeToScript", "ID", vID).Value("Script")
            Assert.Contains("NAME=Root" & vbLf, CStr(vScript))
            Dim vNew As Object = TestDb.Run(vTree, "ScriptToTree", "Script", vScript).Value("ReturnID")
            ' The original record still exists, so ScriptToTree has to create a new record.
            Assert.NotEqual(vID, CInt(vNew))
            Assert.Equal("Root|Juur" & vbLf & "puu|1", Row(vDb, "SAFTree", vNew, "NAME,NAMEEST,NLEVEL"))
        End Using
    End Sub

End Class
