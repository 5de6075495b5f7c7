Imports System.Runtime.InteropServices

''' <summary>
''' Runs a DLL's own COM self-registration export, the same entry points regsvr32 calls.
''' </summary>
Public Class RegCOMServer
    'Private variables
    Private Const ERROR_SUCCESS As Short = 0

    '*/ Declares section
    'Purpose : Unloads a dynamic-link library (DLL) that was loaded
    '          by the LoadLibrary function
    'Inputs  : hLibModule - Handle to the loaded DLL module
    'Returns : Nonzero if the function succeeds
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Integer

    'Purpose : Maps a specified executable module into the address space
    '          of the calling process.
    'Inputs  : lpLibFileName - Pointer to a null-terminated string
    '          that names the executable module to load.
    'Returns : If the function succeeds, the return value is a handle to
    '          the module;
    '          otherwise, it is NULL.
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As IntPtr

    'Purpose : Retrieves the address of an exported function or 
    '          variable from the specified dynamic-link library (DLL).
    'Inputs  : hModule    - Handle to the DLL module that contains
    '                       the function or variable.
    '                       The LoadLibrary or GetModuleHandle function
    '                       returns this handle.
    '           lpProcName - Pointer to a null-terminated string containing
    '                       the function or variable name, 
    '                       or the function's ordinal value.
    '                       If this parameter is an ordinal value,
    '                       it must be in the low-order word;
    '                       the high-order word must be zero.
    'Returns : If the function succeeds, the return value is the address
    '          of the exported function or variable.
    Private Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr

    'Purpose : Passes message information to the specified window procedure.
    'Returns : The return value specifies the result of the message processing
    '          and depends on the message sent.
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As IntPtr, _
                                                           ByVal hWnd As IntPtr, _
                                                           ByVal Msg As UInteger, _
                                                           ByVal wParam As UIntPtr, _
                                                           ByVal lParam As IntPtr) As Integer

    '*/ Methods section
    Public Function RegisterServer(ByRef DllServerPath As String, _
                                  ByRef bRegister As Boolean) As Boolean
        Dim m_hLib As IntPtr
        Dim rtn As IntPtr

        Try
            m_hLib = LoadLibrary(DllServerPath)

            If bRegister Then
                ' DllRegisterServer and DllUnregisterServer take no arguments and return an
                ' HRESULT.
                rtn = GetProcAddress(m_hLib, "DllRegisterServer")
            Else
                rtn = GetProcAddress(m_hLib, "DllUnregisterServer")
            End If

            If m_hLib = IntPtr.Zero OrElse rtn = IntPtr.Zero Then
                Return False
            End If

            ' CallWindowProc calls the export through its address. The export takes no arguments,
            ' and the HRESULT it returns is compared with 0, which equals S_OK.
            If CallWindowProc(rtn, IntPtr.Zero, 0, UIntPtr.Zero, IntPtr.Zero) = ERROR_SUCCESS Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every path, including when the call throws, so the library is always
            ' unloaded after the call.
            FreeLibrary(m_hLib)
        End Try
    End Function

End Class
