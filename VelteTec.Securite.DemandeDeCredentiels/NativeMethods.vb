' Declares the Win32 interop for the credential prompt: RtlZeroMemory for wiping unmanaged
' buffers, CredUIPromptForCredentialsW with its CREDUI_INFO structure, flag bits and return codes,
' and GDI's DeleteObject. The size constants set how large the caller's user-name builder and
' password buffer are.
Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security
Imports Microsoft.Win32.SafeHandles
Imports VelteTec.Securite.DPAPI.Net
Imports System.Resources

Module NativeMethods

    ''' <summary>
    ''' MAX_PASSWORD is the byte count allocated for the password; CredUI is given half of it, as its
    ''' limit counts UTF-16 characters, terminator included.
    ''' </summary>
    Friend Const MAX_USER_NAME As Integer = 100
    ''' <summary>
    ''' With 100 bytes, CredUI accepts at most 50 UTF-16 characters, so a password holds at most 49
    ''' characters before its null terminator.
    ''' </summary>
    Friend Const MAX_PASSWORD As Integer = 100
    Friend Const MAX_DOMAIN As Integer = 100

    ' Methods
    <DllImport("kernel32", CharSet:=CharSet.Auto, EntryPoint:="RtlZeroMemory", SetLastError:=True)> _
    Friend Sub ZeroMemory(ByVal ptr As IntPtr, ByVal size As Integer)
    End Sub

    ''' <summary>
    ''' Declare Unicode binds to the W entry point, and VBByRefStr passes targetName as a writable
    ''' wide string. The password goes in as a raw pointer so the caller controls wiping and freeing
    ''' it.
    ''' </summary>
    Friend Declare Unicode Function CredUIPromptForCredentials Lib "credui" Alias "CredUIPromptForCredentialsW" (ByRef uiInfo As NativeMethods.CREDUI_INFO, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef targetName As String, ByVal reserved1 As IntPtr, ByVal iError As Integer, ByVal userName As StringBuilder, ByVal maxUserName As Integer, ByVal password As IntPtr, ByVal maxPassword As Integer, ByRef iSave As Integer, ByVal flags As NativeMethods.CREDUI_FLAGS) As NativeMethods.CredUIReturnCodes

    ''' <summary>
    ''' Releases a GDI object handle such as a bitmap, returning False on failure.
    ''' </summary>
    <DllImport("Gdi32", CharSet:=CharSet.Auto, SetLastError:=True)>
    Friend Function DeleteObject(hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' The Flags attribute allows combining values with Or, as the callers do with DO_NOT_PERSIST,
    ''' ALWAYS_SHOW_UI and GENERIC_CREDENTIALS.
    ''' </summary>
    <Flags()> _
    Public Enum CREDUI_FLAGS
        INCORRECT_PASSWORD = &H1
        DO_NOT_PERSIST = &H2
        REQUEST_ADMINISTRATOR = &H4
        EXCLUDE_CERTIFICATES = &H8
        REQUIRE_CERTIFICATE = &H10
        SHOW_SAVE_CHECK_BOX = &H40
        ALWAYS_SHOW_UI = &H80
        REQUIRE_SMARTCARD = &H100
        PASSWORD_ONLY_OK = &H200
        VALIDATE_USERNAME = &H400
        COMPLETE_USERNAME = &H800
        PERSIST = &H1000
        SERVER_CREDENTIAL = &H4000
        EXPECT_CONFIRMATION = &H20000
        GENERIC_CREDENTIALS = &H40000
        USERNAME_TARGET_CREDENTIALS = &H80000
        KEEP_USERNAME = &H100000
    End Enum

    ''' <summary>
    ''' Sequential layout must match the native CREDUI_INFOW field order. Callers set cbSize from
    ''' Marshal.SizeOf of this structure, and hbmBanner is left at IntPtr.Zero, which gives the
    ''' default banner.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Friend Structure CREDUI_INFO
        Public cbSize As Integer
        Public hwndParent As IntPtr
        <MarshalAs(UnmanagedType.LPWStr)>
        Public pszMessageText As String
        <MarshalAs(UnmanagedType.LPWStr)>
        Public pszCaptionText As String
        Public hbmBanner As IntPtr
    End Structure

    ''' <summary>
    ''' Values are Win32 error codes; the callers only distinguish NO_ERROR and ERROR_CANCELLED and
    ''' treat every other value as a failure.
    ''' </summary>
    Friend Enum CredUIReturnCodes
        NO_ERROR = 0
        ERROR_CANCELLED = &H4C7
        ERROR_NO_SUCH_LOGON_SESSION = &H520
        ERROR_NOT_FOUND = &H490
        ERROR_INVALID_ACCOUNT_NAME = &H523
        ERROR_INSUFFICIENT_BUFFER = &H7A
        ERROR_INVALID_PARAMETER = 87
        ERROR_INVALID_FLAGS = &H3EC
    End Enum
End Module
