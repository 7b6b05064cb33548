Module [Registry]
    'REGISTRY Declarations

    Public Const HKEY_CLASSES_ROOT = &H80000000
    Public Const HKEY_CURRENT_CONFIG = &H80000005
    Public Const HKEY_CURRENT_USER = &H80000001
    Public Const HKEY_LOCAL_MACHINE = &H80000002
    Public Const HKEY_USERS = &H80000003

    Public Const ERROR_SUCCESS = 0&
    Public Const ERROR_FILE_NOT_FOUND = 2&
    Public Const ERROR_ACCESS_DENIED = 5&
    Public Const ERROR_INVALID_HANDLE = 6&
    Public Const ERROR_BAD_NETPATH = 53&
    Public Const ERROR_INVALID_PARAMETER = 87&
    Public Const ERROR_CALL_NOT_IMPLEMENTED = 120&
    Public Const ERROR_INSUFFICIENT_BUFFER = 122&
    Public Const ERROR_BAD_PATHNAME = 161&
    Public Const ERROR_NO_MORE_ITEMS = 259&
    Public Const ERROR_BADDB = 1009&
    Public Const ERROR_BADKEY = 1010&
    Public Const ERROR_CANTOPEN = 1011&
    Public Const ERROR_CANTREAD = 1012&
    Public Const ERROR_CANTWRITE = 1013&
    Public Const ERROR_REGISTRY_RECOVERED = 1014&
    Public Const ERROR_REGISTRY_CORRUPT = 1015&
    Public Const ERROR_REGISTRY_IO_FAILED = 1016&
    Public Const ERROR_NOT_REGISTRY_FILE = 1017&
    Public Const ERROR_KEY_DELETED = 1018&
    Public Const ERROR_KEY_HAS_CHILDREN = 1020&

    Public Const ERROR_NONE = 0&
    Public Const ERROR_OUTOFMEMORY = 6&
    Public Const ERROR_INVALID_PARAMETERS = 87&

    Public Const REG_OPTION_NON_VOLATILE = 0&

    Public Const KEY_CREATE_LINK As Integer = &H20
    Public Const KEY_CREATE_SUB_KEY As Integer = &H4
    Public Const KEY_ENUMERATE_SUB_KEYS As Integer = &H8
    Public Const KEY_NOTIFY As Integer = &H10
    Public Const KEY_QUERY_VALUE As Integer = &H1
    Public Const KEY_READ As Integer = &H1

    Public Const KEY_SET_VALUE As Integer = &H2
    Public Const KEY_WRITE As Integer = &H2
    Public Const KEY_EXECUTE As Integer = &H1
    Public Const KEY_ALL_ACCESS As Integer = &HF003F

    Public Const REG_SZ = 1 ' Unicode null terminated string.
    Public Const REG_DWORD = 4 ' 32-bit number.
    ''' <summary>
    ''' RegKeyExists declares a local of the same name, so it never reads or changes this field.
    ''' </summary>
    Public hSubKey As Integer
    Public gstrAppVersion As String

    ''' <summary>
    ''' Handles and pointers are IntPtr, so they keep their size in a 64-bit process; the "A"
    ''' aliases marshal strings as ANSI.
    ''' </summary>
    Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As IntPtr) As Integer
    Public Declare Function RegCreateKeyEx Lib "advapi32.dll" Alias "RegCreateKeyExA" (ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByVal lpSecurityAttributes As IntPtr, ByRef phkResult As IntPtr, ByRef lpdwDisposition As Integer) As Integer
    Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" _
        (ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As IntPtr) As Integer
    Public Declare Function RegQueryValueExString Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As IntPtr, ByVal lpValueName As String, ByVal lpReserved As IntPtr, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegQueryValueExLong Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As IntPtr, ByVal lpValueName As String, ByVal lpReserved As IntPtr, ByRef lpType As Integer, ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegQueryValueExNULL Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As IntPtr, ByVal lpValueName As String, ByVal lpReserved As IntPtr, ByRef lpType As Integer, ByVal lpData As IntPtr, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegSetValueExString Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As IntPtr, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByVal lpValue As String, ByVal cbData As Integer) As Integer
    Public Declare Function RegSetValueExLong Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As IntPtr, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef lpValue As Integer, ByVal cbData As Integer) As Integer

    ' Write the code to check to see if a key exists.

    Public Function RegKeyExists(ByRef hKey As IntPtr, ByRef sKeyPath As String) As Boolean

        ' Return a value indicating whether the key exists.

        Dim hSubKey As IntPtr         ' Holds the handle to an sKeyPath sub-key.


        ' Try to open the sKeyPath key.

        RegOpenKeyEx(hKey, sKeyPath, 0, KEY_QUERY_VALUE, hSubKey)


        ' If the function was successful, the sKeyPath exists.

        If hSubKey <> IntPtr.Zero Then

            ' If the key exists, it is true this code executes.
            ' Close the key before you exit so you do not leave an open key.

            RegKeyExists = True

            ' Close the sub-key that was successfully opened.

            RegCloseKey(hSubKey)

        Else

            ' Reached whenever the open leaves the handle at 0, including when the key exists but
            ' query access is refused.
            RegKeyExists = False

        End If

    End Function


    'Write the code for the "Setting Values" module.

    Public Function SetValueEx(ByVal hKey As IntPtr, ByRef sValueName As String, ByRef lType As Integer, ByRef vValue As Object) As Integer
        ' Any lType other than REG_SZ or REG_DWORD writes nothing and returns 0.
        Dim lValue As Integer
        Dim sValue As String

        Select Case lType
            Case REG_SZ
                ' Late-bound conversion; a vValue that cannot become the target type throws here
                ' or at the DWORD case.
                sValue = vValue    ' Explicit convert to string.
                ' Size is the character count with no terminator, e.g. 14 for "VB App Created".
                SetValueEx = RegSetValueExString(hKey, sValueName, 0, lType, sValue, Len(sValue))

            Case REG_DWORD
                lValue = vValue    ' Explicit convert to Long.
                ' 4 is the byte size of a 32-bit DWORD.
                SetValueEx = RegSetValueExLong(hKey, sValueName, 0, lType, lValue, 4)

        End Select

    End Function


    'Write the code for the "Reading Values" module.

    Private Function QueryValueEx(ByVal lhKey As IntPtr, ByVal szValueName As String, ByRef vValue As Object) As Integer
        Dim cch As Integer
        Dim lrc As Integer
        Dim lType As Integer
        Dim lValue As Object
        Dim sValue As String

        ' Any runtime error returns whatever lrc holds at that moment and leaves vValue as it was.
        On Error GoTo QueryValueExError

        ' Determine the size and type of data to be read.
        lrc = RegQueryValueExNULL(lhKey, szValueName, 0, lType, 0, cch)

        ' Err.Raise jumps to the handler, so the first call's error code is returned unchanged.
        If lrc <> ERROR_SUCCESS Then Err.Raise(5)


        Select Case lType

            ' For strings
            Case REG_SZ
                ' cch is the byte size from the first call, terminator included, so the buffer
                ' fits the whole value.
                sValue = New String(vbNullChar, cch)
                lrc = RegQueryValueExString(lhKey, szValueName, 0, lType, sValue, cch)
                If lrc = ERROR_SUCCESS Then
                    ' Drops one trailing null if present, e.g. "ABC" reported as cch 4 returns
                    ' "ABC".
                    If Mid(sValue, cch, 1) = vbNullChar Then       ' Win95 adds null term.
                        vValue = Left(sValue, cch - 1)
                    Else                                           ' WinNT does NOT null term.
                        vValue = Left(sValue, cch)
                    End If
                Else
                    vValue = Nothing
                End If

                ' For DWORDS.
            Case REG_DWORD
                ' cch still holds the size from the first call, 4 for a DWORD.
                lrc = RegQueryValueExLong(lhKey, szValueName, 0, lType, lValue, cch)
                If lrc = ERROR_SUCCESS Then vValue = lValue

            ' Other value types return -1 and leave vValue untouched.
            Case Else
                'all other data types not supported
                lrc = -1

        End Select


QueryValueExExit:
        QueryValueEx = lrc
        Exit Function

QueryValueExError:
        Resume QueryValueExExit

    End Function


    Public Sub CreateNewKey(ByRef sNewKeyName As String, ByRef lPredefinedKey As Integer)
        Dim hNewKey As IntPtr
        Dim lRetVal As Integer

        ' Opens the key when it already exists, otherwise creates it with the non-volatile option
        ' so it survives a restart.
        lRetVal = RegCreateKeyEx(lPredefinedKey, sNewKeyName, 0&, vbNullString, REG_OPTION_NON_VOLATILE, KEY_ALL_ACCESS, 0&, hNewKey, lRetVal)
        ' Only the key's existence is wanted, so the handle is closed straight away.
        RegCloseKey(hNewKey)

    End Sub

    ''' <summary>
    ''' The key must already exist, because this only opens it; no return code reaches the caller.
    ''' </summary>
    Public Sub SetKeyValue(ByVal lpParentKey As IntPtr, ByRef sKeyName As String, ByRef sValueName As String, ByRef vValueSetting As Object, ByRef lValueType As Integer)
        Dim lRetVal As Integer              'Return value
        Dim hKey As IntPtr                  'Handle of open key


        '--- Open the key, passing a handle back in hKey
        lRetVal = RegOpenKeyEx(lpParentKey, sKeyName, 0, KEY_ALL_ACCESS, hKey)


        '--- Set the value
        lRetVal = SetValueEx(hKey, sValueName, lValueType, vValueSetting)


        '--- Close the key
        lRetVal = RegCloseKey(hKey)

    End Sub

    ''' <summary>
    ''' Returns a String for REG_SZ, an Integer for REG_DWORD, and Nothing when the value can't be
    ''' read or has another type.
    ''' </summary>
    Public Function QueryValue(ByVal lpParentKey As IntPtr, ByRef sKeyName As String, ByRef sValueName As String) As Object
        Dim lRetVal As Integer         'Return value
        Dim hKey As IntPtr             'Handle of open key
        Dim vValue As Object = Nothing 'Setting of queried value


        ' Open the key, passing back the handle in hKey.
        lRetVal = RegOpenKeyEx(lpParentKey, sKeyName, 0, KEY_ALL_ACCESS, hKey)


        ' Get the key's value.
        lRetVal = QueryValueEx(hKey, sValueName, vValue)


        ' Close the key.
        lRetVal = RegCloseKey(hKey)


        Return vValue


    End Function

    ''' <summary>
    ''' Order matters: the key is created before the two writes open it, and the read runs last.
    ''' </summary>
    Public Sub TestRegModule()

        ' End stops the whole process right after the drivers, without normal shutdown.
        CreateKeyDriver()
        SetStringValueDriver()
        SetNumberValueDriver()
        ReadValueDriver()

        End

    End Sub

    Public Sub CreateKeyDriver()
        Const PATH As String = "Software\VB and VBA Program Settings\Cosmic Example\TestVals"
        CreateNewKey(PATH, HKEY_CURRENT_USER)

    End Sub

    Public Sub SetStringValueDriver()
        Const PATH As String = "Software\VB and VBA Program Settings\Cosmic Example\TestVals"
        SetKeyValue(HKEY_CURRENT_USER, PATH, "TestStringVal", "VB App Created", REG_SZ)

    End Sub

    Public Sub SetNumberValueDriver()
        Const PATH As String = "Software\VB and VBA Program Settings\Cosmic Example\TestVals"
        SetKeyValue(HKEY_CURRENT_USER, PATH, "TestNumVal", 5, REG_DWORD)

    End Sub

    Public Sub ReadValueDriver()
        Const PATH As String = "Software\VB and VBA Program Settings\Cosmic Example\TestVals"

        ' Results are discarded; this only exercises the read path.
        QueryValue(HKEY_CURRENT_USER, PATH, "TestStringVal")
        QueryValue(HKEY_CURRENT_USER, PATH, "TestNumVal")

    End Sub

End Module
