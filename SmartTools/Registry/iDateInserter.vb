Imports System.Globalization

Namespace SmartTools.Registry

    ''' <summary>
    ''' Serves only as a container for the two nested classes and has no members of its own.
    ''' </summary>
    Public Class Zapischik
        Public Class iDateInserter

            Private Trial As Integer
            Private iDte As Date
            Private iStrah As Integer
            Private iDateKeyPath As String
            Private iDateKeyName As String
            Private iStrahKeyPath As String
            Private iStrahKeyName As String


            Sub New(ByVal diDateKeyPath As String, ByVal diDateKeyName As String, ByVal diDte As Date, ByVal diStrahKeyPath As String, ByVal diStrahKeyName As String, ByVal dTrial As Integer)
                iDateKeyPath = diDateKeyPath
                iDateKeyName = diDateKeyName
                iDte = diDte
                iStrahKeyPath = diStrahKeyPath
                iStrahKeyName = diStrahKeyName

                ' Computed once from the day, month and year of the supplied date using floating
                ' division, then rounded by CInt, so the same date always yields the same number.
                iStrah = CInt((((iDte.Day * 111119) / ((iDte.Month + 11) * 93)) * 891 / 11) + (iDte.Year * iDte.Year))
                Trial = dTrial
            End Sub
            ''' <summary>
            ''' Writes two values under HKEY_LOCAL_MACHINE, each only when QueryValue returns
            ''' Nothing for it, so an existing value is not overwritten. The steps sit in separate
            ''' Try blocks with empty Catch, so a failure in the first is swallowed and the second
            ''' still runs.
            ''' </summary>
            Public Function Insert_iDate()
                Try
                    Dim isExists As String = QueryValue(HKEY_LOCAL_MACHINE, iDateKeyPath, iDateKeyName)
                    If IsNothing(isExists) Then
                        CreateNewKey(HKEY_LOCAL_MACHINE, iDateKeyPath)
                        ' Stored as two-digit month/day/year with the invariant culture, so the
                        ' text does not depend on the machine's regional settings.
                        SetKeyValue(HKEY_LOCAL_MACHINE, iDateKeyPath, iDateKeyName, iDte.ToString("MM/dd/yy", CultureInfo.InvariantCulture), REG_SZ)
                        ' Both notices appear only on the run that creates the date value.
                        MessageBox.Show("This is a shareware program with a trial period of " & Trial & " days.", "Trial version", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        MessageBox.Show("Please, use the system tray icons to access Battery & Memory Monitor as wel as the Task Manager.", "SMT", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    End If
                Catch ex As Exception
                End Try


                Try
                    Dim isExists As String = QueryValue(HKEY_LOCAL_MACHINE, iStrahKeyPath, iStrahKeyName)
                    If IsNothing(isExists) Then
                        CreateNewKey(HKEY_LOCAL_MACHINE, iStrahKeyPath)
                        SetKeyValue(HKEY_LOCAL_MACHINE, iStrahKeyPath, iStrahKeyName, iStrah, REG_SZ)
                    End If
                Catch ex As Exception
                End Try
            End Function
        End Class

        ''' <summary>
        ''' Checks that two supplied strings match and, if they do, records a third string in the
        ''' registry.
        ''' </summary>
        Public Class VvodParol
            Private iPass As String
            Private iPassKeyPath As String
            Private iPassKeyName As String
            Private iParol As String
            Private iSubmParol As String


            Sub New(ByVal diPass As String, ByVal diPassKeyPath As String, ByVal diPassKeyName As String, ByVal diParol As String, ByVal diSubmParol As String)
                iPass = diPass
                iPassKeyPath = diPassKeyPath
                iPassKeyName = diPassKeyName
                iParol = diParol
                iSubmParol = diSubmParol


            End Sub
            Public ReadOnly Property AcceptPass() As Boolean
                Get

                    ' Reading this property can write to the registry, so each read has side
                    ' effects.
                    If iParol = iSubmParol Then
                        Try
                            Dim isExists As String = QueryValue(HKEY_LOCAL_MACHINE, iPassKeyPath, iPassKeyName)
                            ' A stored value is kept; only a missing one is written.
                            If IsNothing(isExists) Then
                                CreateNewKey(HKEY_LOCAL_MACHINE, iPassKeyPath)
                                SetKeyValue(HKEY_LOCAL_MACHINE, iPassKeyPath, iPassKeyName, iPass, REG_SZ)
                            End If
                        Catch ex As Exception
                        End Try
                        ' Returns True whenever the strings match, even if the registry write
                        ' threw, because the exception is swallowed above.
                        Return True
                    Else
                        ' On a mismatch nothing is read or written.
                        Return False
                    End If
                End Get
            End Property
        End Class
    End Class
End Namespace
