''' <summary>
''' Declares the codes and native entry points for reading a licence file through an external key
''' library, in a 32-bit and a 64-bit form. The 64-bit declarations take an extra Boolean, so each
''' call picks its library by argument count. GetLicenceRestrict relies on this, choosing the form
''' by pointer size.
''' </summary>
Module mdlPPKey


    ''' <summary>
    ''' Component flags are distinct powers of two, so they can be combined with Or; BIOS Or NETNAME
    ''' gives 17.
    ''' </summary>
    Public Const COMPNO_BIOS As Integer = 1
    Public Const COMPNO_HDSERIAL As Integer = 2
    Public Const COMPNO_HDLOCK As Integer = 4
    Public Const COMPNO_HDTYPE As Integer = 8
    Public Const COMPNO_NETNAME As Integer = 16
    Public Const COMPNO_MACADDR As Integer = 32

    Public Const LF_FILE As Integer = 1
    Public Const LF_REGISTRY As Integer = 2
    Public Const LF_CRYPTO_BOX_VERSA As Integer = 3
    Public Const LF_CRYPTO_BOX_560 As Integer = 4

    ''' <summary>
    ''' FAILURE and FALSE share 0, and SUCCESS and TRUE share 1, matching the status that
    ''' GetLicenceRestrict compares with 1.
    ''' </summary>
    Public Const PP_FAILURE As Integer = 0
    Public Const PP_FALSE As Integer = 0
    Public Const PP_SUCCESS As Integer = 1
    Public Const PP_TRUE As Integer = 1

    Public Const VAR_SERIAL_NUM As Integer = 1
    Public Const VAR_EXP_COUNT As Integer = 2
    Public Const VAR_EXP_LIMIT As Integer = 3
    Public Const VAR_LAN_COUNT As Integer = 4
    Public Const VAR_LAN_LIMIT As Integer = 5
    Public Const VAR_INSTALL_COUNT As Integer = 6
    Public Const VAR_INSTALL_LIMIT As Integer = 7
    Public Const VAR_AUTHORIZED_COMPS As Integer = 8
    ''' <summary>
    ''' GetLicenceRestrict reads this slot as its restriction value.
    ''' </summary>
    Public Const VAR_UDEF_NUM_1 As Integer = 9
    Public Const VAR_UDEF_NUM_2 As Integer = 10
    Public Const VAR_UDEF_NUM_3 As Integer = 11
    Public Const VAR_UDEF_NUM_4 As Integer = 12
    Public Const VAR_UDEF_NUM_5 As Integer = 13
    Public Const VAR_LF_CHECKSUM As Integer = 14

    Public Declare Function pp_compno Lib "KEYLIB32.dll" (ByVal cnotype As Integer, ByVal filename As String, ByVal hard_drive As String) As Integer
    ''' <summary>
    ''' ret_handle is ByRef so the library writes the opened handle into the caller's variable.
    ''' </summary>
    Public Declare Function pp_lfopen Lib "KEYLIB32.dll" (ByVal filename As String, ByVal flags As Integer, ByVal type As Integer, ByVal password As String, ByRef ret_handle As Integer) As Integer
    Public Declare Function pp_getvarnum Lib "KEYLIB32.dll" (ByVal handle As Integer, ByVal var_no As Integer, ByRef value As Integer) As Integer

    Declare Function pp_compno Lib "KEYLIB64.dll" (ByVal cnotype As Integer, ByVal filename As String, ByVal hard_drive As String, ByVal is64bit As Boolean) As Integer
    Declare Function pp_lfopen Lib "KEYLIB64.dll" (ByVal filename As String, ByVal flags As Integer, ByVal type As Integer, ByVal password As String, ByRef ret_handle As Integer, ByVal is64bit As Boolean) As Integer
    Declare Function pp_getvarnum Lib "KEYLIB64.dll" (ByVal handle As Integer, ByVal var_no As Integer, ByRef value As Integer, ByVal is64bit As Boolean) As Integer

End Module
