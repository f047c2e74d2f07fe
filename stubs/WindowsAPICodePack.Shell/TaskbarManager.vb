' Stand-in for the Windows taskbar library: the Windows taskbar button is not here, so each call
' is shown on standard output instead.
Namespace Microsoft.WindowsAPICodePack.Taskbar

    Public Enum TaskbarProgressBarState
        NoProgress = 0
        Indeterminate = 1
        Normal = 2
        [Error] = 4
        Paused = 8
    End Enum

    Public Class TaskbarManager

        Public Shared ReadOnly Property Instance As New TaskbarManager

        Public Sub SetProgressValue(currentValue As Integer, maximumValue As Integer)
            System.Console.WriteLine("Taskbar progress: " & currentValue & " / " & maximumValue)
        End Sub

        Public Sub SetProgressState(state As TaskbarProgressBarState)
            System.Console.WriteLine("Taskbar state: " & state.ToString())
        End Sub

    End Class

End Namespace
