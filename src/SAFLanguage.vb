' Fills the SAFLanguage table with translated texts. GenLanguageMapping calls LMap once per key,
' and LMap builds and runs one INSERT through mSAFConnect for each key. When mCB is set, LMap also
' reports progress through it. mSAFConnect must be set before GenLanguageMapping runs, because
' LMap uses it without a check.
Option Compare Text
Option Explicit On

Imports Mellaria.SAF.SAFTypeLibNET

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("SAFLanguage_NET.SAFLanguage")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Partial Public Class SAFLanguage
	Implements ISAFObject

    Private mSAFConnect As ISAFConnect
    Private mData As ISAFObject
    Private mParent As ISAFObject
    Private mErrorDescription As String = ""
    ''' <summary>
    ''' Optional; when it is Nothing, LMap sends no progress notices and does not count rows.
    ''' </summary>
    Private mCB As ISAFCallback

    Private Sub LMap(ByVal vSystem As String, ByVal vEnglish As String, ByVal vEstonian As String, ByVal vRussian As String)
        ' Static, so the count lasts across calls on the same instance.
        Static LCount As Integer

        If Not mCB Is Nothing Then
            ' The count is tested before it is increased, so notices go out on calls 1, 101, 201
            ' and so on.
            If LCount Mod 100 = 0 Then
                mCB.Notify(1, enuSAFNotifies.SAFNotifyOther, "Keeletabelite uuendamine...", Nothing)
            End If
            LCount = LCount + 1
        End If

        ' Each value has its single quotes doubled, so it's becomes 'it''s' inside the SQL
        ' literal.
        mSAFConnect.ExecuteSQL("INSERT INTO SAFLanguage (System, English, Estonian, Russian) VALUES (" & _
        "'" & Replace(vSystem, "'", "''") & "'," & _
        "'" & Replace(vEnglish, "'", "''") & "'," & _
        "'" & Replace(vEstonian, "'", "''") & "'," & _
        "'" & Replace(vRussian, "'", "''") & "')", SQLExecuteEnum.SQLExecuteNormal)

    End Sub

    ''' <summary>
    ''' Writes the text of every key that the classes translate, one LMap call per key, in the
    ''' system, English, Estonian and Russian columns. A field's name is followed directly by
    ''' Err_MustHaveAValue, so that text begins with its own space.
    ''' </summary>
    Private Sub GenLanguageMapping()

        Call LMap("Code", "Code", "Kood", "Код")
        Call LMap("FileGUID", "File GUID", "Faili GUID", "GUID файла")
        Call LMap("Err_MustHaveAValue", " must have a value", " peab olema täidetud", " должно иметь значение")
        Call LMap("Err_SysRecordChange", "A system record cannot be changed", "Süsteemset kirjet ei saa muuta", "Системную запись нельзя изменить")
        Call LMap("Err_SysRecordDelete", "A system record cannot be deleted", "Süsteemset kirjet ei saa kustutada", "Системную запись нельзя удалить")

    End Sub

End Class
