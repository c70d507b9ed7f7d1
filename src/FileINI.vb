' Reads a settings INI file through the Win32 private-profile API and exposes the values as public
' fields. The constructor reads the GENERAL and RUL sections once, and every read goes through
' LeggiIni. The typed readers wrap LeggiIni with VB conversions, and ScriviIni writes one key
' back. When the file is missing, nothing is read, the fields stay unset, and ErrString holds the
' reason, so callers should check ErrString after construction.
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Public Class FileINI

    ''' <summary>
    ''' Returns how many characters were copied into lpReturnedString, not counting the terminating
    ''' null. When the key is absent, the lpDefault text is copied instead, so a missing key and a
    ''' key set to the default look the same.
    ''' </summary>
    Public Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" _
       (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

    Public Declare Auto Function WritePrivateProfileString Lib "kernel32.dll" _
       (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpString As String, _
        ByVal lpFileName As String) As Boolean

    Private mNameFile As String
    Private mErrString As String
    Public Language As String
    Dim szDebug As String
    Dim szVerbose As String
    Public b_Debug As Boolean
    Public b_Verbose As Boolean

    Public sz_inputpath As String
    Public sz_default_rul_filename
    Public sz_file_init_inputs As String
    Public sz_file_init_transitions As String

    Public Property NameFile() As String
        Get
            NameFile = mNameFile
        End Get
        Set(ByVal Value As String)
            mNameFile = Value
        End Set
    End Property
    Public Property ErrString() As String
        Get
            ErrString = mErrString
        End Get
        Set(ByVal Value As String)
            mErrString = Value
        End Set
    End Property

    Public Sub New(ByVal szNameFileIni As String)
        Me.NameFile = szNameFileIni
        Me.ErrString = ""
        ' Only an existing file is read. Otherwise every setting field stays unset and only
        ' ErrString reports the problem.
        If System.IO.File.Exists(Me.NameFile) Then
            Me.Language = LeggiIni("GENERAL", "Language", "ITA", Me.NameFile)

            szDebug = LeggiIni("GENERAL", "Debug", "0", Me.NameFile)
            szVerbose = LeggiIni("GENERAL", "Verbose", "0", Me.NameFile)
            b_Debug = False
            b_Verbose = False
            If szVerbose = "1" Then b_Verbose = True
            If szDebug = "1" Then
                b_Debug = True
                b_Verbose = True
            End If
            sz_inputpath = LeggiIni("GENERAL", "inputpath", "C:\CmsTyp\trf", Me.NameFile)
            sz_inputpath = clear_ending_bar(sz_inputpath)

            sz_default_rul_filename = LeggiIni("RUL", "default", "\default.rul", Me.NameFile)
            sz_file_init_inputs = LeggiIni("RUL", "init_inputs", "", Me.NameFile)
            sz_file_init_transitions = LeggiIni("RUL", "init_transitions", "", Me.NameFile)
        Else
            Me.ErrString = "File INI :   " & Me.NameFile & "   not found"
        End If
    End Sub


    Private Function LeggiIni(ByVal szSection As String, ByVal szKey As String, ByVal szDefault As String, ByVal szFile As String) As String
        Dim szTmp As String
        Dim szRet As String
        Dim dimBuffer As Long
        Dim nRead As Long

        ' GetPrivateProfileString copies at most nSize minus one characters, so values longer than
        ' 254 characters are cut short.
        dimBuffer = 255
        ' The Declare passes this string as a writable buffer, so it must be pre-sized; the API
        ' fills it in place.
        szTmp = New String(" ", dimBuffer)
        nRead = 0
        szRet = ""

        nRead = GetPrivateProfileString(szSection, szKey, szDefault, szTmp, dimBuffer, szFile)
        If nRead > 0 Then
            szRet = szTmp.Substring(0, nRead)
            ' Text from the last semicolon onward is dropped as a trailing comment. For example,
            ' "1 ; enable" becomes "1 " here and "1" after the trim below, while a value with two
            ' semicolons keeps everything before the second.
            If szRet.LastIndexOf(";") >= 0 Then
                szRet = szRet.Substring(0, szRet.LastIndexOf(";"))
            End If
            szRet = Trim(Replace(szRet, vbTab, "")) '' replace tab with "" 
        Else
            szRet = ""
        End If
        LeggiIni = szRet
    End Function
    Private Function Leggi_int_da_Ini(ByVal szSection As String, ByVal szKey As String, ByVal szDefault As String, ByVal szFile As String) As Integer
        Dim szTmp As String

        szTmp = LeggiIni(szSection, szKey, szDefault, szFile)
        ' CInt throws if the text is empty or not numeric, so callers need a numeric default.
        Leggi_int_da_Ini = CInt(szTmp)
    End Function
    Private Function Leggi_long_da_Ini(ByVal szSection As String, ByVal szKey As String, ByVal szDefault As String, ByVal szFile As String) As Long
        Dim szTmp As String
        szTmp = LeggiIni(szSection, szKey, szDefault, szFile)
        Leggi_long_da_Ini = CLng(szTmp)
    End Function
    Private Function Leggi_double_da_Ini(ByVal szSection As String, ByVal szKey As String, ByVal szDefault As String, ByVal szFile As String) As Double
        Dim szTmp As String

        szTmp = LeggiIni(szSection, szKey, szDefault, szFile)
        szTmp = Replace(szTmp, other_separator(), dec_separator()) 'in caso usa indifferentemente . o , trasforma nel separatore decimale
        Leggi_double_da_Ini = CDbl(szTmp)
    End Function
    ''' <summary>
    ''' Returns the Win32 success flag unchanged; ErrString is not set on failure.
    ''' </summary>
    Public Function ScriviIni(ByVal szSection As String, ByVal szKey As String, ByVal szValue As String, ByVal szFile As String) As Boolean
        ScriviIni = WritePrivateProfileString(szSection, szKey, szValue, szFile)
    End Function

End Class
