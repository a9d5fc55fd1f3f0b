''' <summary>
''' Supplies shared helpers: culture-aware text-to-number conversion, registry and window constants,
''' space stripping, and a registry lookup that finds an install folder and derives model and
''' database paths from it. CIntlSafeDbl depends on the separator globals, so InitGlobals must run
''' first to match them to the current culture. LoadRegistryInfo returns its paths through ByRef
''' arguments and reports failure both by a message box and by returning False.
''' </summary>
Friend Module Utility
Public gsThousandSep As String
Public gsDecimalPoint As String

''' <summary>
''' Narrows the Double result to Single, so digits beyond Single precision are lost.
''' </summary>
Public Function CIntlSafeSng(ByRef Expression As String) As Single
    CIntlSafeSng = CIntlSafeDbl(Expression)
End Function

Public Function CIntlSafeDbl(ByVal Expression As String) As Double

    ' Purpose   : To handle internationally correct number formats.
    '             Same syntax as Val but handles numbers with comma
    '             as decimal separator or comma as thousand separator

    Expression = Replace(Expression, gsThousandSep, "")
    ' Worked example, for a culture with "." as the group separator and "," as the decimal
    ' separator: "1.234,5" becomes "1234,5", then "1234.5".
    Expression = Replace(Expression, gsDecimalPoint, ".")
    ' Val always reads "." as the decimal point, stops at the first character it cannot parse, and
    ' gives 0 when no digits lead.
    CIntlSafeDbl = Val(Expression)
End Function

Public Sub InitGlobals()
    ' Captures the culture in effect at call time; a later culture change is not seen until this
    ' runs again.
    gsDecimalPoint = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    gsThousandSep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
End Sub

' Win32 Constants
Public Const G_DDLENUM_TWOPHASE As Short = 2
Public Const G_DDLENUM_LIQ As Short = 0
Public Const G_DDLENUM_VAP As Short = 1
Public Const SWP_NOSIZE As Integer = 1
Public Const SWP_NOMOVE As Integer = 2
Public Const SWP_FLAGS As Boolean = True
Public Const HWND_TOPMOST As Short = -1
Public Const HWND_NOTOPMOST As Short = -2
Public Const REG_SZ As Integer = 1
Public Const REG_DWORD As Integer = 4
Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
Public Const HKEY_CURRENT_USER As Integer = &H80000001
Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
Public Const HKEY_USERS As Integer = &H80000003
Public Const ERROR_NONE As Short = 0
Public Const ERROR_BADDB As Short = 1
Public Const ERROR_BADKEY As Short = 2
Public Const ERROR_CANTOPEN As Short = 3
Public Const ERROR_CANTREAD As Short = 4
Public Const ERROR_CANTWRITE As Short = 5
Public Const ERROR_OUTOFMEMORY As Short = 6
Public Const ERROR_INVALID_PARAMETER As Short = 7
Public Const ERROR_ACCESS_DENIED As Short = 8
Public Const ERROR_INVALID_PARAMETERS As Short = 87
Public Const ERROR_NO_MORE_ITEMS As Short = 259
Public Const KEY_ALL_ACCESS As Integer = 63
Public Const KEY_READ As Integer = 131097
Public Const KEY_WRITE As Integer = &H20006
Public Const REG_OPTION_NON_VOLATILE As Short = 0
Public Function fn_sStripBlank(ByRef sVal As String) As String
    Dim sTemp As String
    sTemp = sVal
    ' Removes every space character one at a time, so "a b  c" becomes "abc"; tabs and other
    ' whitespace remain.
    While InStr(sTemp, " ") > 0
        sTemp = Left(sTemp, InStr(sTemp, " ") - 1) & Mid(sTemp, InStr(sTemp, " ") + 1)
    End While
    fn_sStripBlank = sTemp
End Function
''' <summary>
''' On success both ByRef paths end with a backslash. On failure a message box is shown and False is
''' returned; ModelPath may already have been assigned by then.
''' </summary>
Public Function LoadRegistryInfo(ByRef ModelPath As String, ByRef DatabasePath As String) As Boolean
    'Returns true if OK

    Dim keyval As Object

    Dim sTemp As String
    Dim lpsz As String

    Dim regKey As String
    Dim registryKey As Microsoft.Win32.RegistryKey
    Dim baseKey As Microsoft.Win32.RegistryKey
    Try

        regKey = "CLSID\{C1CA0895-41E2-11D2-B8CF-00A0C986F9F7}\InprocServer32"
        baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.ClassesRoot, Microsoft.Win32.RegistryView.Default)
        ' If the subkey is absent this yields Nothing, and the GetValue call then throws, which
        ' the Catch below turns into a False result.
        registryKey = baseKey.OpenSubKey(regKey, Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree)

        lpsz = ""

        ' The empty name reads the key's default value, which for an InprocServer32 key holds the
        ' server file's full path.
        keyval = registryKey.GetValue(lpsz)


        'We have the path to ActiveThermo.dll or Thermocs.dll (license is?)
        'ie c:\program files\ActiveThermoHX\

        Dim i As Short
        ' Keeps the folder part of the path; for "C:\X\lib.dll" the last backslash is at index 4,
        ' so Left gives "C:\X".
        i = keyval.ToString.LastIndexOf("\")
        sTemp = Left(keyval, i)

        Dim out As String

        ' The folder is used only if it has a models subfolder. Otherwise out stays Nothing, which
        ' concatenates as empty, and the Exists checks below decide the result.
        If Dir(sTemp & "\models\", FileAttribute.Directory) <> "" Then
            out = sTemp
        End If

        ModelPath = out & "\models\"


        If (Not System.IO.Directory.Exists(ModelPath)) Then
            Throw New Exception("OCXUtility couldn't find ModelPath.")
        End If

        DatabasePath = out & "\databases\"

        If (Not System.IO.Directory.Exists(DatabasePath)) Then
            Throw New Exception("OCXUtility: couldn't find DatabasePath")
        End If

        Return True
    Catch e2 As Exception
        ' Any failure in the lookup, including the two thrown here, is shown to the user instead
        ' of propagating.
        System.Windows.Forms.MessageBox.Show(e2.Message)
        Return False
    Finally
        ' Runs on both success and failure; registryKey is Nothing if opening the subkey failed.
        If Not registryKey Is Nothing Then
            registryKey.Close()
        End If
    End Try
End Function
End Module
