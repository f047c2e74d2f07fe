''' <summary>
''' Checks what the main window sets up when it opens, and that closing it keeps the user's choices.
''' A first run shows a single notice naming Readme.txt and fills the thread, priority and size
''' lists with their defaults; a later start restores the saved choices without showing any message
''' box.
''' </summary>
Public Class StartTests
    Inherits WindowTests

    <Test>
    Public Sub FormLoadFillsTheListsAndShowsTheFirstRunNotice()
        Dim f = Open(firstRun:=True)
        Assert.That(Messages.Single(), Does.Contain("Readme.txt"))
        ' ComboBox3 offers every count from 0 up to the processor count, so eight processors give
        ' 0 to 8.
        Assert.That(f.ComboBox3.Items, [Is].EqualTo(Enumerable.Range(0, Environment.ProcessorCount + 1)))
        Assert.That(f.ComboBox4.Items, [Is].EqualTo({"H", "N+", "N", "N-", "L"}))
        Assert.That(f.ComboBox4.SelectedItem, [Is].EqualTo("N"))
        Assert.That(f.ComboBox5.Items, [Is].EqualTo({"1M", "10M", "100M"}))
        Assert.That(f.ComboBox5.SelectedItem, [Is].EqualTo("10M"))
        Assert.That(f.RadioButtonRN.Checked And f.OverFill.Checked)
        Assert.That(f.Text, Does.EndWith(If(IntPtr.Size = 8, "@64bit", "@32bit") & "*"))
    End Sub

    <Test>
    Public Sub ClosingSavesTheChoicesAndTheNextStartRestoresThem()
        Dim f = Open(firstRun:=True)
        f.RadioButtonFF.Checked = True
        f.ComboBox3.SelectedItem = Environment.ProcessorCount
        f.ComboBox4.SelectedItem = "L"
        f.ComboBox5.SelectedItem = "100M"
        f.CheckS3.Checked = True
        f.OverFill.Checked = False
        ' The rz value at closing must come back as the first element of zz in the next window.
        Dim seed = CUInt(Field(f, "rz"))
        f.Close()
        ' What My.Application does at exit, and the next start.
        My.Settings.Save()
        My.Settings.Reload()
        Dim g As New Class_Room
        Run(AddressOf g.Show)
        Assert.That(Messages, [Is].Empty)
        Assert.That(g.RadioButtonFF.Checked And g.CheckS3.Checked And Not g.OverFill.Checked)
        Assert.That({g.ComboBox3.SelectedItem, g.ComboBox4.SelectedItem, g.ComboBox5.SelectedItem},
                    [Is].EqualTo({Environment.ProcessorCount, "L", "100M"}))
        Assert.That(CType(Field(g, "zz"), UInteger())(0), [Is].EqualTo(seed))
    End Sub

End Class
