' Stand-in for the framework's server (what a connection's Parent is): params, texts from the
' SAFLanguage table, server attributes that the host sets, and objects by type.

Namespace Mellaria.SAF.SAFHost

    Public Class SAFServer
        Private ReadOnly mConnect As SAFConnection
        Private ReadOnly mAttributes As New Dictionary(Of SAFServerAttributeEnum, Object)
        Private Shared mClasses As Dictionary(Of String, Type)

        ''' <summary>The SAFLanguage column that Translate reads: ENGLISH, ESTONIAN or RUSSIAN.</summary>
        Public Property Language As String = "ENGLISH"

        Friend Sub New(ByVal pConnect As SAFConnection)
            mConnect = pConnect
        End Sub

        Public Function newISAFParams() As ISAFParams
            Return New SAFParams
        End Function

        ''' <summary>The text of pKey (column SYSTEM of SAFLanguage) in the server's language, else
        ''' pKey itself. The languages the caller names do not change it.</summary>
        Public Function Translate(ByVal pKey As String, Optional ByVal pFrom As Object = Nothing, Optional ByVal pTo As Object = Nothing) As String
            Dim vColumn As String = Language.ToUpperInvariant()
            If Array.IndexOf({"ENGLISH", "ESTONIAN", "RUSSIAN"}, vColumn) < 0 Then Return pKey
            Try
                Dim vRows = mConnect.Read("SELECT " & vColumn & " AS TEXT FROM SAFLanguage WHERE SYSTEM=@p0", pKey)
                If vRows.Count > 0 AndAlso vRows(0)("TEXT") IsNot Nothing Then Return CStr(vRows(0)("TEXT"))
            Catch ex As SqliteException
            End Try
            Return pKey
        End Function

        Public Property Attributes(ByVal pIndex As SAFServerAttributeEnum) As Object
            Get
                Dim vValue As Object = False
                mAttributes.TryGetValue(pIndex, vValue)
                Return vValue
            End Get
            Set(ByVal pValue As Object)
                mAttributes(pIndex) = pValue
            End Set
        End Property

        ''' <summary>An engine object over pSQL (with filter and order where given), already read.</summary>
        Public Function InitObject(ByVal pSQL As String, ByVal pFilter As String, ByVal pOrder As String, ByVal pTag As Object, Optional ByVal pType As SAFRecordSetType = SAFRecordSetType.SAFDynaset) As ISAFObject
            Dim vObject As New SAFObjectImpl(mConnect) With {.Query = pSQL, .Filter = pFilter, .Order = pOrder, .Tag = pTag}
            vObject.Init()
            Return vObject
        End Function

        ''' <summary>The project's class whose ProgId is "type_NET.type", else a plain engine object
        ''' over table pType; connected.</summary>
        Public Function NewObject(ByVal pType As String) As ISAFObject
            Dim vClass As Type = Nothing
            Dim vObject As ISAFObject
            If ProjectClasses().TryGetValue(pType & "_NET." & pType, vClass) Then
                vObject = CType(Activator.CreateInstance(vClass), ISAFObject)
            Else
                vObject = New SAFObjectImpl(mConnect, pType) With {.Query = "SELECT * FROM [" & pType.Replace("]", "]]") & "]"}
            End If
            vObject.SAFConnect = mConnect
            Return vObject
        End Function

        ''' <summary>The classes by ProgId of the program's own assemblies, as a registry would give them.</summary>
        Private Shared Function ProjectClasses() As Dictionary(Of String, Type)
            If mClasses IsNot Nothing Then Return mClasses
            Dim vClasses As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
            For Each vFile As String In IO.Directory.GetFiles(AppContext.BaseDirectory, "*.dll")
                Dim vName As String = IO.Path.GetFileName(vFile)
                If Array.Exists({"System.", "Microsoft.", "xunit", "testhost", "SQLitePCLRaw", "Newtonsoft", "NuGet", "coverlet"}, Function(p) vName.StartsWith(p, StringComparison.OrdinalIgnoreCase)) Then Continue For
                Dim vTypes As Type()
                Try
                    vTypes = Assembly.Load(AssemblyName.GetAssemblyName(vFile)).GetTypes()
                Catch ex As Exception
                    Continue For
                End Try
                For Each vType As Type In vTypes
                    Dim vProgId As ProgIdAttribute = vType.GetCustomAttribute(Of ProgIdAttribute)()
                    If vProgId IsNot Nothing AndAlso GetType(ISAFObject).IsAssignableFrom(vType) Then vClasses(vProgId.Value) = vType
                Next
            Next
            mClasses = vClasses
            Return vClasses
        End Function
    End Class

End Namespace
