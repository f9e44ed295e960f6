Imports System.Runtime.InteropServices
Module modCommon
    Public Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Public Sub MsgEx(ByVal sMsg As String)
        MsgBox(sMsg)
    End Sub

    Public Function inistring(ByVal sSection As String, ByVal sEntry As String, ByVal sFile As String) As String
        Dim r As String = ""
        ' The API writes into this 128-character buffer, so longer values come back cut short.
        r = Space(128)
        GetPrivateProfileString(sSection, sEntry, "", r, r.Length, sFile)
        ' For "abc" the buffer holds "abc", a null, then 124 spaces. RTrim leaves "abc" plus the
        ' null, and sCleanStr cuts it to "abc".
        r = RTrim(r) : r = sCleanStr(r) : Return r
    End Function

    ''' <summary>
    ''' Returns the text before the first null, or the whole string when it has none.
    ''' </summary>
    Public Function sCleanStr(ByVal s As String)
        'pulisce stringhe dai caratteri null
        If InStr(s, vbNullChar) > 0 Then Return Mid(s, 1, InStr(s, vbNullChar) - 1) Else Return s
    End Function

    Public Enum ESQLFIELDTYPE
        FTSTRING = 0            '"Stringa"
        FTNUMERIC = 1           '"Numerico"
        FTBOOL = 2              '"Booleano"
        FTDTIME = 3             '"Data"
        FTNULL = 4
    End Enum
    ''' <summary>
    ''' <para>Restituisce il tipo di dato dei campi</para>
    ''' <para>Valori possibili: -1 per "Non riconosciuto", 0 per "Stringa", 1 per "Numerico", 2 per "Booleano" e 3 per "Data"</para>
    ''' </summary>
    Public Function eFieldTypeADO(ByVal dbFieldType As System.Type) As ESQLFIELDTYPE
        ' Is compares exact types, so nullable types and Nothing fall through to the Else branch.
        ' These types return -1 without a message.
        If (dbFieldType Is GetType(Byte) OrElse dbFieldType Is GetType(Char) OrElse dbFieldType Is GetType(Guid) OrElse dbFieldType Is GetType(TimeSpan)) Then
            '= adBinary = adChapter = adUserDefined = adVarBinary = adGUID 'NON GESTITI
        ElseIf (dbFieldType Is GetType(Boolean)) Then
            Return ESQLFIELDTYPE.FTBOOL
        ElseIf (dbFieldType Is GetType(DateTime)) Then
            Return ESQLFIELDTYPE.FTDTIME
        ElseIf (dbFieldType Is GetType(Decimal) OrElse dbFieldType Is GetType(Double) OrElse dbFieldType Is GetType(Short) OrElse dbFieldType Is GetType(Int32) OrElse dbFieldType Is GetType(Long) OrElse dbFieldType Is GetType(SByte) OrElse dbFieldType Is GetType(Single) OrElse dbFieldType Is GetType(UInt16) OrElse dbFieldType Is GetType(UInt32) OrElse dbFieldType Is GetType(UInt64)) Then
            Return ESQLFIELDTYPE.FTNUMERIC
        ElseIf (dbFieldType Is GetType(String)) Then
            Return ESQLFIELDTYPE.FTSTRING
        Else
            MsgEx("Campo non riconosciuto!")
        End If
        ' -1 is not an ESQLFIELDTYPE member, so callers must check for it separately. FTNULL is
        ' never returned.
        Return -1
    End Function

End Module
