' Stand-in for the framework's params library: named values, each of which may hold named
' sub-values, names compared without case.
Namespace Mellaria.SAF.SAFParamsTypeLib

    Public Interface ISAFParams
        Function Exists(ByVal pName As String) As Boolean
        ReadOnly Property Item(ByVal pName As String) As Object
        Property Value(ByVal pName As String, Optional ByVal pSubName As String = Nothing) As Object
    End Interface

    Public Class SAFParams
        Implements ISAFParams

        Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mChildren As New Dictionary(Of String, SAFParams)(StringComparer.OrdinalIgnoreCase)

        Public Function Exists(ByVal pName As String) As Boolean Implements ISAFParams.Exists
            Return mValues.ContainsKey(pName) OrElse mChildren.ContainsKey(pName)
        End Function

        Public ReadOnly Property Item(ByVal pName As String) As Object Implements ISAFParams.Item
            Get
                Return Value(pName)
            End Get
        End Property

        Public Property Value(ByVal pName As String, Optional ByVal pSubName As String = Nothing) As Object Implements ISAFParams.Value
            Get
                If pSubName Is Nothing Then
                    Dim vValue As Object = Nothing
                    mValues.TryGetValue(pName, vValue)
                    Return vValue
                End If
                Dim vChild As SAFParams = Nothing
                If Not mChildren.TryGetValue(pName, vChild) Then Return Nothing
                Return vChild.Value(pSubName)
            End Get
            Set(ByVal pValue As Object)
                If pSubName Is Nothing Then
                    mValues(pName) = pValue
                    Return
                End If
                If Not mChildren.ContainsKey(pName) Then mChildren(pName) = New SAFParams
                mChildren(pName).Value(pSubName) = pValue
            End Set
        End Property
    End Class

End Namespace
