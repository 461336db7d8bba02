' The example host: opens a database file through the stand-in connection, makes an object of
' the given type with the server's NewObject and runs one command on it.
'   example <database file> <type> list | add NAME=value... | edit ID=n NAME=value... | delete ID=n
'   example <database file> <type> <command> [NAME=value...]   (the object's Execute)
Module Program

    ''' <summary>
    ''' Parses the command line, turns each argument after the third into a name/value pair, and
    ''' opens a connection whose parent server creates the object by its type name. The list command
    ''' prints each record with ID first, then every non-link field other than ID. Add, edit and
    ''' delete create or find a record, copy the pairs into its fields, and save only after IsValid
    ''' passes. Any other command goes to the object's Execute, with the pairs in a params set and a
    ''' callback that prints notifications. Exit codes are 0 on success, 1 on an error or invalid
    ''' data, and 2 on bad usage.
    ''' </summary>
    Function Main(ByVal pArgs As String()) As Integer
        If pArgs.Length < 3 Then
            Console.Error.WriteLine("usage: example <database file> <type> <command> [NAME=value ...]")
            Return 2
        End If
        Dim vValues As New List(Of KeyValuePair(Of String, String))
        For Each vArg As String In pArgs.Skip(3)
            ' A count of 2 splits at the first "=" only, so "NAME=a=b" gives key NAME and value
            ' "a=b". An argument without "=" gets an empty value.
            Dim vParts As String() = vArg.Split("="c, 2)
            vValues.Add(New KeyValuePair(Of String, String)(vParts(0), If(vParts.Length > 1, vParts(1), "")))
        Next
        Using vConnect As New SAFConnection(pArgs(0))
            Dim vServer As SAFServer = CType(vConnect.Parent, SAFServer)
            Dim vObject As ISAFObject = vServer.NewObject(pArgs(1))
            Try
                Select Case pArgs(2).ToLowerInvariant()
                    Case "list"
                        vObject.Init()
                        Do While Not vObject.EOF
                            Dim vLine As New List(Of String) From {"ID=" & Text(vObject.Field("ID"))}
                            For i As Integer = 0 To vObject.Fields.Count - 1
                                Dim vField As ISAFField = vObject.Fields(i)
                                ' Linked fields are skipped, and CR and LF are escaped so each
                                ' record stays on one output line.
                                If vField.LinkObject = "" AndAlso vField.Name.ToUpperInvariant() <> "ID" Then vLine.Add(vField.Name & "=" & Text(vObject.Field(vField.Name)).Replace(vbCr, "\r").Replace(vbLf, "\n"))
                            Next
                            Console.WriteLine(String.Join(" ", vLine))
                            vObject.NextRec()
                        Loop
                    Case "add", "edit", "delete"
                        If pArgs(2).ToLowerInvariant() = "add" Then
                            vObject.AddNew()
                        Else
                            ' Edit and delete need an ID pair. First throws when none is given and
                            ' CLng throws on a non-numeric value; the Catch below reports either
                            ' one and returns 1.
                            vObject.Filter = "ID=" & CLng(vValues.First(Function(v) v.Key.ToUpperInvariant() = "ID").Value)
                            vObject.Init()
                            If vObject.EOF Then Throw New ArgumentException("No " & pArgs(1) & " record with that ID")
                            If pArgs(2).ToLowerInvariant() = "delete" Then
                                vObject.Delete()
                                Console.WriteLine("deleted")
                                ' Delete returns here, before any field is written.
                                Return 0
                            End If
                        End If
                        For Each vValue In vValues.Where(Function(v) v.Key.ToUpperInvariant() <> "ID")
                            vObject.Field(vValue.Key) = vValue.Value
                        Next
                        If Not vObject.IsValid Then
                            Console.Error.WriteLine(vObject.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription))
                            Return 1
                        End If
                        vObject.Update()
                        Console.WriteLine(vObject.Field("ID"))
                    Case Else
                        Dim vParams As ISAFParams = vServer.newISAFParams()
                        For Each vValue In vValues
                            ' ID goes under the "1" sub-key, the same place Execute stores pID
                            ' when it builds params itself.
                            If vValue.Key.ToUpperInvariant() = "ID" Then vParams.Value("ID", "1") = vValue.Value Else vParams.Value(vValue.Key) = vValue.Value
                        Next
                        vParams.Value("Callback") = New ConsoleCallback
                        Console.WriteLine("Result: " & Text(vObject.Execute(pArgs(2), vParams)))
                        If vParams.Exists("ReturnID") Then Console.WriteLine("ReturnID: " & Text(vParams.Value("ReturnID")))
                        If vParams.Exists("Script") Then Console.WriteLine("Script:" & vbLf & Text(vParams.Value("Script")))
                End Select
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                Return 1
            End Try
        End Using
        Return 0
    End Function

    Private Function Text(ByVal pValue As Object) As String
        ' Dates use a fixed invariant format, so the output does not depend on the current
        ' culture.
        If TypeOf pValue Is Date Then Return CDate(pValue).ToString("yyyy-MM-dd HH:mm:ss")
        Return Convert.ToString(pValue, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Prints each notification of a command.</summary>
    Private Class ConsoleCallback
        Implements ISAFCallback

        Public Sub Notify(ByVal pID As Integer, ByVal pType As enuSAFNotifies, ByVal pText As String, ByVal pValue As Object) Implements ISAFCallback.Notify
            Console.WriteLine(pType.ToString() & ": " & pText)
        End Sub
    End Class

End Module
