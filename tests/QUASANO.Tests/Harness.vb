' Drives Class_Room the way a user does: one window on the test thread, message boxes answered by
' a timer, and actions timed against the message loop that the program itself pumps.
<Assembly: Apartment(Threading.ApartmentState.STA)>
<Assembly: NonParallelizable>

Module Harness

    ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Texts of the message boxes answered by the last Run.</summary>
    Public Messages As New List(Of String)

    ''' <summary>
    ''' Runs action; every message box that opens meanwhile is answered with the button named
    ''' answer, and tick, if given, runs each time the program pumps messages, until it returns True.
    ''' </summary>
    Sub Run(action As Action, Optional answer As String = "OK", Optional tick As Func(Of Boolean) = Nothing)
        Messages.Clear()
        Dim t As New Timer With {.Interval = 10}
        AddHandler t.Tick,
            Sub()
                For Each f In Application.OpenForms.OfType(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                    Messages.Add(CStr(Field(f, "msgbox_text")))
                    f.Controls.OfType(Of Button)().First(Function(b) b.Text = answer).PerformClick()
                Next
                If tick IsNot Nothing AndAlso tick() Then tick = Nothing
            End Sub
        t.Start()
        Try
            action()
        Finally
            t.Dispose()
        End Try
    End Sub

    Function Field(o As Object, name As String) As Object
        Return o.GetType().GetField(name, Flags).GetValue(o)
    End Function

    ''' <summary>Raises a control's event as Windows Forms does, through its protected On method.</summary>
    Sub Raise(c As Control, name As String, e As EventArgs)
        c.GetType().GetMethod("On" & name, Flags).Invoke(c, {e})
    End Sub

    ''' <summary>Opens the main window as the program does; settings start as saved by a former run.</summary>
    Function Open(Optional firstRun As Boolean = False) As Class_Room
        My.Settings.Reset()
        If Not firstRun Then My.Settings.Classroom = "Crisis"
        Dim f As New Class_Room
        Run(AddressOf f.Show)
        Return f
    End Function

    ''' <summary>Clicks Start; the whole run happens inside the click, as in the program.</summary>
    Sub Start(f As Class_Room, Optional answer As String = "OK", Optional tick As Func(Of Boolean) = Nothing)
        Run(AddressOf f.Button1_Start.PerformClick, answer, tick)
    End Sub

    ''' <summary>Drops a path on the drive box, as from a file manager.</summary>
    Sub Drop(f As Class_Room, path As String)
        Dim data As New DataObject(DataFormats.FileDrop, {path})
        Run(Sub() Raise(f.ComboBox1, "DragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)))
    End Sub

    ''' <summary>
    ''' Makes a folder on the stand-in drive's image itself (stubs/drive). It fails at once where "/"
    ''' is not a small stand-in, so that no fill ever reaches this machine's real disk.
    ''' </summary>
    Function StandInFolder() As String
        Assert.That(New DriveInfo("/").TotalSize, [Is].LessThan(2000000000L), "fills run only inside stubs/drive")
        Return Directory.CreateDirectory("/quasano-fill-" & Guid.NewGuid().ToString("N")).FullName
    End Function

    ''' <summary>Takes all but free bytes of the stand-in drive with one file in folder.</summary>
    Sub Leave(folder As String, free As Long)
        Dim size = New DriveInfo("/").AvailableFreeSpace - free
        Diagnostics.Process.Start("fallocate", "-l " & size & " " & folder & "/ballast").WaitForExit()
    End Sub

End Module

' Closes the windows that a test opened.
Public MustInherit Class WindowTests

    <TearDown>
    Public Sub CloseWindows()
        For Each f In Application.OpenForms.OfType(Of Class_Room)().ToList()
            f.Close()
        Next
    End Sub

End Class
