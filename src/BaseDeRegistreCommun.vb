Imports Microsoft.Win32
''' <summary>
''' The program's options, kept as strings under the current user's registry key.
''' </summary>
Module BaseDeRegistreCommun
    Private Const Cle As String = "Software\Jalmerel"

    ''' <summary>
    ''' An option never written reads as "".
    ''' </summary>
    Function LireOption(nom As String) As String
        Using key = Registry.CurrentUser.OpenSubKey(Cle)
            If key Is Nothing Then Return ""
            Return CStr(key.GetValue(nom, ""))
        End Using
    End Function

    Sub EcrireOption(nom As String, valeur As String)
        Using key = Registry.CurrentUser.CreateSubKey(Cle)
            key.SetValue(nom, valeur)
        End Using
    End Sub
End Module
