' Wraps the ANSI registry functions of advapi32 for string values under one root key and subkey
' path. Init stores the root and path. ReadString, WriteString and Delete each open that subkey
' with RegCreateKey, perform a single value operation, and close the handle. While the root is
' HKEY_NONE, which it is from construction until Init sets another root, every operation returns
' False without touching the registry. ModulePrincipal declares the API entry points and a shared
' GMDB instance.
Option Strict Off
Option Explicit On 

'-------------------------------------------------------------------------------
'*******************************************************************************
'
'   GRegistry.cls
'
' Description :
'   Principal registry function
'
' Functions :
'   - Init                  : Initialize Object
'
' Version   : V4.1
'
'-------------------------------------------------------------------------------
'*******************************************************************************
Friend Class Gregistry
    '*** Registry Key CONSTANT
    Public Enum HKEY_REGISTRY
        ''' <summary>
        ''' Sentinel checked at the start of ReadString, WriteString and Delete; with it they return
        ''' False immediately.
        ''' </summary>
        HKEY_NONE = 0
        ''' <summary>
        ''' The remaining members are the predefined Windows root key handles, written as 32-bit hex
        ''' values that are passed straight to RegCreateKey.
        ''' </summary>
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
        HKEY_PERFORMANCE_DATA = &H80000004
        HKEY_CURRENT_CONFIG = &H80000005
        HKEY_DYN_DATA = &H80000006
    End Enum

    Public HKey As HKEY_REGISTRY
    Public Path As String

    '*** Object Initialization
    '*----------------------------------------------------------------------------
    '*  Function   :
    '*      Init - Initialize Object
    '*
    '*  Parametres  :
    '*      Key         : (I) Registry Key
    '*      Chemin      : (I) Path
    '*---------------------------------------------------------------------------
    Public Function Init(ByRef Key As HKEY_REGISTRY, ByRef Chemin As String) As Boolean
        ' Only stores the root and path; the registry is first touched by a later read, write or
        ' delete.
        HKey = Key
        Path = Chemin
    End Function


    '*** Read a text registry value
    '*---------------------------------------------------------------------------
    '*  Function   :
    '*      Read - Read a text registry value
    '*
    '*  Parametres     :
    '*      Key         : (I) Registry Value Key  ( ex: Port )
    '*      Value       : (O) Registry Value ( defined .Path and .HKey )
    '*
    '*  Returns    :
    '*      True        : Successful
    '*      False       : Error
    '*---------------------------------------------------------------------------
    Public Function ReadString(ByRef Key As String, ByRef Value As String) As Boolean
        Dim Buffer As String
        Dim Handle As Integer
        Dim Result As Boolean
        Dim LResult As Integer
        Dim Length As Integer

        Result = True

        If HKey = HKEY_REGISTRY.HKEY_NONE Then Result = False

        If Result Then
            ' RegCreateKey opens the subkey and creates it if absent, so even a read of a missing
            ' path leaves an empty key behind.
            LResult = RegCreateKey(HKey, Path, Handle)
            If LResult <> 0 Then
                Result = False
            Else
                ' The data argument is 0, so this first query only fills Length with the byte size
                ' of the value, including its terminating null. A Length below 2 means the value
                ' is missing or is an empty string (just the null), and both count as failure.
                LResult = RegQueryValueEx(Handle, Key, 0, 1, 0, Length)
                If Length < 2 Then
                    Result = False
                Else
                    ' The buffer is one byte longer than reported. After the second query, Left
                    ' keeps Length - 1 characters to drop the null; for example, "COM1" gives
                    ' Length 5, a 6-space buffer and "COM1" as the result.
                    Buffer = New String(" ", Length + 1)
                    LResult = RegQueryValueExs(Handle, Key, 0, 1, Buffer, Length)
                    Buffer = Microsoft.VisualBasic.Left(Buffer, Length - 1)
                    Value = Buffer
                End If
                ' The handle is closed in both branches, whether or not the value was found.
                RegCloseKey(Handle)
            End If
        End If

        ReadString = Result
    End Function

    '*** Write a text registry value
    '*---------------------------------------------------------------------------
    '*  Function   :
    '*      Write - Write a registry value into registry
    '*
    '*  Parametres     :
    '*      Key         : (I) Value Key ( ex: Port )
    '*      Value       : (I) Value to write ( defined .Path and .HKey )
    '*
    '*  Returns    :
    '*      True        : Successful
    '*      False       : Error
    '*---------------------------------------------------------------------------
    Public Function WriteString(ByRef Key As String, ByRef Value As String) As Boolean
        Dim Buffer As String
        Dim Handle As Integer
        Dim Result As Boolean
        Dim LResult As Integer

        Result = True

        If HKey = HKEY_REGISTRY.HKEY_NONE Then Result = False

        If Result Then
            LResult = RegCreateKey(HKey, Path, Handle)
            If LResult <> 0 Then
                Result = False
            Else
                ' Type 1 is REG_SZ. The size is Len + 1 so the terminating null is stored; for
                ' example, "COM1" writes 5 bytes.
                LResult = RegSetValueEx(Handle, Key, 0, 1, Value, Len(Value) + 1)
                If LResult <> 0 Then Result = False
                RegCloseKey(Handle)
            End If
        End If

        WriteString = Result
    End Function

    '*** Delete a registry entry
    '*-------------------------------------------------------------------------------------------
    '*  Function   :
    '*      Delete - Delete a value in registry
    '*
    '*  Parameters  :
    '*      Key         : (I) Value Key ( ex: Port )
    '*
    '*  Returns    :
    '*      True        : Successful
    '*      False       : Error
    '*-------------------------------------------------------------------------------------------
    Public Function Delete(ByRef Key As String) As Boolean
        Dim Handle As Integer
        Dim Result As Boolean
        Dim LResult As Integer

        Result = True

        If HKey = HKEY_REGISTRY.HKEY_NONE Then Result = False

        If Result Then
            LResult = RegCreateKey(HKey, Path, Handle)
            If LResult <> 0 Then
                Result = False
            Else
                ' Removes only the named value, never the subkey itself. A missing value gives a
                ' nonzero code, so the method returns False.
                LResult = RegDeleteValue(Handle, Key)
                If LResult <> 0 Then Result = False
                RegCloseKey(Handle)
            End If
        End If

        Delete = Result
    End Function

    '*** Object Construction / Initialization
    '*----------------------------------------------------------------------------
    '*  Sub        :
    '*      Class_Initialize - Initialize Gregistry object
    '*
    '*  Parameters :
    '*      None
    '*
    '*  Returns    :
    '*      Nothing
    '*----------------------------------------------------------------------------
    Private Sub Class_Initialize_Renamed()
        ' Leaves a new object inert until Init supplies a real root key.
        HKey = HKEY_REGISTRY.HKEY_NONE
        Path = ""
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class

Module ModulePrincipal

    '-------------------------------------------------------------------------------
    '*******************************************************************************
    '
    ' Variable globale pour la compagnie
    '
    '-------------------------------------------------------------------------------
    '*******************************************************************************
    '*** Registry entry
    Declare Function RegCreateKey Lib "advapi32.dll" Alias "RegCreateKeyA" (ByVal HKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer
    Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal HKey As Integer, ByVal lpSubKey As String) As Integer
    Declare Function RegCloseKey Lib "advapi32.dll" (ByVal HKey As Integer) As Integer
    Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal HKey As Integer, ByVal lpSubKey As String) As Integer
    ''' <summary>
    ''' Integer-data alias of RegQueryValueExA, called with 0 to ask only for the size.
    ''' </summary>
    Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal HKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer
    ''' <summary>
    ''' The same export declared with a String buffer, so the second query can write the text
    ''' directly into Buffer.
    ''' </summary>
    Declare Function RegQueryValueExs Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal HKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As String, ByRef lpcbData As Integer) As Integer
    ''' <summary>
    ''' The value text is marshalled as an ANSI string; cbData must include the terminating null.
    ''' </summary>
    Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal HKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef lpData As String, ByVal cbData As Integer) As Integer

    Public group As String
    Public adulte As String
    Public enfant As String
    Public PathFile As String
    ''' <summary>
    ''' One GMDB instance created with the module and shared by the whole program.
    ''' </summary>
    Public AC As GBasic.GMDB = New GBasic.GMDB
End Module
'----Fin General--------------------------------------------------------------------------------------------------
