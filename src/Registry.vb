' Finds the COM port names of attached USB serial adapters by reading the Windows registry through
' the ANSI advapi32 functions declared here. GetAllKeys lists the instance subkeys under the USB
' device key into the shared strNames array. GetSettingString reads single string values.
' TEST_USB_PORT combines the two: it walks the numbered entries under serenum\Enum and matches
' each entry against those instance names. For every match it reads the instance's PortName into
' Prolific_USB and counts the result in USB_Number. TEST_USB_PORT must clear strNames before
' enumerating, because GetAllKeys only overwrites the array when at least one subkey exists.
Imports Microsoft.Win32

Module Registry

    Public Declare Function RegOpenKey Lib "advapi32.dll" Alias "RegOpenKeyA" (ByVal hKey As Int32, _
     ByVal lpSubKey As String, ByRef phkResult As Int32) As Int32

    Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Int32, _
        ByVal lpSubKey As String, ByVal ulOptions As Int32, _
        ByVal samDesired As Int32, ByRef phkResult As Int32) As Int32

    Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Int32) As Int32

    Public Declare Function RegCreateKey Lib "advapi32.dll" Alias "RegCreateKeyA" (ByVal hKey As Int32, _
        ByVal lpSubKey As String, ByRef phkResult As Int32) As Int32

    Public Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Int32, _
        ByVal lpSubKey As String) As Int32

    Public Declare Function RegDeleteValue Lib _
        "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Int32, _
        ByVal lpValueName As String) As Int32

    Public Declare Function RegEnumKey Lib "advapi32.dll" Alias "RegEnumKeyA" (ByVal hKey As Int32, _
        ByVal dwIndex As Int32, ByVal lpName As String, ByVal cbName As Int32) As Int32

    Public Declare Function RegEnumValue Lib "advapi32.dll" Alias "RegEnumValueA" (ByVal hKey As Int32, _
        ByVal dwIndex As Int32, ByVal lpValueName As String, ByRef lpcbValueName As Int32, _
        ByRef lpReserved As Int32, ByRef lpType As Int32, _
        ByRef lpData As Byte, ByRef lpcbData As Int32) As Int32

    Public Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Int32, _
        ByVal lpValueName As String, ByVal lpReserved As Int32, _
        ByRef lpType As Int32, ByVal lpData As String, ByRef lpcbData As Int32) As Int32

    Public Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Int32, _
        ByVal lpValueName As String, ByVal Reserved As Int32, ByVal dwType As Int32, _
        ByVal lpData As String, ByVal cbData As Int32) As Int32

    ''' <summary>
    ''' Predefined root keys are passed as these signed 32-bit handle values wherever an hKey
    ''' parameter is expected.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT As Int32 = &H80000000
    Public Const HKEY_CURRENT_USER As Int32 = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Int32 = &H80000002
    Public Const HKEY_USERS As Int32 = &H80000003
    Public Const HKEY_PERFORMANCE_DATA As Int32 = &H80000004
    Public Const HKEY_CURRENT_CONFIG As Int32 = &H80000005
    Public Const HKEY_DYN_DATA As Int32 = &H80000006

    Public Const REG_SZ As Int16 = 1
    Public Const REG_BINARY As Int16 = 3
    Public Const REG_DWORD As Int16 = 4

    Public Const ERROR_SUCCESS As Int16 = 0

    ' 
    ' SECURITY MASKS 
    ' 

    Public Const READ_CONTROL As Int32 = &H20000
    Public Const KEY_QUERY_VALUE As Int16 = &H1
    Public Const KEY_SET_VALUE As Int16 = &H2
    Public Const KEY_CREATE_SUB_KEY As Int16 = &H4
    ' Required to create a subkey of a key 
    Public Const KEY_ENUMERATE_SUB_KEYS As Int16 = &H8
    ' Required to enumerate the subkeys of a key 
    Public Const KEY_NOTIFY As Int16 = &H10
    Public Const KEY_CREATE_LINK As Int16 = &H20
    Public Const KEY_READ As Int32 = _
        (READ_CONTROL Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY)
    Public Const KEY_WRITE As Int32 = _
        (READ_CONTROL Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY)

    Public Const KEY_EXECUTE As Int32 = (KEY_READ)

    Public Const KEY_ALL_ACCESS As Int16 = &H3F

    ''' <summary>
    ''' Results shared by TEST_USB_PORT: Prolific_USB has indexes 0 to 200 for found port names, and
    ''' strNames is filled by GetAllKeys.
    ''' </summary>
    Public Prolific_USB(200) As String
    Public USB_PORT As String
    Public USB_PORT_Nr As String
    Public strNames() As String
    Public USB_Number As Integer


    'Get a Registry Key Value
    Public Function GetSettingString(ByRef hKey As Int32, ByRef strPath As String, ByRef strValue As String, Optional ByRef strDefault As String = "") As String

        Dim sValue As String
        Dim lResult As Int32
        Dim lValueType As Int32
        Dim lKeyHandle As Int32
        Dim lDataBufferSize As Int32
        Dim intZeroPos As Int16

        ' The result starts as the default, so a failed open, a missing value or a value that is
        ' not REG_SZ all return strDefault unchanged; TEST_USB_PORT relies on this with "FEHLER"
        ' to detect the end of a numbered list.
        If Not IsNothing(strDefault) Then
            sValue = strDefault
        Else
            sValue = ""
        End If


        lResult = RegOpenKey(hKey, strPath, lKeyHandle)
        ' With a data size of zero this first call only reports the value's type and the byte size
        ' it needs; status 234 is accepted alongside success so that size can still be used.
        lResult = RegQueryValueEx(lKeyHandle, strValue, 0, lValueType, 0, lDataBufferSize)

        If lResult = ERROR_SUCCESS Or lResult = 234 Then
            If lValueType = REG_SZ Then
                Dim strBuf As String
                ' The buffer gets exactly the reported size, which includes the terminating null,
                ' so the text is cut at the first Chr(0): "COM5" reports 5 bytes, InStr finds the
                ' null at 5, and Left keeps 4 characters.
                strBuf = New String(" "c, lDataBufferSize)
                lResult = RegQueryValueEx(lKeyHandle, strValue, 0, 0, strBuf, lDataBufferSize)
                intZeroPos = InStr(strBuf, Chr(0))
                If intZeroPos > 0 Then
                    sValue = Left(strBuf, intZeroPos - 1)
                Else
                    sValue = strBuf
                End If
            End If
        End If

        ' The key is closed on every path, including when the value was missing or had another
        ' type.
        lResult = RegCloseKey(lKeyHandle)

        GetSettingString = sValue


    End Function

    ''' <summary>
    ''' Stores the name of subkey number n of strPath in strNames(n), stopping at the first index
    ''' the enumeration does not return successfully.
    ''' </summary>
    Public Sub GetAllKeys(ByRef hKey As Int32, ByRef strPath As String)
        Dim lResult As Int32
        Dim lKeyHandle As Int32
        Dim lKeyNameBufferSize As Int32
        Dim intZeroPos As Int16
        Dim intIdx As Int32

        lResult = RegOpenKey(hKey, strPath, lKeyHandle)

        intIdx = 0
        Do
            ' The size is reset on every pass because each name gets its own fresh 255-character
            ' buffer.
            lKeyNameBufferSize = 255
            Dim szKeyName As String
            szKeyName = New String(" "c, lKeyNameBufferSize)
            lResult = RegEnumKey(lKeyHandle, intIdx, szKeyName, lKeyNameBufferSize)
            If lResult <> ERROR_SUCCESS Then Exit Do

            ' ReDim Preserve grows the array by one per name; the first pass shrinks any older,
            ' longer array to a single slot, but with no subkeys the old contents are left
            ' untouched.
            ReDim Preserve strNames(intIdx)
            intZeroPos = InStr(szKeyName, Chr(0))
            If intZeroPos > 0 Then
                strNames(UBound(strNames)) = Left(szKeyName, intZeroPos - 1)
            Else
                strNames(UBound(strNames)) = szKeyName
            End If

            intIdx = intIdx + 1
        Loop

        lResult = RegCloseKey(lKeyHandle)
    End Sub

    Public Sub TEST_USB_PORT()
        Dim str_USB_Lw_lokal As String
        Dim P_nr As Integer
        Dim REG_Index As Int64
        Dim Prolific_OK As Boolean
        Dim i As Integer

        USB_PORT = ""
        USB_Number = 0

        DongleScann.USB_IDreset()

        ' Cleared so that a device key with no instance subkeys leaves strNames as Nothing, which
        ' the check inside the loop skips.
        strNames = Nothing

        'Suche nach USB_COM-Schnittstellen
        'Der String wird aus der Registry:Prolific gelesen um anwendungsbezogene IDs zu unterstützen
        '************************************************************************************************
        GetAllKeys(HKEY_LOCAL_MACHINE, "SYSTEM\CurrentControlSet\Enum\USB\Vid_067b&Pid_2303")

        REG_Index = 0
        Prolific_OK = False
        Do
            ' P_nr starts at 0, and Trim(Str(0)) gives "0", so values "0", "1", "2", … are read in
            ' turn until one is missing and the default "FEHLER" comes back; this is the loop's
            ' only exit.
            str_USB_Lw_lokal = GetSettingString(HKEY_LOCAL_MACHINE, "SYSTEM\CurrentControlSet\Services\serenum\Enum", Trim(Str(P_nr)), "FEHLER") 'Windows Vista oder Windows 7
            If str_USB_Lw_lokal = "FEHLER" Then
                USB_PORT = ""
                Exit Do
            End If
            If strNames IsNot Nothing Then
                For i = LBound(strNames) To UBound(strNames)
                    ' An entry matches when it ends with an instance name; for instance, the name
                    ' "X1" matches an entry ending in "\X1".
                    If strNames(i) = Right(str_USB_Lw_lokal, Len(strNames(i))) Then
                        USB_PORT = GetSettingString(HKEY_LOCAL_MACHINE, "SYSTEM\CurrentControlSet\Enum\USB\Vid_067b&Pid_2303\" & strNames(i) & "\Device Parameters", "PortName", "COM0")
                        ' Drops the first three characters, so "COM7" gives "7" and the default
                        ' "COM0" gives "0".
                        USB_PORT_Nr = Right(USB_PORT, Len(USB_PORT) - 3) 'abzüglich "COM"
                        Prolific_USB(REG_Index) = Trim(USB_PORT)
                        REG_Index = REG_Index + 1
                        Prolific_OK = True
                    End If
                Next
            End If
            P_nr = P_nr + 1
        Loop

        ' USB_Number keeps the 0 set at the start unless at least one match was recorded.
        If Prolific_OK Then USB_Number = REG_Index

    End Sub

End Module
