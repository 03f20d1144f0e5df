Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Globalization


Namespace SmartTools

    ''' <summary>
    ''' Application-wide shared state. Any code in the namespace reads and assigns these fields
    ''' directly, and only two of them get initialisers here.
    ''' </summary>
    Module General
        Public MyPath As String
        Public FrProc As FrmProcess


        Public regInfoStr As String
        Public OffIcon As icons
        Public ResetIcon As icons
        Public StorageIcon As icons
        Public MemoryIcon As icons
        ''' <summary>
        ''' Created with useUserOverride False, so these en-US date patterns ignore the user's
        ''' regional overrides.
        ''' </summary>
        Public myDTFI As DateTimeFormatInfo = New CultureInfo("en-US", False).DateTimeFormat
        Public Settings As ClsSettings
        ''' <summary>
        ''' Starts True, and nothing in this module changes it.
        ''' </summary>
        Public PermitWork As Boolean = True

        Public Enum icons
            Online
            Offline
        End Enum

    End Module

End Namespace
