' Holds the program's options as shared fields, loads them and the main window's position from a
' per-user registry key, and writes them back. LoadSettings must run first, because it opens the
' key that SaveSettings reuses. Both methods read My.Application.MainWindow, so that window has to
' exist. CheckKey maps a pressed key to a shortcut action through the ShortCuts string.
Imports System.Windows
Imports Microsoft.Win32

Public Class clsSettings
    Friend Shared CopyChecked As Boolean = True
    Friend Shared MoveChecked As Boolean = True

    Friend Shared UseAsCredited As Boolean = False
    Friend Shared ShortCuts As String = String.Empty
    Public Shared Trace As Boolean = False
    Private Const cRegKey As String = "Software\Example Author\CastCrewCheck"

    Private Const cCopyChecked As String = "CopyChecked"
    Private Const cMoveChecked As String = "MoveChecked"
    Private Const cUseCredited As String = "UseCredited"
    Private Const cAssistedParsing As String = "AssistedParsing"
    Private Const cAsCreditedIfFixed As String = "AsCreditedIfFixed"
    Private Const cShortCuts As String = "ShortCuts"
    Private Const cCheckBYs As String = "CheckBYs"
    Private Const cInstalledPath As String = "InstalledPath"
    Private Const cInstalledVersion As String = "InstallVersion"
    Private Const cTop As String = "Top"
    Private Const cLeft As String = "Left"
    Private Const cHeight As String = "Height"
    Private Const cWidth As String = "Width"
    Private Const cOpacity As String = "Opacity"
    Private Const cOpacityOver As String = "OpacityOver"

    Friend Enum eShortCut
        None = 0
        AddMember = 1
        AddDivider = 2
        HideWindow = 3
        Toggle = 4
        Paste = 5
        CheckCast = 6
    End Enum

    ''' <summary>
    ''' Positions in ShortCuts line up with this array: character 0 selects AddMember and character
    ''' 5 selects CheckCast.
    ''' </summary>
    Private Shared ReadOnly ShortCutArray() As eShortCut = {eShortCut.AddMember, eShortCut.AddDivider, _
                                                            eShortCut.HideWindow, eShortCut.Toggle, eShortCut.Paste, eShortCut.CheckCast}

    Private Shared regKey As RegistryKey

    Friend Shared AssistedParsing As Boolean
    Friend Shared AsCreditedIfFixed As Boolean
    Friend Shared CheckBYs As Boolean
    Friend Shared Opacity As Double
    Friend Shared OpacityOver As Double

    ''' <summary>
    ''' Compares the key's enum name with each single character of ShortCuts and returns the action
    ''' at the first matching position. With the default "ADHTVX", Key.V gives "V", found at index
    ''' 4, which is Paste. A key not in the string, or one with a multi-letter name such as "F1",
    ''' returns None.
    ''' </summary>
    Friend Shared Function CheckKey(ByVal pKey As Input.Key) As eShortCut
        Dim Result As eShortCut = eShortCut.None
        For i As Integer = 0 To ShortCuts.Length - 1
            If pKey.ToString = ShortCuts.Substring(i, 1) Then
                Result = ShortCutArray(i)
                Exit For
            End If
        Next
        Return Result
    End Function

    Friend Shared Sub LoadSettings()
        Try
            ' CreateSubKey opens the key if it exists or creates it. The writable handle is kept
            ' in regKey for SaveSettings.
            regKey = Registry.CurrentUser.CreateSubKey(cRegKey)
            With regKey
                ' Missing values fall back to string defaults, which CBool turns into Booleans, so
                ' an empty key starts with copy and move checked.
                CopyChecked = CBool(.GetValue(cCopyChecked, "True"))
                MoveChecked = CBool(.GetValue(cMoveChecked, "True"))
                UseAsCredited = CBool(.GetValue(cUseCredited, "False"))
                AssistedParsing = CBool(.GetValue(cAssistedParsing, "True"))
                AsCreditedIfFixed = CBool(.GetValue(cAsCreditedIfFixed, "False"))
                ShortCuts = CStr(.GetValue(cShortCuts, "ADHTVX"))
                CheckBYs = CBool(.GetValue(cCheckBYs, "True"))
                Dim win As Window = My.Application.MainWindow
                win.Top = CDbl(.GetValue(cTop, 100))
                win.Left = CDbl(.GetValue(cLeft, 100))
                win.Width = CDbl(.GetValue(cWidth, 200))
                win.Height = CDbl(.GetValue(cHeight, 300))
                ' Opacities are stored as whole percentages and held as fractions: a stored 80
                ' becomes 0.8.
                Opacity = CDbl(.GetValue(cOpacity, 80)) / 100
                OpacityOver = CDbl(.GetValue(cOpacityOver, 70)) / 100
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Friend Shared Sub SaveSettings()
        Try
            ' regKey is Nothing until LoadSettings has run. Calling this first raises
            ' NullReferenceException, which is caught and shown.
            With regKey
                .SetValue(cCopyChecked, CStr(CopyChecked))
                .SetValue(cMoveChecked, CStr(MoveChecked))
                .SetValue(cUseCredited, CStr(UseAsCredited))
                .SetValue(cAssistedParsing, CStr(AssistedParsing))
                .SetValue(cAsCreditedIfFixed, CStr(AsCreditedIfFixed))
                .SetValue(cShortCuts, ShortCuts)
                .SetValue(cCheckBYs, CStr(CheckBYs))
                ' Multiplying back turns 0.8 into 80 for the DWord value, the inverse of the
                ' division in LoadSettings.
                .SetValue(cOpacity, Opacity * 100, RegistryValueKind.DWord)
                .SetValue(cOpacityOver, OpacityOver * 100, RegistryValueKind.DWord)
                .SetValue(cInstalledPath, My.Application.Info.DirectoryPath)
                .SetValue(cInstalledVersion, My.Application.Info.Version)
                Dim win As Window = My.Application.MainWindow
                .SetValue(cTop, win.Top, RegistryValueKind.DWord)
                .SetValue(cLeft, win.Left, RegistryValueKind.DWord)
                .SetValue(cHeight, win.Height, RegistryValueKind.DWord)
                .SetValue(cWidth, win.Width, RegistryValueKind.DWord)
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


End Class
