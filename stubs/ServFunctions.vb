' Stand-in for the framework's helper functions (ParamsValue, SQLDate, GetDXCode).

Namespace Mellaria.SAF.ServFunctions

    Public Module SAFServFunctions
        ''' <summary>The value at a path of names: one name for a value, two for a sub-value. The
        ''' path may also come as one array.</summary>
        Public Property ParamsValue(ByVal pParams As ISAFParams, ByVal ParamArray pPath() As Object) As Object
            Get
                If pPath.Length = 1 Then Return pParams.Value(CStr(pPath(0)))
                Return pParams.Value(CStr(pPath(0)), CStr(pPath(1)))
            End Get
            Set(ByVal pValue As Object)
                If pPath.Length = 1 Then
                    pParams.Value(CStr(pPath(0))) = pValue
                Else
                    pParams.Value(CStr(pPath(0)), CStr(pPath(1))) = pValue
                End If
            End Set
        End Property

        ''' <summary>A date literal that the stand-in database reads: a Date or an OLE date serial,
        ''' with its time when pWithTime is set. The third flag changes nothing on SQLite, which reads
        ''' one date form only.</summary>
        Public Function SQLDate(ByVal pDate As Object, Optional ByVal pWithTime As Boolean = False, Optional ByVal pLocal As Boolean = False) As String
            Dim vDate As Date = If(TypeOf pDate Is Date, CDate(pDate), Date.FromOADate(CDbl(pDate)))
            Return "'" & vDate.ToString(If(pWithTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), Globalization.CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>A new code for a record of pObject's type, unique per call.</summary>
        Public Function GetDXCode(ByVal pObject As SAFTypeLibNET.ISAFObject, ByVal pPrefix As String) As String
            Return pPrefix & pObject.SAFType & "_" & Guid.NewGuid().ToString("N")
        End Function
    End Module

End Namespace
