Imports System.Globalization

Namespace SmartTools.Registry
''' <summary>
''' Wraps the Windows CE registry functions in Coredll so callers can read and write string and
''' DWORD values as text, and Prover uses those reads to classify the program's state as 1, 2 or 3.
''' QueryValue and SetKeyValue each open the key, delegate to the private QueryValueEx or
''' SetValueEx, then close the handle. QueryValueEx first asks the API for the value's type and
''' size, then reads again in the form that type needs.
''' </summary>
Module RegistryModule
    Public Const NO_ERROR As Integer = 0
    Public Const ERROR_NONE As Integer = 0
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const KEY_ALL_ACCESS As Integer = &H3F
    Public Const REG_DWORD As Integer = 4
    Public Const REG_OPTION_NON_VOLATILE As Integer = 0
    Public Const REG_SZ As Integer = 1

    Public Declare Function RegCloseKey Lib "Coredll" (ByVal hkey As Integer) As Integer
    Public Declare Function RegCreateKeyEx Lib "Coredll" Alias "RegCreateKeyExW" (ByVal hkey As Integer, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As Integer, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByVal lpSecurityAttributes As Integer, ByRef phkResult As Integer, ByVal lpdwDisposition As Integer) As Integer
    Public Declare Function RegDeleteKey Lib "Coredll" Alias "RegDeleteKeyW" (ByVal hkey As Integer, ByVal lpSubKey As String) As Integer
    Public Declare Function RegOpenKeyEx Lib "Coredll" Alias "RegOpenKeyExW" (ByVal hkey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    ''' <summary>
    ''' These three aliases of RegQueryValueExW differ only in how lpData is passed. ByRef Integer
    ''' receives a DWORD, ByVal Integer 0 passes a null buffer for a size probe, and ByVal String
    ''' supplies a text buffer.
    ''' </summary>
    Public Declare Function RegQueryValueExInt32 Lib "Coredll" Alias "RegQueryValueExW" (ByVal hkey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegQueryValueEx Lib "Coredll" Alias "RegQueryValueExW" (ByVal hkey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As Integer, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegQueryValueExString Lib "Coredll" Alias "RegQueryValueExW" (ByVal hkey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegSetValueExInt32 Lib "Coredll" Alias "RegSetValueExW" (ByVal hkey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef lpValue As Integer, ByVal cbData As Integer) As Integer
    Public Declare Function RegSetValueExString Lib "Coredll" Alias "RegSetValueExW" (ByVal hkey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByVal lpValue As String, ByVal cbData As Integer) As Integer

    Function CreateNewKey(ByVal lSection As Integer, ByVal sNewKeyName As String) As Integer
        Dim lNewKeyHandle As Integer
        Dim lRetVal As Integer

        lRetVal = RegCreateKeyEx(lSection, sNewKeyName, 0, 0, 0, 0, 0, lNewKeyHandle, lRetVal)
        CreateNewKey = lNewKeyHandle
        RegCloseKey(lNewKeyHandle)
    End Function

    ''' <summary>
    ''' Returns Nothing when the value is neither REG_SZ nor REG_DWORD, because QueryValueEx then
    ''' leaves vValue unassigned.
    ''' </summary>
    Public Function QueryValue(ByVal lSection As Integer, ByVal sKeyName As String, ByVal sValueName As String) As String
        Dim lRetVal As Integer
        Dim hkey As Integer
        Dim vValue As String

        ' Open the key
        lRetVal = RegOpenKeyEx(lSection, sKeyName, 0, 0, hkey)
        lRetVal = QueryValueEx(hkey, sValueName, vValue)

        QueryValue = vValue

        RegCloseKey(hkey)
    End Function

    Private Function SetValueEx(ByVal hkey As Integer, ByVal sValueName As String, ByVal lType As Integer, ByVal vValue As String) As Integer
        Dim lValueLong As Integer
        Dim lRetVal As Integer
        Dim lData As String

        Select Case lType
            Case REG_SZ
                ' The W entry point takes UTF-16, so the byte count is two per character including
                ' the added null: "abc" becomes 4 characters and 8 bytes.
                lData = vValue & Chr(0)
                lRetVal = RegSetValueExString(hkey, sValueName, 0, lType, lData, Len(lData) * 2)
            Case REG_DWORD
                ' CInt throws on text that is not a whole number within Integer range, and that
                ' exception reaches the caller.
                lValueLong = CInt(vValue)
                lRetVal = RegSetValueExInt32(hkey, sValueName, 0, lType, lValueLong, 4)
        End Select

        ' For a type other than REG_SZ or REG_DWORD nothing is written and lRetVal stays 0.
        SetValueEx = lRetVal
    End Function

    Private Function QueryValueEx(ByVal lhKey As Integer, ByVal szValueName As String, ByRef vValue As String) As Integer
        Dim lRetVal As Integer
        Dim lType As Integer
        Dim lData As Integer
        Dim lDataLen As Integer
        Dim sData As String

        ' get the data length first.
        lRetVal = RegQueryValueEx(lhKey, szValueName, 0, lType, 0, lDataLen)

        ' The probe call with a null data pointer supplies lType and lDataLen, and this Select
        ' depends on that type. If the probe leaves lType unset, it stays 0 and lands in Case
        ' Else.
        Select Case lType
            Case REG_SZ
                ' The buffer is padded 10 characters beyond the reported byte length. Only the
                ' text before the first null is kept, so the padding and the terminator are
                ' dropped.
                sData = New String(" ", lDataLen + 10)
                lRetVal = RegQueryValueExString(lhKey, szValueName, 0, lType, sData, lDataLen)
                If lRetVal = 0 Then vValue = sData.Split(Chr(0))(0) Else vValue = ""
            Case REG_DWORD
                lRetVal = RegQueryValueExInt32(lhKey, szValueName, 0, lType, lData, lDataLen)
                If lRetVal = 0 Then vValue = CStr(lData) Else vValue = ""
            Case Else
                ' Other types are not handled.
                lRetVal = -1
        End Select
        QueryValueEx = lRetVal
    End Function

    ''' <summary>
    ''' Opens an existing key rather than creating it. lValueType picks how vValueSetting is
    ''' converted in SetValueEx.
    ''' </summary>
    Public Sub SetKeyValue(ByVal lSection As Integer, ByVal sKeyName As String, ByVal sValueName As String, ByVal vValueSetting As String, ByVal lValueType As Integer)
        Dim lRetVal As Integer
        Dim hkey As Integer

        'open the key
        lRetVal = RegOpenKeyEx(lSection, sKeyName, 0, 0, hkey)
        lRetVal = SetValueEx(hkey, sValueName, lValueType, vValueSetting)

        RegCloseKey(hkey)

    End Sub
End Module

Public Class Prover
    ''' <summary>
    ''' iDte and CuplStr are public and are overwritten as a side effect of each read of TsiCupleno.
    ''' </summary>
    Public iDte As Date

    Public CuplStr As String
    Private TrialPeriod As Integer
    Private RegisteredKeyName As String
    Private RegisteredKeyPath As String
    Private iDateKeyPath As String
    Private iDateKeyName As String

    Private iStrah As Integer
    Private iStrahKeyPath As String
    Private iStrahKeyName As String

    ''' <summary>
    ''' Stored dates are parsed with en-US conventions regardless of the device culture, so the
    ''' stored text must follow that format.
    ''' </summary>
    Dim myDTFI As DateTimeFormatInfo = New CultureInfo("en-US", False).DateTimeFormat
    Private Value As Integer
    Sub New(ByVal dRegisteredKeyPath As String, ByVal dRegisteredKeyName As String, ByVal diDateKeyPath As String, ByVal diDateKeyName As String, ByVal dTrialPeriod As Integer, ByVal diStrahKeyPath As String, ByVal diStrahKeyName As String)
        RegisteredKeyPath = dRegisteredKeyPath
        RegisteredKeyName = dRegisteredKeyName
        iDateKeyPath = diDateKeyPath
        iDateKeyName = diDateKeyName
        TrialPeriod = dTrialPeriod
        iStrahKeyPath = diStrahKeyPath
        iStrahKeyName = diStrahKeyName

    End Sub

    ''' <summary>
    ''' Returns 1 when the registered value is non-empty. Returns 2 when the trial period has not
    ''' run out and the stored iStrah equals the number derived from the stored date. Returns 3 when
    ''' the period has run out, the number differs, or the date cannot be read.
    ''' </summary>
    Public ReadOnly Property TsiCupleno() As Integer

        Get
            Try
                CuplStr = QueryValue(HKEY_LOCAL_MACHINE, RegisteredKeyPath, RegisteredKeyName)
                ' In VB a Nothing string compares equal to "", so a missing or unsupported value
                ' also takes the Else branch.
                If CuplStr <> "" Then
                    Value = 1 'potrivit
                Else
                    Value = 2 ' Nu exista cuplul
                End If
            Catch ex As Exception
                Value = 2
            End Try

            If Value = 1 Then

                Return 1
            Else
                Try
                    iDte = Convert.ToDateTime(QueryValue(HKEY_LOCAL_MACHINE, iDateKeyPath, iDateKeyName), myDTFI)

                    ' The stored date counts as day one. With TrialPeriod 30 this compares iDte
                    ' plus 29 days, so 3 is returned from the 31st day on.
                    If iDte.AddDays(TrialPeriod - 1) < Today() Then
                        Return 3
                    Else
                        Try
                            iStrah = CInt(QueryValue(HKEY_LOCAL_MACHINE, iStrahKeyPath, iStrahKeyName))

                            ' Worked example: Day 10 and Month 1 give 10*111119 / (12*93) =
                            ' 995.69. Times 891 that is 887,159.75, and divided by 11 it is
                            ' 80,650.89. The year squared is added, and Math.Round, which rounds
                            ' halves to even, gives the value iStrah must equal.
                            If iStrah = Math.Round((((iDte.Day * 111119) / ((iDte.Month + 11) * 93)) * 891 / 11) + (iDte.Year * iDte.Year)) Then
                                Return 2
                            Else
                                Return 3
                            End If

                        Catch ex As Exception
                            ' If iStrah cannot be read or converted, the getter leaves this branch
                            ' without a Return, so the property yields Integer's default, 0.
                            Value = 2
                        End Try
                    End If

                Catch ex As Exception
                    Return 3
                End Try

            End If

        End Get

    End Property
End Class


End Namespace
