''' <summary>
''' Checks the main window's drive box: the list after a drop-down, what choosing a drive or the
''' empty entry writes to the log and the Format box, and the Label1 switch to a folder box fed by
''' drag and drop. It also covers Start on a missing folder or with no target, and Ctrl+A in the
''' log. Each test opens a fresh window with Open, acts through Raise, Drop and Start, and reads the
''' answered message boxes from Messages.
''' </summary>
Public Class DriveTests
    Inherits WindowTests

    <Test>
    Public Sub TheListOffersTheDrivesAndChoosingOneShowsItsInfo()
        Dim f = Open()
        Raise(f.ComboBox1, "DropDown", EventArgs.Empty)
        Assert.That(f.ComboBox1.Items(0), [Is].EqualTo(""))
        ' The expected size uses N0, the digit-grouped form that the log is expected to show.
        Dim root As New DriveInfo("/")
        f.ComboBox1.SelectedItem = "/"
        Assert.That(f.TextBox2.Text, Does.Contain("全容量： " & root.TotalSize.ToString("N0") & " Bytes"))
        Assert.That(f.Format.Text, [Is].EqualTo(root.DriveFormat))
        f.ComboBox1.SelectedItem = ""
        Assert.That(f.TextBox2.Text, Does.EndWith("-- Clear Select Drive --" & vbCrLf))
        Assert.That(f.Format.Text, [Is].Empty)
    End Sub

    <Test>
    Public Sub Label1SwitchesToAFolderBoxThatTakesOnlyFolders()
        Dim f = Open()
        Raise(f.Label1, "Click", EventArgs.Empty)
        Assert.That(f.ComboBox1.DropDownStyle = ComboBoxStyle.DropDown And f.ComboBox1.AllowDrop)
        ' The slash is trimmed so the assertion can check that the window adds a backslash itself.
        Dim folder = Path.GetTempPath().TrimEnd("/"c)
        Drop(f, folder)
        Assert.That(f.ComboBox1.Text, [Is].EqualTo(folder & "\"))
        Assert.That(f.TextBox2.Text, Does.Contain("全容量： "))
        ' The test assembly is a file, not a folder, so this drop is refused with exactly one
        ' message box.
        Drop(f, GetType(DriveTests).Assembly.Location)
        Assert.That(Messages, [Is].EqualTo({"フォルダを指定してください"}))
        Raise(f.Label1, "Click", EventArgs.Empty)
        Assert.That(f.ComboBox1.DropDownStyle, [Is].EqualTo(ComboBoxStyle.DropDownList))
    End Sub

    <Test>
    Public Sub StartRefusesATargetThatDoesNotExist()
        Dim f = Open()
        Raise(f.Label1, "Click", EventArgs.Empty)
        f.ComboBox1.Text = "/no-such-folder/"
        Start(f)
        ' A missing folder gets the same message as a dropped file, and the button stays at Start.
        Assert.That(Messages, [Is].EqualTo({"フォルダを指定してください"}))
        Assert.That(f.Button1_Start.Text, [Is].EqualTo("Start"))
    End Sub

    <Test>
    Public Sub WithNoDriveTheLoadTestRunsUntilStoppedAndCancelLeavesItIdle()
        Dim f = Open()
        Start(f, "Cancel")
        Assert.That(Messages.Single(), Does.Contain("CPUとメモリの負荷テスト"))
        Assert.That(f.TextBox2.Text, Does.Not.Contain("Overheating"))
        ' The tick waits until the button reads Stop, then clicks it once, which ends the load
        ' test inside the same Start.
        Start(f, tick:=Function()
                           If f.Button1_Start.Text <> "Stop" Then Return False
                           f.Button1_Start.PerformClick()
                           Return True
                       End Function)
        Assert.That(f.TextBox2.Text, Does.Contain("-- Overheating Operation! --"))
        Assert.That(f.Button1_Start.Text, [Is].EqualTo("Start"))
    End Sub

    <Test>
    Public Sub CtrlASelectsTheWholeLog()
        Dim f = Open()
        f.TextBox2.AppendText("line one" & vbCrLf & "line two")
        Raise(f.TextBox2, "KeyDown", New KeyEventArgs(Keys.Control Or Keys.A))
        Assert.That(f.TextBox2.SelectedText, [Is].EqualTo(f.TextBox2.Text))
    End Sub

End Class
