' Stand-in for WPF's MessageBox, which does not run under Mono. It is put only beside the
' example's and the tests' output; the library builds against the real WPF reference assemblies.
' The message box is written to standard error.
Public Class MessageBox

    Public Shared Function Show(text As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
        Console.Error.WriteLine(caption & ": " & text)
        Return MessageBoxResult.OK
    End Function

End Class

Public Enum MessageBoxButton
    OK
End Enum

Public Enum MessageBoxImage
    [Error]
    Warning
    Exclamation
End Enum

Public Enum MessageBoxResult
    OK
End Enum
