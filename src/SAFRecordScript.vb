Option Compare Text

''' <summary>
''' The script text of a record, shared by SAFForms (FormToScript, ScriptToForm, duplicate) and
''' SAFTree (TreeToScript, ScriptToTree): one line NAME=value per stored field, ID left out. In a
''' value a backslash reads \\, a carriage return \r and a line feed \n, so every text comes back
''' as it went out, line breaks included. A field with no value has no line.
''' </summary>
Friend Module SAFRecordScript

    ''' <summary>
    ''' The record of type pType whose ID is in params ("ID", "1"), read in an object of its own.
    ''' </summary>
    Friend Function ReadRecord(ByVal pConnect As ISAFConnect, ByVal pType As String, ByVal pParams As ISAFParams) As ISAFObject
        ReadRecord = pConnect.Parent.NewObject(pType)
        ReadRecord.Filter = "ID=" & CLng(ParamsValue(pParams, "ID", "1"))
        ReadRecord.Init()
    End Function

    ''' <summary>
    ''' The stored fields (those that are not links) of the current record of pData, but ID and
    ''' the fields named in pLeftOut.
    ''' </summary>
    Friend Function RecordToScript(ByVal pData As ISAFObject, ByVal ParamArray pLeftOut() As String) As String
        If pData.EOF Then Err.Raise(5, pData.SAFType, "No " & pData.SAFType & " record")
        Dim vScript As New StringBuilder
        For i As Integer = 0 To pData.Fields.Count - 1
            Dim vField As ISAFField = pData.Fields(i)
            If vField.LinkObject <> "" OrElse vField.Name = "ID" OrElse Array.IndexOf(pLeftOut, vField.Name.ToUpperInvariant()) >= 0 Then Continue For
            Dim vValue As Object = pData.Field(vField.Name)
            If vValue Is Nothing OrElse IsDBNull(vValue) Then Continue For
            Dim vText As String = If(TypeOf vValue Is Date, CDate(vValue).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), Convert.ToString(vValue, CultureInfo.InvariantCulture))
            vScript.Append(vField.Name).Append("="c).Append(vText.Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n")).Append(vbLf)
        Next
        Return vScript.ToString()
    End Function

    ''' <summary>
    ''' Writes each NAME=value line of pScript into pObject's current (new) record through Field.
    ''' </summary>
    Friend Sub ScriptToRecord(ByVal pObject As ISAFObject, ByVal pScript As String)
        For Each vLine As String In Split(pScript, vbLf)
            Dim vAt As Integer = InStr(vLine, "=")
            If vAt = 0 Then Continue For
            Dim vValue As New StringBuilder
            Dim i As Integer = vAt
            Do While i < vLine.Length
                Dim vChar As Char = vLine(i)
                If vChar = "\"c AndAlso i + 1 < vLine.Length Then
                    i += 1
                    vChar = vLine(i)
                    If vChar = "r"c Then vChar = ChrW(13) Else If vChar = "n"c Then vChar = ChrW(10)
                End If
                vValue.Append(vChar)
                i += 1
            Loop
            pObject.Field(Left(vLine, vAt - 1)) = vValue.ToString()
        Next
    End Sub

End Module
