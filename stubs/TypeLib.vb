' Stand-in for the framework's type library (interfaces): the members that the project's classes
' implement or call, so that they compile and run against the stand-in engine in stubs/.

Namespace Mellaria.SAF.SAFTypeLibNET

    Public Interface ISAFObject
        ReadOnly Property SAFType() As String
        ReadOnly Property Count() As Integer
        ReadOnly Property LinkProperty() As ISAFProperty
        ReadOnly Property Fields() As ISAFFields
        Property Field(ByVal pIndex As String) As Object
        Property Order() As String
        Property Query() As String
        Property Filter() As String
        ReadOnly Property BOF() As Boolean
        ReadOnly Property EOF() As Boolean
        ReadOnly Property IsValid() As Boolean
        Property Bookmark() As Object
        Property Attributes(ByVal pIndex As ISAFObjectAttributeEnum) As Object
        Property SAFConnect() As ISAFConnect
        Property Parent() As ISAFObject
        Property Tag() As Object
        Function Execute(ByVal pName As String, Optional ByRef pParams As ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object
        Function Init() As Boolean
        Function AddNew() As Boolean
        Function Update() As Boolean
        Function CancelUpdate() As Boolean
        Function Delete() As Boolean
        Function Move(ByVal pOff As Integer, Optional ByVal pStart As Object = Nothing) As Boolean
        Function FirstRec() As Boolean
        Function LastRec() As Boolean
        Function PrevRec() As Boolean
        Function NextRec() As Boolean
        Function Requery(Optional ByVal pMemberQuery As Boolean = True, Optional ByVal pDeep As Boolean = False, Optional ByVal pLocalQuery As Boolean = False) As Boolean
        Function Find(ByVal pFind As String, Optional ByVal pDirection As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean
        Function ChangeStructure(ByVal pFields As ISAFFields) As Boolean
        Function GetRows(Optional ByVal pRows As Integer = -1, Optional ByVal pStart As Object = Nothing, Optional ByVal pFields As Object = Nothing, Optional ByVal pIncludeBookmarks As Boolean = True) As Object
    End Interface

    Public Interface ISAFConnect
        ReadOnly Property Parent() As Object
        Function GetISAFObjectImpl() As ISAFObject
        Function ExecuteSQL(ByVal pSQL As String, Optional ByVal pMode As SQLExecuteEnum = 0) As Object
        Function GetOption(ByVal pUser As Integer, ByVal pCategory As String, ByVal pName As String, ByVal pDefault As Object, Optional ByVal pFlag As Boolean = False) As Object
        Function GetUserOption(ByVal pUser As Integer, ByVal pCategory As String, ByVal pName As String, ByVal pDefault As Object, Optional ByVal pFlag As Boolean = False) As Object
        Function Execute(ByVal pName As String, ByVal pParams As ISAFParams) As Object
    End Interface

    Public Interface ISAFFields
        ReadOnly Property Count() As Integer
        Default ReadOnly Property Item(ByVal pIndex As Object) As ISAFField
        Sub Clear()
        Function newField() As ISAFField
        Sub Add(ByVal pField As ISAFField)
    End Interface

    Public Interface ISAFField
        Property Name() As String
        Property FType() As SAFDataType
        Property Size() As Integer
        Property DefaultValue() As String
        Property Attributes(ByVal pIndex As ISAFFieldAttributeEnum) As Object
        Property IndexType() As IndexTypeEnum
        Property LinkObject() As String
        Property LinkAttributes() As LinkAttributeEnum
        Property LinkQuery() As String
        ReadOnly Property LinkProperty() As ISAFProperty
    End Interface

    Public Interface ISAFProperty
        Property Name() As String
        Property Value() As Object
    End Interface

    Public Interface ISAFCallback
        Sub Notify(ByVal pID As Integer, ByVal pType As enuSAFNotifies, ByVal pText As String, ByVal pValue As Object)
    End Interface

End Namespace

Namespace Mellaria.SAF

    ''' <summary>The value assignments that the classes call as let_Field and let_Attributes.</summary>
    Public Module SAFLetExtensions
        <System.Runtime.CompilerServices.Extension>
        Public Sub let_Field(ByVal pObject As SAFTypeLibNET.ISAFObject, ByVal pIndex As String, ByVal pValue As Object)
            pObject.Field(pIndex) = pValue
        End Sub

        <System.Runtime.CompilerServices.Extension>
        Public Sub let_Attributes(ByVal pObject As SAFTypeLibNET.ISAFObject, ByVal pIndex As SAFTypeLibNET.ISAFObjectAttributeEnum, ByVal pValue As Object)
            pObject.Attributes(pIndex) = pValue
        End Sub
    End Module

End Namespace
