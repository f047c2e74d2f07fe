' Every test here fills the stand-in drive of stubs/drive, in a folder on its image.
Public Class FillTests

    ''' <summary>
    ''' Created fresh by the SetUp for each test, and deleted with everything in it by the TearDown.
    ''' </summary>
    Private folder As String
    Private f As Class_Room

    ''' <summary>
    ''' Each test starts with the window switched by Label1 to a folder box and the new folder
    ''' dropped on it, so Start writes into that folder.
    ''' </summary>
    <SetUp>
    Public Sub OpenOnAFolder()
        folder = StandInFolder()
        f = Open()
        Raise(f.Label1, "Click", EventArgs.Empty)
        Drop(f, folder)
    End Sub

    <TearDown>
    Public Sub CloseAndClear()
        f?.Close()
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Joins every ©©*.dat file the fill wrote, in name order, so pattern checks see one array; the
    ''' mask leaves out the ballast, pad and numbered files.
    ''' </summary>
    Private Function Written() As Byte()
        Return Directory.GetFiles(folder, "©©*.dat").OrderBy(Function(x) x).SelectMany(AddressOf File.ReadAllBytes).ToArray()
    End Function

    <Test>
    Public Sub AFillOfAnotherFormatWritesNewFilesUntilTheDriveIsFull()
        Leave(folder, 8000000)
        ' Free space ends 3 KB past a multiple of 4 KB, as the stand-in's 1 KB blocks allow.
        File.WriteAllBytes(folder & "/pad", New Byte(CInt((New DriveInfo("/").AvailableFreeSpace - 3072) Mod 4096) - 1) {})
        ' The whole fill runs inside the click, so the checks below see its finished state.
        Start(f)
        Assert.That(New DriveInfo("/").AvailableFreeSpace, [Is].LessThan(512))
        Assert.That(Directory.GetFiles(folder, "©©*.dat"), [Is].Not.Empty)
        Assert.That(f.TextBox2.Text, Does.Contain(" finish!" & vbCrLf & "残容量0のため終了します！"))
        Assert.That(f.TextBox1.Text, Does.EndWith(" Completed!"))
        Assert.That(f.ProgressBar1.Value, [Is].EqualTo(200))
    End Sub

    <Test>
    Public Sub ANtfsFillGrowsOneFileThenPadsWithSmallFiles()
        ' With Format set to NTFS, a fill is expected to end differently: one ©©*.dat file grows,
        ' then small files with numeric names take what is left.
        f.Format.Text = "NTFS"
        Leave(folder, 8000000)
        Start(f)
        Assert.That(Directory.GetFiles(folder, "©©*.dat").Length, [Is].EqualTo(1))
        Assert.That(f.TextBox2.Text, Does.Contain(" finish!" & vbCrLf & "残容量0ですが可能な限りHDDを埋めます。"))
        Dim pads = Directory.GetFiles(folder).Where(Function(x) IsNumeric(Path.GetFileName(x)))
        Assert.That(pads, [Is].Not.Empty)
        ' Each of the numerically named padding files must be at most 768 bytes long.
        Assert.That(pads.Select(Function(x) New FileInfo(x).Length), Has.All.LessThanOrEqualTo(768))
        Assert.That(f.TextBox1.Text, Does.EndWith(" Completed!"))
    End Sub

    <Test>
    Public Sub EachPatternWritesItsData()
        ' 00 and FF are tried with 1 in ComboBox3, while RN and RP are each tried with both 0 and
        ' 1.
        For Each c In {(f.RadioButton00, 1), (f.RadioButtonFF, 1), (f.RadioButtonRN, 0), (f.RadioButtonRN, 1), (f.RadioButtonRP, 0), (f.RadioButtonRP, 1)}
            c.Item1.Checked = True
            f.ComboBox3.SelectedItem = c.Item2
            ' The loop's end deletes every file in the folder, ballast included, so each pass
            ' measures free space afresh and again leaves 4,000,000 bytes.
            Leave(folder, 4000000)
            Start(f)
            Dim data = Written()
            Assert.That(data.Length, [Is].GreaterThan(3000000))
            ' Only the first 1,024,000 bytes are checked: 00 and FF must each give a single byte
            ' value, and the other patterns more than one.
            Dim kinds = data.Take(1024000).Distinct().ToArray()
            If c.Item1 Is f.RadioButton00 Then
                Assert.That(kinds, [Is].EqualTo({0}))
            ElseIf c.Item1 Is f.RadioButtonFF Then
                Assert.That(kinds, [Is].EqualTo({255}))
            Else
                Assert.That(kinds.Length, [Is].GreaterThan(1), c.Item1.Text & " with " & c.Item2 & " threads")
            End If
            For Each x In Directory.GetFiles(folder)
                File.Delete(x)
            Next
        Next
    End Sub

    <Test>
    Public Sub ASecondClickOrClosingTheWindowStopsAFill()
        ' 300,000,000 free bytes keep the fill running long enough for the tick to act in the
        ' middle of it.
        Leave(folder, 300000000)
        Dim shown As String = Nothing
        ' On the first pump the tick clicks Start again and records the caption straight after,
        ' which must read Wait.. while the fill stops.
        Start(f, tick:=Function()
                           f.Button1_Start.PerformClick()
                           shown = f.Button1_Start.Text
                           Return True
                       End Function)
        Assert.That(shown, [Is].EqualTo("Wait.."))
        ' Closing during a fill must stop it without disposing the window, so nothing completes
        ' and over 100,000,000 bytes stay free.
        Start(f, tick:=Function()
                           f.Close()
                           Return True
                       End Function)
        Assert.That(f.IsDisposed, [Is].False)
        Assert.That(f.Button1_Start.Text, [Is].EqualTo("Start"))
        Assert.That(f.TextBox1.Text, Does.Not.Contain("Completed!"))
        Assert.That(New DriveInfo("/").AvailableFreeSpace, [Is].GreaterThan(100000000))
    End Sub

    <Test>
    Public Sub MoreThreadsDuringAFillStartWorkersAndCapThePriority()
        Leave(folder, 500000000)
        Dim live As Integer, priority As Object = Nothing, first As Object = Nothing, priorities As Object = Nothing
        ' The array is read once before Start, and the tick reads the Priority of its elements
        ' while the fill runs.
        Dim workers = CType(Field(f, "thread"), Threading.Thread())
        Start(f, tick:=Function()
                           ' While ComboBox3 still reads 1, the tick records worker 0's priority
                           ' and then raises the thread count to the processor count during the
                           ' fill.
                           If f.ComboBox3.SelectedItem = 1 Then
                               first = workers(0).Priority
                               f.ComboBox3.SelectedItem = Environment.ProcessorCount
                           End If
                           ' The tick keeps returning False until the entries of liveTH add up to
                           ' the processor count.
                           live = CType(Field(f, "liveTH"), Integer()).Sum()
                           If live < Environment.ProcessorCount Then Return False
                           priority = f.ComboBox4.SelectedItem
                           priorities = workers.Select(Function(t) t.Priority).ToArray()
                           f.Button1_Start.PerformClick()
                           Return True
                       End Function)
        Assert.That(live, [Is].EqualTo(Environment.ProcessorCount))
        ' With every processor in use, the priority box is expected to drop from N to N-, and each
        ' worker to run at BelowNormal.
        Assert.That(priority, [Is].EqualTo("N-"))
        Assert.That(first, [Is].EqualTo(Threading.ThreadPriority.Normal))
        Assert.That(priorities, Has.All.EqualTo(Threading.ThreadPriority.BelowNormal))
    End Sub

    <Test>
    Public Sub ADiskErrorEndsTheFillAndTheSleepCountdownCanBeAborted()
        f.CheckS3.Checked = True
        Leave(folder, 8000000)
        Start(f, tick:=Function()
                           ' Deleting the target folder makes the fill end with a disk error; once
                           ' the Sleep @ countdown shows, unchecking CheckS3 must abort it.
                           If Directory.Exists(folder) Then Directory.Delete(folder, True)
                           If Not f.TextBox1.Text.Contains(" Sleep @") Then Return False
                           f.CheckS3.Checked = False
                           Return True
                       End Function)
        Assert.That(f.TextBox2.Text, Does.Contain("..Abort!"))
        Assert.That(f.TextBox1.Text, Does.EndWith(" (DISK Error!)"))
    End Sub

    <Test>
    Public Sub ABulkPassWritesAGigabyteAtATime()
        ' A 1M pass needs more than 1,024,000,000 + 1,024,000 bytes free, so a small image fails
        ' here with its own message.
        Assert.That(New DriveInfo("/").AvailableFreeSpace, [Is].GreaterThan(1024000000L + 1024000L), "stubs/drive needs a larger image")
        f.ComboBox5.SelectedItem = "1M"
        Start(f)
        Assert.That(f.TextBox2.Text, Does.Contain("*1 "))
        Assert.That(f.TextBox1.Text, Does.EndWith(" Completed!"))
    End Sub

End Class
