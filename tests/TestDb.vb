''' <summary>A new database file with the stand-in connection, for one test.</summary>
Public Class TestDb
    Implements IDisposable

    Private ReadOnly mFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "saf-test-" & Guid.NewGuid().ToString("N") & ".db")
    Public ReadOnly Connect As New SAFConnection(mFile)

    Public ReadOnly Property Server As SAFServer
        Get
            Return CType(Connect.Parent, SAFServer)
        End Get
    End Property

    ''' <summary>Makes the tables of the types, then gives a new object of the first.</summary>
    Public Function Make(ByVal ParamArray pTypes() As String) As ISAFObject
        For Each vType As String In pTypes
            Server.NewObject(vType).Execute("UpdateTableStruc")
        Next
        Return Server.NewObject(pTypes(0))
    End Function

    ''' <summary>Adds a record through a new object of the type as the example does; its ID.</summary>
    Public Function Add(ByVal pType As String, ByVal ParamArray pValues() As Object) As Integer
        Dim vObject As ISAFObject = Server.NewObject(pType)
        vObject.AddNew()
        For i As Integer = 0 To pValues.Length - 1 Step 2
            vObject.Field(CStr(pValues(i))) = pValues(i + 1)
        Next
        Assert.True(vObject.IsValid, CStr(vObject.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)))
        vObject.Update()
        Return CInt(vObject.Field("ID"))
    End Function

    ''' <summary>Runs a command with params NAME, value... ("ID" as the record ID); the params after it.</summary>
    Public Shared Function Run(ByVal pObject As ISAFObject, ByVal pCommand As String, ByVal ParamArray pValues() As Object) As ISAFParams
        Dim vParams As ISAFParams = New SAFParams
        For i As Integer = 0 To pValues.Length - 1 Step 2
            If CStr(pValues(i)) = "ID" Then vParams.Value("ID", "1") = pValues(i + 1) Else vParams.Value(CStr(pValues(i))) = pValues(i + 1)
        Next
        pObject.Execute(pCommand, vParams)
        Return vParams
    End Function

    ''' <summary>Column V of the first row of a query.</summary>
    Public Function Value(ByVal pSQL As String) As String
        Return Convert.ToString(Server.InitObject(pSQL, "", "", "").Field("V"), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Sub SetLastStrucChange(ByVal pValue As Integer)
        Make("SAFUserOption")
        Add("SAFUserOption", "IDSAFUSER", 0, "CATEGORY", "Database", "NAME", "LastStrucChange", "OPTVALUE", pValue)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Connect.Dispose()
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools()
        IO.File.Delete(mFile)
    End Sub
End Class
