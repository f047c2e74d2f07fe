' Fills the free space of a chosen folder's drive with zeros, 0xFF bytes, fresh xorshift random
' data or reused random sectors. With no drive chosen, it only generates random data as a CPU and
' memory load test. Start_Button_Click runs the whole fill on the UI thread and picks HddWrite,
' HddWrite_FAT or HddNoWrite from the file system name in Format; because the writers call
' DoEvents, other handlers run in the middle of a fill and reach it only through runState and the
' option controls. Random data for modes 3 and 4 comes from worker threads in RandomThread, each
' refilling its own 4096-byte slot in sdat and handing it over through usedTH, and when no workers
' are set the UI thread generates the data itself through RndNextBytes. Options and the shared
' generator's seed are saved on close and restored at the next load.
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsAPICodePack.Taskbar

Public Class Class_Room

    ''' <summary>
    ''' Every sector buffer is 4096 bytes, and the main write loops write in units of this size. The
    ''' generators fill it four bytes per step, so it must stay a multiple of 4.
    ''' </summary>
    Const SIZE_SEC As Integer = 4096
    ''' <summary>
    ''' 1,024,000 bytes, which is exactly 250 sectors of 4096. That is the amount written between
    ''' two DoEvents calls in every write phase.
    ''' </summary>
    Const SIZE_1MB As Integer = 1024000
    ''' <summary>
    ''' One thousand of those blocks, 1,024,000,000 bytes, is exactly one pass of the main write
    ''' loop (1000 × 250 × 4096). This is why the speed formula divides this constant by the pass
    ''' time.
    ''' </summary>
    Const SIZE_1GB As Long = 1024000000
    ''' <summary>
    ''' How many report lines may be printed after a start or an option change before reports are
    ''' throttled; see infoCnt.
    ''' </summary>
    Const MAX_INFO As Integer = 20

    ''' <summary>
    ''' Only the flag passed after each pass is declared. Without ES_CONTINUOUS, each call resets
    ''' the system idle timer just once, so the calls have to keep coming during a long fill.
    ''' </summary>
    Private Enum EXECUTION_STATE As Integer
        ES_SYSTEM_REQUIRED = &H1
    End Enum

    ''' <summary>
    ''' The numbers match the taskbar progress flags and are passed on by value through
    ''' Taskbar_SetProgressState, so they must not be renumbered.
    ''' </summary>
    Public Enum ProgressBarState As Integer
        NoProgress = 0
        Indeterminate = 1
        Normal = 2
        [Error] = 4
        Paused = 8
    End Enum

    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SetThreadExecutionState(
    ByVal esFlags As EXECUTION_STATE) As UInteger
    End Function

    ''' <summary>
    ''' Highest worker index, one less than the processor count. Every per-thread array below holds
    ''' ProcessorCount entries, and ComboBox3 offers 0 up to ProcessorCount workers.
    ''' </summary>
    Dim max_TH As Integer = Environment.ProcessorCount - 1
    ''' <summary>
    ''' Run state shared by every handler and the workers: 0 idle, 1 start pressed and inputs being
    ''' checked, 2 filling, 3 stop requested. Workers loop while it is nonzero, and the write loops
    ''' poll it for 3.
    ''' </summary>
    Dim runState As Integer = 0
    ''' <summary>
    ''' Folder that receives the files, ending in a backslash. Its first character is used as the
    ''' drive letter for DriveInfo.
    ''' </summary>
    Dim targetDir As String
    ''' <summary>
    ''' FileStream buffer for the main phase, set by ComboBox5. It also raises the free-space limit
    ''' at which the main phase ends.
    ''' </summary>
    Dim buffSize As Integer
    Dim sysDrv As String = System.Environment.GetEnvironmentVariable("SystemDrive")
    Dim rr As Random
    ''' <summary>
    ''' One 4096-byte random slot per worker. GetRnd fills it on that worker's thread, and the UI
    ''' thread writes it out.
    ''' </summary>
    Dim sdat(max_TH)() As Byte
    ''' <summary>
    ''' Constant sectors for modes 1 and 2, filled once at load.
    ''' </summary>
    Dim sdat00(SIZE_SEC - 1) As Byte
    Dim sdatff(SIZE_SEC - 1) As Byte
    ''' <summary>
    ''' Random sector the UI thread uses itself when no workers run. Mode 3 regenerates it for every
    ''' sector; mode 4 changes two bytes of it per sector.
    ''' </summary>
    Dim sdatrp(SIZE_SEC - 1) As Byte
    Dim thread(max_TH) As System.Threading.Thread
    ''' <summary>
    ''' Hand-over flag per slot. A 1 means the slot was written out (or never filled) and its worker
    ''' should refill it; a 0 means fresh data is waiting. The worker only touches a slot at 1 and
    ''' the writer only at 0, so each buffer has one owner at a time.
    ''' </summary>
    Dim usedTH(max_TH) As Integer
    ''' <summary>
    ''' Number of workers the user asked for. A worker whose index reaches this value exits, so
    ''' lowering it, or zeroing it on close, stops workers.
    ''' </summary>
    Dim threadNum As Integer
    ''' <summary>
    ''' 1 while a worker thread exists for that index. ThreadStart uses it to avoid starting a
    ''' second thread, and ChangePriority uses it to touch only started threads.
    ''' </summary>
    Dim liveTH(max_TH) As Integer
    ''' <summary>
    ''' Current data mode, re-read from the radio buttons on every pass: 1 zeros, 2 0xFF, 3 fresh
    ''' random, 4 reused slots. Workers slow to 500 ms checks below mode 3.
    ''' </summary>
    Dim wrMode As Integer = 0
    ''' <summary>
    ''' Refills done by each worker since the last pass; printed in the report and cleared after
    ''' every pass.
    ''' </summary>
    Dim rndSetCnt(max_TH) As Integer
    Dim dtStart As DateTime
    Dim dtEnd As DateTime
    ''' <summary>
    ''' Set to 1 only when a fill runs to its end, as opposed to a stop or an error. It gates the
    ''' completion text and the sleep countdown.
    ''' </summary>
    Dim finishFlag As Integer
    ''' <summary>
    ''' Report lines still allowed. Each printed line decrements it, and every option change resets
    ''' it to MAX_INFO. Once it reaches 0, a pass whose progress bar advanced lifts it back to 1, so
    ''' a long run then prints at most one line per such pass.
    ''' </summary>
    Dim infoCnt As Integer = 100
    ''' <summary>
    ''' True when both Code Pack assemblies sit next to the program; every taskbar call is guarded
    ''' by it.
    ''' </summary>
    Dim APICodePack As Boolean
    ''' <summary>
    ''' Per-worker xorshift state, four words per slot, advanced only by GetRnd on that worker's
    ''' thread.
    ''' </summary>
    Dim xx(max_TH), yy(max_TH), zz(max_TH), ww(max_TH) As UInteger
    ''' <summary>
    ''' Xorshift state shared by the UI thread through RndNextBytes. rz is stored as the seed on
    ''' close.
    ''' </summary>
    Dim rx, ry, rz, rw As UInteger


    ''' <summary>
    ''' Prepares buffers and generators before any run, fills the option lists, then restores saved
    ''' settings. rr must be created before InitRnd, which draws the w words from it.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As Integer
        rr = New Random
        Dim codePackPath As String

        InitRnd()
        ' The UI thread's random sector gets its first content here, so mode 4 without workers
        ' starts from random data.
        Call RndNextBytes(sdatrp, SIZE_SEC)
        For i = 0 To SIZE_SEC - 1
            sdat00(i) = 0
            sdatff(i) = 255
        Next

        For i = 0 To max_TH
            liveTH(i) = 0
            ' Marking every slot as used makes each worker fill its slot first; in mode 3 the
            ' writer waits until that happens.
            usedTH(i) = 1
            ReDim sdat(i)(SIZE_SEC - 1)
        Next

        targetDir = ""
        ' SSD Cache Thread Util.
        For i = -1 To max_TH
            ' Items are the integers 0 to ProcessorCount. One worker is the default on a
            ' multi-core machine, none on a single core.
            ComboBox3.Items.Add(i + 1)
        Next
        If max_TH > 0 Then
            ComboBox3.SelectedItem = 1
        Else
            ComboBox3.SelectedItem = 0
        End If

        ' Priority
        ComboBox4.Items.Add("H")
        ComboBox4.Items.Add("N+")
        ComboBox4.Items.Add("N")
        ComboBox4.Items.Add("N-")
        ComboBox4.Items.Add("L")
        ComboBox4.SelectedItem = "N"

        ' HDD buff size
        RadioButtonRN.Checked = True
        ComboBox5.Items.Add("1M")
        ComboBox5.Items.Add("10M")
        ComboBox5.Items.Add("100M")
        ComboBox5.SelectedItem = "10M"

        OverFill.Checked = True

        ' config
        If My.Settings.Classroom = "Crisis" Then
            ComboBox1.Text = My.Settings.Drive
            ' Setting SelectedItem fires the same handlers as a user choice, so buffSize and the
            ' priority follow the restored values.
            ComboBox3.SelectedItem = My.Settings.Thread
            ComboBox4.SelectedItem = My.Settings.Priority
            ComboBox5.SelectedItem = My.Settings.HddBuff
            CheckS3.Checked = My.Settings.S3Sleep
            OverFill.Checked = My.Settings.OverFill

            Select Case My.Settings.WrMode
                Case 1
                    RadioButton00.Checked = True
                Case 2
                    RadioButtonFF.Checked = True
                Case 3
                    RadioButtonRN.Checked = True
                Case 4
                    RadioButtonRP.Checked = True
            End Select
        Else
            MessageBox.Show("ご利用の前に Readme.txt をご一読ください。")
        End If

        ' Pointer size tells a 32-bit process from a 64-bit one for the title.
        If IntPtr.Size = 4 Then
            Me.Text = "HDD FILLER うめるちゃん v1.3.1 @32bit"
        ElseIf IntPtr.Size = 8 Then
            Me.Text = "HDD FILLER うめるちゃん v1.3.1 @64bit"
        End If

        'Check taskbar library
        codePackPath = My.Application.Info.DirectoryPath & "\Microsoft.WindowsAPICodePack"
        ' Both assemblies must exist. The asterisk added to the title shows that taskbar progress
        ' is active.
        If System.IO.File.Exists(codePackPath & ".dll") = True _
        AndAlso System.IO.File.Exists(codePackPath & ".Shell.dll") = True Then
            APICodePack = True
            Me.Text &= "*"
        Else
            APICodePack = False
        End If
    End Sub

    ' Taskbar control
    Private Sub Taskbar_SetProgressValue(v As Integer, max As Integer)
        ' Code Pack types appear only inside these two small helpers, and callers reach them only
        ' after checking APICodePack.
        TaskbarManager.Instance.SetProgressValue(v, max)
    End Sub

    Private Sub Taskbar_SetProgressState(s As ProgressBarState)
        TaskbarManager.Instance.SetProgressState(s)
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' While a run, or the sleep countdown after it, is in progress inside Start_Button_Click,
        ' closing is refused. A user close during a run requests a stop instead.
        If runState <> 0 OrElse Button1_Start.Enabled = False Then
            e.Cancel = True
        End If

        ' Only a user close turns a running fill into a stop request. The close itself stays
        ' cancelled, so the window has to be closed again after the run ends.
        If e.CloseReason = CloseReason.UserClosing Then
            If runState = 2 Then
                Button1_Start.Text = "Wait.."
                runState = 3
            End If
        End If
    End Sub

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' Zeroing threadNum makes any remaining worker leave its loop at its next check. The
        ' options are then stored, and the marker is set so the next load restores them.
        threadNum = 0

        'config
        My.Settings.Drive = ComboBox1.Text
        Select Case True
            Case RadioButton00.Checked
                My.Settings.WrMode = 1
            Case RadioButtonFF.Checked
                My.Settings.WrMode = 2
            Case RadioButtonRN.Checked
                My.Settings.WrMode = 3
            Case RadioButtonRP.Checked
                My.Settings.WrMode = 4
        End Select

        My.Settings.Thread = ComboBox3.SelectedItem
        My.Settings.Priority = ComboBox4.SelectedItem
        My.Settings.HddBuff = ComboBox5.SelectedItem

        My.Settings.S3Sleep = CheckS3.Checked
        My.Settings.OverFill = OverFill.Checked
        ' The next InitRnd reads this back as the starting z word, so random data differs between
        ' sessions.
        My.Settings.Seed = rz
        My.Settings.Classroom = "Crisis"

    End Sub

    ''' <summary>
    ''' Switches ComboBox1 between a pick-only drive list and an editable box that accepts a typed
    ''' or dropped folder. The label text doubles as the mode flag.
    ''' </summary>
    Private Sub Label1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.Click

        If Label1.Text = "ドライブ選択" Then
            ComboBox1.AllowDrop = True
            ComboBox1.DropDownStyle = ComboBoxStyle.DropDown
            Label1.Text = "にゃんぱすー"
        Else
            ComboBox1.AllowDrop = False
            ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
            Label1.Text = "ドライブ選択"
        End If

    End Sub


    ' ドラッグ・アンド・ドロップされた時のイベント
    Private Sub ComboBox1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ComboBox1.DragDrop
        ' ドロップしたファイル名を追加する
        targetDir = e.Data.GetData(DataFormats.FileDrop)(0)
        ' A drive root such as D:\ is three characters and already ends in a backslash. Longer
        ' folder paths get one added, so file names can be appended directly.
        If targetDir.Length > 3 Then targetDir &= "\"
        If System.IO.Directory.Exists(targetDir) = True Then
            ComboBox1.Text = targetDir
            DriveInfoDisp()
        Else
            MessageBox.Show("フォルダを指定してください")
        End If
    End Sub

    ' ファイルがドラッグされてきた時のイベント
    Private Sub ComboBox1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ComboBox1.DragEnter
        ' Only file drops are accepted; any other drag keeps the default no-drop effect.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub ComboBox1_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.DropDown
        SetDriveList()
    End Sub

    ''' <summary>
    ''' Lists only fixed drives other than the system drive, with a blank first entry that selects
    ''' the load test. Only the first letter of each path is compared with sysDrv.
    ''' </summary>
    Private Sub SetDriveList()
        'コンボボックスをクリアしてから、コンピュータ上にあるドライブをすべて追加する
        Dim vol As String()
        vol = IO.Directory.GetLogicalDrives()

        ' Falls back to C: when the environment variable is missing, so sysDrv(0) always has a
        ' character.
        If sysDrv = "" Then sysDrv = "C:"

        ComboBox1.Items.Clear()
        ComboBox1.Items.Add("")
        For Each f As String In vol
            Dim item As New System.IO.DriveInfo(f(0))
            If (item.DriveType = IO.DriveType.Fixed) AndAlso f(0) <> sysDrv(0) Then
                ComboBox1.Items.Add(f)
            End If
        Next
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' A new choice shows the drive details, and the progress bar and taskbar progress go back
        ' to zero.
        DriveInfoDisp()

        ProgressBar1.Value = 0
        If APICodePack = True Then Taskbar_SetProgressValue(0, 200)
    End Sub

    ''' <summary>
    ''' Format.Text is more than a display, because Start_Button_Click picks the writer from it. An
    ''' empty box routes to the load test, and any name other than NTFS or exFAT routes to the FAT
    ''' writer.
    ''' </summary>
    Private Sub DriveInfoDisp()

        If ComboBox1.Text = "" Then
            Format.Text = ""
            TextBox2.AppendText("-- Clear Select Drive --" & vbCrLf)
        Else
            ' Only the first character of the box is used, so a folder path resolves to its drive.
            Dim Dinfo As New System.IO.DriveInfo(ComboBox1.Text(0))
            Format.Text = Dinfo.DriveFormat
            TextBox2.AppendText(Dinfo.Name & " (" & Dinfo.VolumeLabel & ")" & vbCrLf)
            TextBox2.AppendText("　全容量： " & Dinfo.TotalSize.ToString("N0") & " Bytes" & vbCrLf)
            TextBox2.AppendText("　空容量： " & Dinfo.AvailableFreeSpace.ToString("N0") & " Bytes" & vbCrLf)
        End If
    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox3.SelectedIndexChanged
        ' While a fill is running, a higher count starts the missing workers at once. A lower
        ' count lets the surplus workers exit on their own.
        ThreadStart()
        ChangePriority()
        infoCnt = MAX_INFO
    End Sub

    Private Sub ThreadStart()
        Dim i As Integer

        ' Nothing happens unless a fill is running. A count changed while idle is picked up when
        ' the writers call this at the next start.
        If runState <> 2 Then Exit Sub

        ' SelectedItem holds an integer from 0 to ProcessorCount, which stays inside the
        ' per-thread arrays.
        threadNum = ComboBox3.SelectedItem

        For i = 0 To threadNum - 1
            If liveTH(i) = 0 Then
                ' Marked live at once, so that ChangePriority below reaches the new worker too.
                liveTH(i) = 1
                thread(i) = New System.Threading.Thread(AddressOf RandomThread)
                thread(i).Start()
                ' Priority is raised right after Start; the ChangePriority call below replaces it
                ' with the chosen level.
                thread(i).Priority = System.Threading.ThreadPriority.Highest
                ' The name is assigned after Start, and RandomThread spins until it is set and
                ' parses its slot index from it. The name must therefore stay the decimal index.
                thread(i).Name = i
            End If
        Next
        ChangePriority()

    End Sub

    Private Sub ComboBox4_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox4.SelectedIndexChanged
        ' Any option change re-enables MAX_INFO report lines, so its effect shows up in the log.
        ChangePriority()
        infoCnt = MAX_INFO
    End Sub

    ''' <summary>
    ''' Maps the priority letter to a ThreadPriority and applies it to every started worker.
    ''' </summary>
    Private Sub ChangePriority()
        Dim i As Integer
        Dim priority As System.Threading.ThreadPriority

        Select Case ComboBox4.SelectedItem
            Case "H"
                priority = System.Threading.ThreadPriority.Highest
            Case "N+"
                priority = System.Threading.ThreadPriority.AboveNormal
            Case "N"
                priority = System.Threading.ThreadPriority.Normal
            Case "N-"
                priority = System.Threading.ThreadPriority.BelowNormal
            Case "L"
                priority = System.Threading.ThreadPriority.Lowest
        End Select

        ' When the workers alone can occupy every processor, any level above BelowNormal is
        ' lowered so the UI thread keeps running. For example, 8 workers on 8 processors with H
        ' selected becomes N-. Setting the combo fires this method again, which then finds nothing
        ' more to change.
        If threadNum >= Environment.ProcessorCount AndAlso priority > System.Threading.ThreadPriority.BelowNormal Then
            priority = System.Threading.ThreadPriority.BelowNormal
            ComboBox4.SelectedItem = "N-"
        End If

        For i = 0 To threadNum - 1
            If liveTH(i) <> 0 Then thread(i).Priority = priority
        Next

    End Sub

    ' Check Change
    Private Sub CheckS3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckS3.CheckedChanged
        infoCnt = MAX_INFO
    End Sub

    Private Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton00.CheckedChanged, RadioButtonFF.CheckedChanged, RadioButtonRN.CheckedChanged, RadioButtonRP.CheckedChanged
        infoCnt = MAX_INFO
    End Sub

    Private Sub ComboBox5_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox5.SelectedIndexChanged

        ' Buffer sizes are 1,024,000, 10,240,000 or 102,400,000 bytes, all multiples of 250
        ' sectors.
        Select Case ComboBox5.SelectedItem
            Case "1M"
                buffSize = SIZE_1MB
            Case "10M"
                buffSize = SIZE_1MB * 10
            Case "100M"
                buffSize = SIZE_1MB * 100
        End Select

    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        If e.KeyCode = Keys.A AndAlso e.Control = True Then
            ' コントロール＋Ａが押された時にすべて選択する
            TextBox2.SelectAll()

            ' ビープ音を出さないようにする
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Drives a whole run on the UI thread: it validates the target, calls one writer and waits for
    ''' it to return. Meanwhile the writers' DoEvents calls let this same handler, the close handler
    ''' and option changes run in between. A second click during a run only sets runState to 3, and
    ''' the writer notices at its next check.
    ''' </summary>
    Private Sub Start_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1_Start.Click

        Dim startTime As DateTime
        Dim endTime As DateTime
        Dim res As Boolean

        '停止中の処理
        If runState = 0 Then
            Button1_Start.Text = "Wait"
            runState = 1
        ElseIf runState = 2 Then
            Button1_Start.Text = "Wait.."
            runState = 3
            Exit Sub
        ElseIf runState = 3 Then
            Button1_Start.Text = "Wait!!"
            Exit Sub
        ElseIf runState = 1 Then
            Exit Sub
        End If

        targetDir = ComboBox1.Text
        ' An empty or too-short entry means no folder, which is offered as a pure CPU and memory
        ' load test.
        If targetDir.Length < 3 Then
            ' 量販店の試用版PC対策
            Dim result As DialogResult = MessageBox.Show(
            "ドライブが選択されてません。続けますか？" & vbLf & "続けた場合、CPUとメモリの負荷テストになります。",
            "負荷テストの確認", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning,
            MessageBoxDefaultButton.Button2)
            If result = DialogResult.OK Then
                ' Random mode and an empty Format make the dispatch below choose HddNoWrite.
                RadioButtonRN.Checked = True
                Format.Text = ""
            Else
                Button1_Start.Text = "Start"
                runState = 0
                Exit Sub
            End If
        ElseIf System.IO.Directory.Exists(targetDir) = False Then
            MessageBox.Show("フォルダを指定してください")
            Button1_Start.Text = "Start"
            runState = 0
            Exit Sub
        End If

        ' The target and the buffer size must not change during a run, so their boxes stay locked
        ' until the writer returns.
        Button1_Start.Text = "Stop"
        ComboBox1.Enabled = False
        ComboBox5.Enabled = False

        runState = 2

        ' The bar runs from 0 to 200, so each step is half a percent of the free space seen at
        ' start.
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 200
        ProgressBar1.Value = 0

        If APICodePack = True Then Taskbar_SetProgressValue(0, 200)

        startTime = DateTime.Now
        TextBox1.Text = startTime.ToString
        finishFlag = 0
        infoCnt = MAX_INFO
        dtStart = DateTime.Now

        ' NTFS and exFAT get one growing file. Any other file system name, such as FAT32, goes to
        ' the writer that starts a new file for every pass.
        If Format.Text = "" Then
            res = HddNoWrite()
        ElseIf Format.Text = "NTFS" OrElse Format.Text = "exFAT" Then
            res = HddWrite()
        Else
            res = HddWrite_FAT()
        End If

        TextBox2.AppendText(vbCrLf)

        ' A failed write leaves the taskbar button in the error state.
        If res = False AndAlso APICodePack = True Then Taskbar_SetProgressState(ProgressBarState.Error)

        ' The button stays disabled through the whole sleep countdown below. Because runState is
        ' already 0 from here on, this is what keeps a click from starting a new run meanwhile.
        Button1_Start.Enabled = False

        endTime = DateTime.Now
        TextBox1.Text = startTime.ToString & " - " & endTime.ToString

        ComboBox1.Enabled = True
        ComboBox5.Enabled = True
        ' Returning to 0 lets every worker leave its loop, since RandomThread runs only while
        ' runState is nonzero.
        runState = 0

        'Sleep
        If CheckS3.Checked = True Then
            ' Sleep follows only a completed fill or a disk error, never a user stop.
            If finishFlag = 1 OrElse res = False Then
                Dim OrgMsg As String = TextBox1.Text

                TextBox2.AppendText(
                  vbCrLf & "180秒後にPCをスリープさせます。" & vbCrLf _
                & "スリープさせたくない場合はS3のチェックを外してください" & vbCrLf)

                ' Counts down from 180 to 0, 181 ticks in all. Messages are pumped each second so
                ' the checkbox can be cleared to abort.
                For i As Integer = 180 To 0 Step -1
                    TextBox1.Text = OrgMsg & " Sleep @" & i.ToString & "s"
                    TextBox2.AppendText(" " & i.ToString)
                    System.Threading.Thread.Sleep(1000)
                    System.Windows.Forms.Application.DoEvents()
                    If CheckS3.Checked = False Then
                        TextBox1.Text = OrgMsg
                        TextBox2.AppendText("..Abort!" & vbCrLf)
                        Exit For
                    End If
                Next

                TextBox2.AppendText(vbCrLf)

                If CheckS3.Checked = True Then
                    ' Suspends without forcing, and without disabling wake events.
                    Application.SetSuspendState(PowerState.Suspend, False, False)
                End If
            End If
        End If

        ' A user stop leaves res True and finishFlag 0, so the time range is shown with neither
        ' suffix.
        If res = False Then
            TextBox1.AppendText(" (DISK Error!)")
        ElseIf finishFlag = 1 Then
            TextBox1.AppendText(" Completed!")
        End If
        Button1_Start.Text = "Start"
        Button1_Start.Enabled = True
    End Sub

    ' (NTFS/exFAT) HDD write test
    Private Function HddWrite() As Boolean

        Dim i, cnt, j, k, l As Integer
        Dim passCnt As Integer = 0
        Dim fileName As String
        Dim dat As Byte()
        ReDim dat(SIZE_SEC - 1)
        Dim sw As New Stopwatch
        Dim speed As Double
        Dim total As Double = 0
        Dim usTotal As Long
        Dim avHDD As Long
        Dim notReadyCnt As UInteger
        Dim infoStr1, infoStr2 As String
        Dim progCnt As Integer = 0
        Dim s, perc, i2 As Integer
        Dim di As New System.IO.DriveInfo(targetDir(0))

        Dim res As Boolean = True

        TextBox2.AppendText("--" & vbCrLf)

        ' find number of free bytes on selected drive 
        usTotal = di.AvailableFreeSpace

        ' Workers are started here, because only by now is runState 2.
        ThreadStart()

        avHDD = di.AvailableFreeSpace
        ' With less than 512 bytes free, nothing more can be written, so the run counts as
        ' complete and goes straight to the small-file padding if it was asked for.
        If avHDD < 512 Then
            If OverFill.Checked = True Then MftClear()
            finishFlag = 1
            Return True
        End If

        ' One file receives every phase, named by the current time.
        fileName = GetFileName() & ".dat"

        Try
            'Cluster Size Check
            Using tmp As New System.IO.FileStream(fileName, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write, System.IO.FileShare.None, 512, IO.FileOptions.WriteThrough)
                tmp.Close()
                System.Windows.Forms.Application.DoEvents()
            End Using

            If APICodePack = True Then Taskbar_SetProgressState(ProgressBarState.Normal)
            ' Create file
            System.Threading.Thread.Sleep(1000)
            ' Opened once for the whole main phase in append mode with write-through, so each
            ' filled buffer goes to the disk instead of waiting in the cache.
            Using fs As New System.IO.FileStream(fileName,
                        IO.FileMode.Append, IO.FileAccess.Write,
                        IO.FileShare.Read, buffSize, System.IO.FileOptions.WriteThrough)

                Do While True
                    notReadyCnt = 0
                    Select Case True
                        Case RadioButton00.Checked
                            wrMode = 1
                        Case RadioButtonFF.Checked
                            wrMode = 2
                        Case RadioButtonRN.Checked
                            wrMode = 3
                        Case RadioButtonRP.Checked
                            wrMode = 4
                    End Select

                    ' Progress is the share of the starting free space now used, in 200 steps.
                    ' With 400 GB free at start and 300 GB now, (400 - 300) / 400 × 200 = 50. The
                    ' bar only moves forward.
                    avHDD = di.AvailableFreeSpace
                    perc = ((usTotal - avHDD) / usTotal * 200)
                    If perc > progCnt Then
                        ProgressBar1.Value = perc
                        If APICodePack = True Then Taskbar_SetProgressValue(perc, 200)

                        If infoCnt = 0 Then infoCnt = 1
                        progCnt = perc
                    End If

                    ' No free space error
                    If avHDD < SIZE_1GB + buffSize Then
                        ' The main phase stops while a whole pass still fits. With the 10M buffer,
                        ' it ends once free space drops below 1,034,240,000 bytes.
                        Exit Do
                    End If

                    ' The stopwatch times only the writes of this pass.
                    sw.Reset()
                    sw.Start()

                    ' One pass is 1000 blocks of 250 sectors, 1,024,000,000 bytes, with a DoEvents
                    ' after each block.
                    For k = 1 To 1000
                        If wrMode = 1 Then

                            For j = 1 To 250
                                dat = sdat00

                                ' Write to disk (outer)
                                fs.Write(dat, 0, dat.Length)

                            Next

                        ElseIf wrMode = 2 Then

                            For j = 1 To 250
                                dat = sdatff

                                ' Write to disk (outer)
                                fs.Write(dat, 0, dat.Length)

                            Next

                        ElseIf wrMode = 3 Then

                            For j = 1 To 250
                                ' Without workers the UI thread regenerates sdatrp for every
                                ' sector, so the measured speed then includes generation time.
                                If threadNum <> 0 Then
                                    GoTo NCNT
                                Else
                                    dat = sdatrp
                                    Call RndNextBytes(dat, SIZE_SEC)
                                    fs.Write(dat, 0, dat.Length)
                                    GoTo NEXT_J
                                End If
NCNT:
                                cnt = 1
w1:
                                ' Waits for any slot a worker has refilled. notReadyCnt counts at
                                ' most one miss per sector, because cnt is cleared after the
                                ' first failed scan.
                                For i = 0 To threadNum - 1
                                    If usedTH(i) = 0 Then
                                        dat = sdat(i)
                                        fs.Write(dat, 0, dat.Length)
                                        usedTH(i) = 1
                                        GoTo NEXT_J
                                    End If
                                Next
                                If cnt <> 0 Then notReadyCnt += 1
                                cnt = 0
                                System.Threading.Thread.Sleep(0)
                                GoTo w1
NEXT_J:
                            Next

                        ElseIf wrMode = 4 Then

                            cnt = 0
                            For j = 1 To 250
                                ' Repeat mode never waits. It cycles through the slots and writes
                                ' whatever each holds, and counts in notReadyCnt every sector whose
                                ' buffer was not refilled yet and so repeats older data.
                                If threadNum <> 0 Then
                                    If cnt >= threadNum Then cnt = 0
                                    If usedTH(cnt) Then notReadyCnt += 1
                                    dat = sdat(cnt)
                                    fs.Write(dat, 0, dat.Length)
                                    usedTH(cnt) = 1
                                    cnt += 1
                                Else
                                    dat = sdatrp
                                    ' An even offset from 0 to 4094, so the two bytes written
                                    ' there always stay inside the 4096-byte sector. Each sector
                                    ' therefore differs from the previous one in at most those two
                                    ' bytes.
                                    cnt = rr.Next(2048) * 2
                                    l = rr.Next(65536)
                                    dat(cnt) = l And 255
                                    l >>= 8
                                    dat(cnt + 1) = l
                                    fs.Write(dat, 0, dat.Length)
                                End If
                            Next
                        End If
                        ' Lets clicks, option changes and repaints through once per block.
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    ' Counts finished passes. The speed below is in MB of 1,048,576 bytes per
                    ' second: a pass of 10,000 ms gives 1,024,000,000 / 1,048,576 / 10 ≈ 97.7.
                    passCnt += 1

                    ' Calculation of writing speed
                    speed = SIZE_1GB / 1024 / 1024 / (sw.ElapsedMilliseconds / 1000)

                    avHDD = di.AvailableFreeSpace

                    ' A report line shows the pass number and speed, and the first and last four
                    ' bytes of the last sector written, in hex. It also shows the not-ready count,
                    ' the remaining free space in units of SIZE_1GB, and each worker's refills.
                    If infoCnt <> 0 Then
                        infoStr1 = "*" & passCnt & " " & speed.ToString("0.0") & "MB/s "

                        infoStr1 &= System.BitConverter.ToString(dat, 0, 4) & " " &
                                   System.BitConverter.ToString(dat, SIZE_SEC - 4, 4) &
                            "  NotReady = " & notReadyCnt & vbCrLf
                        infoStr2 = "  残り " & avHDD \ SIZE_1GB & "GB TH"
                        For i2 = 0 To max_TH
                            infoStr2 &= " " & (i2 + 1) & ":" & rndSetCnt(i2)
                        Next
                        infoStr2 &= vbCrLf
                        TextBox2.AppendText(infoStr1 & infoStr2)
                        infoCnt -= 1
                    End If

                    ' Refill counts are per pass, so they are cleared whether or not a line was
                    ' printed.
                    For i2 = 0 To max_TH : rndSetCnt(i2) = 0 : Next

                    ' Update display every 5 iterations
                    total += speed
                    ' Every fifth pass, the average speed of the last five gives the estimated end
                    ' time. With 500 units of SIZE_1GB free and an average of 100 MB/s, 500 × 1.3
                    ' / 0.1 = 6500 seconds are added to the current time.
                    If passCnt Mod 5 = 0 Then
                        total /= 5
                        dtEnd = DateTime.Now.AddSeconds(di.AvailableFreeSpace * 1.3 / SIZE_1GB / (total / 1000))
                        TextBox1.Text = dtStart.ToString & " - " & dtEnd.ToString & " @" & total.ToString("0.0") & "MB/s"
                        total = 0
                    End If

                    ' A stop request is seen only here, so the current pass always finishes first.
                    If runState = 3 Then
                        res = True
                        GoTo Finish
                    End If
                    ' Sleep Protection
                    SetThreadExecutionState(EXECUTION_STATE.ES_SYSTEM_REQUIRED)

                Loop
                fs.Close()
                System.Windows.Forms.Application.DoEvents()
            End Using

            ' The second phase writes 1,024,000 bytes per step through a buffer of the same size,
            ' until less than 2 × SIZE_1MB is free.
            TextBox1.Text = "Last 1GB Writing..."
            System.Threading.Thread.Sleep(1000)
            Using fs As New System.IO.FileStream(fileName,
                        IO.FileMode.Append, IO.FileAccess.Write,
                        IO.FileShare.Read, SIZE_1MB, System.IO.FileOptions.WriteThrough)
                s = 0
                Do
                    Select Case True
                        Case RadioButton00.Checked
                            wrMode = 1
                        Case RadioButtonFF.Checked
                            wrMode = 2
                        Case RadioButtonRN.Checked
                            wrMode = 3
                        Case RadioButtonRP.Checked
                            wrMode = 4
                    End Select

                    avHDD = di.AvailableFreeSpace
                    perc = ((usTotal - avHDD) / usTotal * 200)
                    If perc > progCnt Then
                        ProgressBar1.Value = perc
                        If APICodePack = True Then Taskbar_SetProgressValue(perc, 200)
                        progCnt = perc
                    End If

                    ' Jumping to NEXTA is how this phase ends on low space; leaving the loop
                    ' through its Until test means a stop, which returns at once.
                    If avHDD < SIZE_1MB * 2 Then GoTo NEXTA
                    If wrMode = 1 Then

                        For j = 1 To 250
                            dat = sdat00

                            ' Write to disk (outer)
                            fs.Write(dat, 0, dat.Length)

                        Next

                    ElseIf wrMode = 2 Then

                        For j = 1 To 250
                            dat = sdatff

                            ' Write to disk (outer)
                            fs.Write(dat, 0, dat.Length)

                        Next
                    ElseIf wrMode = 3 Then

                        For j = 1 To 250
                            If threadNum <> 0 Then
w2:
                                ' Same hand-over wait as in the main phase, but misses are not
                                ' counted.
                                For i = 0 To threadNum - 1
                                    If usedTH(i) = 0 Then
                                        dat = sdat(i)
                                        fs.Write(dat, 0, dat.Length)
                                        usedTH(i) = 1
                                        GoTo NEXT_J2
                                    End If
                                Next
                                System.Threading.Thread.Sleep(0)
                                GoTo w2
                            Else
                                dat = sdatrp
                                Call RndNextBytes(dat, SIZE_SEC)
                                fs.Write(dat, 0, dat.Length)
                            End If
NEXT_J2:
                        Next

                    ElseIf wrMode = 4 Then

                        cnt = 0
                        For j = 1 To 250
                            If threadNum <> 0 Then
                                If cnt >= threadNum Then cnt = 0
                                dat = sdat(cnt)
                                fs.Write(dat, 0, dat.Length)
                                usedTH(cnt) = 1
                                cnt += 1
                            Else
                                dat = sdatrp
                                cnt = rr.Next(2048) * 2
                                l = rr.Next(65536)
                                dat(cnt) = l And 255
                                l >>= 8
                                dat(cnt + 1) = l
                                fs.Write(dat, 0, dat.Length)
                            End If
                        Next
                    End If

                    s += 1
                    ' A dot every 25 steps marks about 25.6 MB written.
                    If s Mod 25 = 0 Then TextBox2.AppendText(".")

                    System.Windows.Forms.Application.DoEvents()
                Loop Until runState = 3

                res = True
                GoTo Finish
NEXTA:
                fs.Close()
                System.Windows.Forms.Application.DoEvents()
            End Using

            ' The third phase writes single sectors until less than 4096 bytes remain. Modes 3 and
            ' 4 both use sdatrp here, refreshed before each write.
            TextBox1.Text = "Last 1MB Writing..."

            Select Case True
                Case RadioButton00.Checked
                    wrMode = 1
                Case RadioButtonFF.Checked
                    wrMode = 2
                Case RadioButtonRN.Checked
                    wrMode = 3
                Case RadioButtonRP.Checked
                    wrMode = 4
            End Select

            If di.AvailableFreeSpace >= SIZE_SEC Then
                System.Threading.Thread.Sleep(1000)
                Using fs4 As New System.IO.FileStream(fileName,
                        IO.FileMode.Append, IO.FileAccess.Write,
                        IO.FileShare.Read, SIZE_SEC, System.IO.FileOptions.WriteThrough)

                    ' The sector count is taken from free space once, when the loop starts. A stop
                    ' is checked after every sector.
                    For k = 1 To di.AvailableFreeSpace \ SIZE_SEC
                        If wrMode = 1 Then
                            dat = sdat00
                        ElseIf wrMode = 2 Then
                            dat = sdatff
                        Else
                            dat = sdatrp
                            Call RndNextBytes(dat, SIZE_SEC)
                        End If

                        ' Write to disk (outer)
                        fs4.Write(dat, 0, SIZE_SEC)

                        System.Windows.Forms.Application.DoEvents()
                        If runState = 3 Then
                            res = True
                            GoTo Finish
                        End If
                    Next

                    fs4.Close()
                    System.Windows.Forms.Application.DoEvents()
                End Using
            End If

            ' The last phase writes 512-byte pieces through a buffer of the same size. Only the
            ' first 512 bytes of sdatrp are refreshed and written, and this phase does not check
            ' for a stop.
            If di.AvailableFreeSpace >= 512 Then
                ' Reduced to 512bytes
                System.Threading.Thread.Sleep(1000)
                Using fs4 As New System.IO.FileStream(fileName,
                        IO.FileMode.Append, IO.FileAccess.Write,
                        IO.FileShare.Read, 512, System.IO.FileOptions.WriteThrough)

                    For k = 1 To di.AvailableFreeSpace / 512
                        If wrMode = 1 Then
                            dat = sdat00
                        ElseIf wrMode = 2 Then
                            dat = sdatff
                        Else
                            dat = sdatrp
                            Call RndNextBytes(dat, 512)
                        End If

                        ' Write to disk (outer)
                        fs4.Write(dat, 0, 512)

                        System.Windows.Forms.Application.DoEvents()
                    Next

                    fs4.Close()
                    System.Windows.Forms.Application.DoEvents()
                End Using
            End If
        Catch ex As System.IO.IOException
            ' A disk error, including a full disk, is logged with the time and becomes a False
            ' result, which the caller shows as a disk error.
            TextBox2.AppendText(vbCrLf & DateTime.Now.ToString & vbCrLf & ex.Message)
            res = False
            GoTo Finish
        Catch ex As Exception
            ' Any other exception is logged and passed on to the caller.
            TextBox2.AppendText(vbCrLf & DateTime.Now.ToString & vbCrLf & ex.Message)
            Throw
        End Try

        TextBox2.AppendText(" finish!" & vbCrLf)
        ' Only a fill that gets this far counts as complete.
        finishFlag = 1
        ProgressBar1.Value = 200
        If APICodePack Then Taskbar_SetProgressValue(200, 200)
        If OverFill.Checked = True Then MftClear()
Finish:
        Return res
    End Function


    ' (FAT) HDD write test
    Private Function HddWrite_FAT() As Boolean

        Dim i, cnt, j, k, l As Integer
        Dim passCnt As Integer = 0
        Dim fileName As String
        Dim dat As Byte()
        ReDim dat(SIZE_SEC - 1)
        Dim sw As New Stopwatch
        Dim speed As Double
        Dim total As Double = 0
        Dim usTotal As Long
        Dim avHDD As Long
        Dim notReadyCnt As UInteger
        Dim infoStr1, infoStr2 As String
        Dim progCnt As Integer = 0
        Dim s, perc, i2 As Integer
        Dim di As New System.IO.DriveInfo(targetDir(0))

        Dim res As Boolean = True

        TextBox2.AppendText("--" & vbCrLf)

        ' *** for FAT32
        ' find number of free bytes on selected drive 
        usTotal = di.AvailableFreeSpace

        ThreadStart()

        avHDD = di.AvailableFreeSpace
        If avHDD < 512 Then
            If OverFill.Checked = True Then MftClear()
            finishFlag = 1
            Return True
        End If

        fileName = GetFileName() & ".dat"

        Try
            'Cluster Size Check
            Using tmp As New System.IO.FileStream(fileName, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write, System.IO.FileShare.None, 512, IO.FileOptions.WriteThrough)
                tmp.Close()
                System.Windows.Forms.Application.DoEvents()
            End Using

            If APICodePack = True Then Taskbar_SetProgressState(ProgressBarState.Normal)
            ' Create file
            Do
                ' Append creates each new file on first use. The first pass reuses the empty file
                ' made by the CreateNew check.
                Using fs As New System.IO.FileStream(fileName,
                        IO.FileMode.Append, IO.FileAccess.Write,
                        IO.FileShare.Read, buffSize, System.IO.FileOptions.WriteThrough)


                    notReadyCnt = 0
                    Select Case True
                        Case RadioButton00.Checked
                            wrMode = 1
                        Case RadioButtonFF.Checked
                            wrMode = 2
                        Case RadioButtonRN.Checked
                            wrMode = 3
                        Case RadioButtonRP.Checked
                            wrMode = 4
                    End Select

                    avHDD = di.AvailableFreeSpace
                    perc = ((usTotal - avHDD) / usTotal * 200)
                    If perc > progCnt Then
                        ProgressBar1.Value = perc
                        If APICodePack = True Then Taskbar_SetProgressValue(perc, 200)

                        If infoCnt = 0 Then infoCnt = 1
                        progCnt = perc
                    End If

                    ' No free space error
                    If avHDD < SIZE_1GB + buffSize Then
                        ' Leaving the Do here also leaves the Using block, so the stream is
                        ' disposed before the next phase opens the same file.
                        Exit Do
                    End If

                    sw.Reset()
                    sw.Start()

                    For k = 1 To 1000
                        If wrMode = 1 Then

                            For j = 1 To 250
                                dat = sdat00

                                ' Write to disk (outer)
                                fs.Write(dat, 0, dat.Length)

                            Next

                        ElseIf wrMode = 2 Then

                            For j = 1 To 250
                                dat = sdatff

                                ' Write to disk (outer)
                                fs.Write(dat, 0, dat.Length)

                            Next

                        ElseIf wrMode = 3 Then

                            For j = 1 To 250
                                If threadNum <> 0 Then
                                    GoTo NCNT
                                Else
                                    dat = sdatrp
                                    Call RndNextBytes(dat, SIZE_SEC)
                                    fs.Write(dat, 0, dat.Length)
                                    GoTo NEXT_J
                                End If
NCNT:
                                cnt = 1
w1:
                                For i = 0 To threadNum - 1
                                    If usedTH(i) = 0 Then
                                        dat = sdat(i)
                                        fs.Write(dat, 0, dat.Length)
                                        usedTH(i) = 1
                                        GoTo NEXT_J
                                    End If
                                Next
                                If cnt <> 0 Then notReadyCnt += 1
                                cnt = 0
                                System.Threading.Thread.Sleep(0)
                                GoTo w1
NEXT_J:
                            Next

                        ElseIf wrMode = 4 Then

                            cnt = 0
                            For j = 1 To 250
                                If threadNum <> 0 Then
                                    If cnt >= threadNum Then cnt = 0
                                    If usedTH(cnt) Then notReadyCnt += 1
                                    dat = sdat(cnt)
                                    fs.Write(dat, 0, dat.Length)
                                    usedTH(cnt) = 1
                                    cnt += 1
                                Else
                                    dat = sdatrp
                                    cnt = rr.Next(2048) * 2
                                    l = rr.Next(65536)
                                    dat(cnt) = l
                                    l >>= 8
                                    dat(cnt + 1) = l
                                    fs.Write(dat, 0, dat.Length)
                                End If
                            Next
                        End If
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    passCnt += 1

                    ' Calculation of writing speed
                    speed = SIZE_1GB / 1024 / 1024 / (sw.ElapsedMilliseconds / 1000)

                    avHDD = di.AvailableFreeSpace

                    If infoCnt <> 0 Then
                        infoStr1 = "*" & passCnt & " " & speed.ToString("0.0") & "MB/s "

                        infoStr1 &= System.BitConverter.ToString(dat, 0, 4) & " " &
                                   System.BitConverter.ToString(dat, SIZE_SEC - 4, 4) &
                            "  NotReady = " & notReadyCnt & vbCrLf
                        infoStr2 = "  残り " & avHDD \ SIZE_1GB & "GB TH"
                        For i2 = 0 To max_TH
                            infoStr2 &= " " & (i2 + 1) & ":" & rndSetCnt(i2)
                        Next
                        infoStr2 &= vbCrLf
                        TextBox2.AppendText(infoStr1 & infoStr2)
                        infoCnt -= 1
                    End If

                    For i2 = 0 To max_TH : rndSetCnt(i2) = 0 : Next

                    ' Update display every 5 iterations
                    total += speed
                    If passCnt Mod 5 = 0 Then
                        total /= 5
                        dtEnd = DateTime.Now.AddSeconds(di.AvailableFreeSpace * 1.3 / SIZE_1GB / (total / 1000))
                        TextBox1.Text = dtStart.ToString & " - " & dtEnd.ToString & " @" & total.ToString("0.0") & "MB/s"
                        total = 0
                    End If

                    ' As in HddWrite, a stop is noticed only after the current pass has finished.
                    If runState = 3 Then
                        res = True
                        GoTo Finish
                    End If
                    ' Sleep Protection
                    SetThreadExecutionState(EXECUTION_STATE.ES_SYSTEM_REQUIRED)
                    fs.Close()
                    System.Windows.Forms.Application.DoEvents()
                    ' The next pass gets a name built from the current time. A name that repeats
                    ' within the same second is opened in append mode, so that file simply
                    ' continues.
                    fileName = GetFileName() & ".dat"
                End Using
            Loop

            ' The remaining phases repeat HddWrite's, with no one-second pauses before the streams
            ' are opened.
            TextBox1.Text = "Last 1GB Writing..."
            Using fs As New System.IO.FileStream(fileName,
                        IO.FileMode.Append, IO.FileAccess.Write,
                        IO.FileShare.Read, SIZE_1MB, System.IO.FileOptions.WriteThrough)
                s = 0
                Do
                    Select Case True
                        Case RadioButton00.Checked
                            wrMode = 1
                        Case RadioButtonFF.Checked
                            wrMode = 2
                        Case RadioButtonRN.Checked
                            wrMode = 3
                        Case RadioButtonRP.Checked
                            wrMode = 4
                    End Select

                    avHDD = di.AvailableFreeSpace
                    perc = ((usTotal - avHDD) / usTotal * 200)
                    If perc > progCnt Then
                        ProgressBar1.Value = perc
                        If APICodePack = True Then Taskbar_SetProgressValue(perc, 200)
                        progCnt = perc
                    End If

                    If avHDD < SIZE_1MB * 2 Then GoTo NEXTA
                    If wrMode = 1 Then

                        For j = 1 To 250
                            dat = sdat00

                            ' Write to disk (outer)
                            fs.Write(dat, 0, dat.Length)

                        Next

                    ElseIf wrMode = 2 Then

                        For j = 1 To 250
                            dat = sdatff

                            ' Write to disk (outer)
                            fs.Write(dat, 0, dat.Length)

                        Next
                    ElseIf wrMode = 3 Then

                        For j = 1 To 250
                            If threadNum <> 0 Then
w2:
                                For i = 0 To threadNum - 1
                                    If usedTH(i) = 0 Then
                                        dat = sdat(i)
                                        fs.Write(dat, 0, dat.Length)
                                        usedTH(i) = 1
                                        GoTo NEXT_J2
                                    End If
                                Next
                                System.Threading.Thread.Sleep(0)
                                GoTo w2
                            Else
                                dat = sdatrp
                                Call RndNextBytes(dat, SIZE_SEC)
                                fs.Write(dat, 0, dat.Length)
                            End If
NEXT_J2:
                        Next

                    ElseIf wrMode = 4 Then

                        cnt = 0
                        For j = 1 To 250
                            If threadNum <> 0 Then
                                If cnt >= threadNum Then cnt = 0
                                dat = sdat(cnt)
                                fs.Write(dat, 0, dat.Length)
                                usedTH(cnt) = 1
                                cnt += 1
                            Else
                                dat = sdatrp
                                cnt = rr.Next(2048) * 2
                                l = rr.Next(65536)
                                dat(cnt) = l And 255
                                l >>= 8
                                dat(cnt + 1) = l
                                fs.Write(dat, 0, dat.Length)
                            End If
                        Next
                    End If

                    s += 1
                    If s Mod 25 = 0 Then TextBox2.AppendText(".")

                    System.Windows.Forms.Application.DoEvents()
                Loop Until runState = 3

                res = True
                GoTo Finish
NEXTA:
                fs.Close()
                System.Windows.Forms.Application.DoEvents()
            End Using
            TextBox1.Text = "Last 1MB Writing..."

            Select Case True
                Case RadioButton00.Checked
                    wrMode = 1
                Case RadioButtonFF.Checked
                    wrMode = 2
                Case RadioButtonRN.Checked
                    wrMode = 3
                Case RadioButtonRP.Checked
                    wrMode = 4
            End Select

            ' A sector-by-sector phase that checks for a stop after each write.
            If di.AvailableFreeSpace >= SIZE_SEC Then
                Using fs4 As New System.IO.FileStream(fileName,
                        IO.FileMode.Append, IO.FileAccess.Write,
                        IO.FileShare.Read, SIZE_SEC, System.IO.FileOptions.WriteThrough)

                    For k = 1 To di.AvailableFreeSpace \ SIZE_SEC
                        If wrMode = 1 Then
                            dat = sdat00
                        ElseIf wrMode = 2 Then
                            dat = sdatff
                        Else
                            dat = sdatrp
                            Call RndNextBytes(dat, SIZE_SEC)
                        End If

                        ' Write to disk (outer)
                        fs4.Write(dat, 0, SIZE_SEC)

                        System.Windows.Forms.Application.DoEvents()
                        If runState = 3 Then
                            res = True
                            GoTo Finish
                        End If
                    Next

                    fs4.Close()
                    System.Windows.Forms.Application.DoEvents()
                End Using
            End If

            ' A 512-byte phase with no stop check, as in HddWrite.
            If di.AvailableFreeSpace >= 512 Then
                ' Reduced to 512bytes
                Using fs4 As New System.IO.FileStream(fileName,
                        IO.FileMode.Append, IO.FileAccess.Write,
                        IO.FileShare.Read, 512, System.IO.FileOptions.WriteThrough)

                    For k = 1 To di.AvailableFreeSpace / 512
                        If wrMode = 1 Then
                            dat = sdat00
                        ElseIf wrMode = 2 Then
                            dat = sdatff
                        Else
                            dat = sdatrp
                            Call RndNextBytes(dat, 512)
                        End If

                        ' Write to disk (outer)
                        fs4.Write(dat, 0, 512)

                        System.Windows.Forms.Application.DoEvents()
                    Next

                    fs4.Close()
                    System.Windows.Forms.Application.DoEvents()
                End Using
            End If
        Catch ex As System.IO.IOException
            TextBox2.AppendText(vbCrLf & DateTime.Now.ToString & vbCrLf & ex.Message)
            res = False
            GoTo Finish
        Catch ex As Exception
            TextBox2.AppendText(vbCrLf & DateTime.Now.ToString & vbCrLf & ex.Message)
            Throw
        End Try

        TextBox2.AppendText(" finish!" & vbCrLf)
        finishFlag = 1
        ProgressBar1.Value = 200
        If APICodePack Then Taskbar_SetProgressValue(200, 200)
        If OverFill.Checked = True Then MftClear()
Finish:
        Return res
    End Function

    'Padding MFT area
    Private Sub MftClear()
        Dim i As Integer
        Dim j As UInt64 = 0
        Dim dat(768) As Byte
        Dim len As Integer
        Dim padPath As String = targetDir

        If Format.Text <> "NTFS" Then
            TextBox2.AppendText("残容量0のため終了します！" & vbCrLf)
            Exit Sub
        End If

        ' The mode buttons are locked because the pad content is chosen once below and only
        ' refreshed in the random modes.
        RadioButton00.Enabled = False
        RadioButtonFF.Enabled = False
        RadioButtonRN.Enabled = False
        RadioButtonRP.Enabled = False

        TextBox2.AppendText("残容量0ですが可能な限りHDDを埋めます。" & vbCrLf & vbCrLf)
        If APICodePack Then Taskbar_SetProgressState(ProgressBarState.Paused)

        ' dat has 769 elements, but only the first 768 are ever written.
        If RadioButton00.Checked Then
            For i = 0 To 767
                dat(i) = 0
            Next
        ElseIf RadioButtonFF.Checked Then
            For i = 0 To 767
                dat(i) = 255
            Next
        End If

        TextBox1.Text = "MFT Padding..."

        Do
            j += 1
            ' Skips counter values whose file already exists, so earlier pads are never appended
            ' to.
            Do While System.IO.File.Exists(padPath & j.ToString)
                j += 1
            Loop

            ' Random modes get new content for every file.
            If RadioButtonRN.Checked OrElse RadioButtonRP.Checked Then RndNextBytes(dat, 768)

            len = 768
            ' Tries 768, 760, and so on down to 512 bytes, 33 sizes in all. After 512 fails, len
            ' becomes 504, below SIZE_SEC \ 8 = 512, and the retries end.
            Do
                Try
                    Using fs3 As New System.IO.FileStream(padPath & j.ToString, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.Read, 512, System.IO.FileOptions.WriteThrough)
                        System.Windows.Forms.Application.DoEvents()
                        fs3.Write(dat, 0, len)
                        TextBox2.AppendText("成功した！ ")
                        fs3.Close()
                        System.Windows.Forms.Application.DoEvents()
                        Exit Do
                    End Using
                Catch ex As System.IO.IOException
                    TextBox2.AppendText("失敗した。")
                    len -= 8
                    If len < SIZE_SEC \ 8 Then Exit Do
                Catch ex As Exception
                    TextBox2.AppendText(vbCrLf & "予期せぬエラーが発生しました" & vbCrLf & ex.Message & vbCrLf)
                    Throw
                End Try
            Loop
            ' Padding ends when every size failed and not even an empty file was left behind. If a
            ' file was created but stayed empty, the next counter is tried; otherwise padding
            ' continues until a stop.
            If len < SIZE_SEC \ 8 AndAlso Not System.IO.File.Exists(padPath & j.ToString) Then GoTo ENDMCA
        Loop While runState <> 3

        ' Reached only through a stop request.
        TextBox2.AppendText(" Canceled.")
ENDMCA:

        RadioButton00.Enabled = True
        RadioButtonFF.Enabled = True
        RadioButtonRN.Enabled = True
        RadioButtonRP.Enabled = True

    End Sub


    '(NO_FMT)
    Private Function HddNoWrite() As Boolean
        Dim i As Integer
        Dim speed As Double
        Dim usTotal As Long = 0
        Dim cnt, k, j, l As Integer
        Dim notReadyCnt As Long
        Dim infoStr1, infoStr2 As String
        Dim dat As Byte()
        ReDim dat(SIZE_SEC - 1)
        Dim sw As New Stopwatch

        TextBox2.AppendText("-- Overheating Operation! --" & vbCrLf)

        ThreadStart()

        ' Forcing mode 3 keeps the workers generating instead of idling in their 500 ms sleeps.
        wrMode = 3

Restart:
        notReadyCnt = 0
        sw.Reset()
        sw.Start()
        ' A round is 100 × 1000 × 250 sectors, and the stop request is checked after every 1000 ×
        ' 250 sectors.
        For k = 1 To 100
            For j = 1 To 1000
                For l = 1 To 250
                    If threadNum <> 0 Then
                        GoTo NCNT
                    Else
                        dat = sdatrp
                        Call RndNextBytes(dat, SIZE_SEC)
                        GoTo NEXT_J
                    End If
NCNT:
                    cnt = 1
w1:
                    For i = 0 To threadNum - 1
                        If usedTH(i) = 0 Then
                            dat = sdat(i)
                            usedTH(i) = 1
                            GoTo NEXT_J
                        End If
                    Next
                    If cnt <> 0 Then notReadyCnt += 1
                    cnt = 0
                    System.Threading.Thread.Sleep(0)
                    GoTo w1
NEXT_J:
                Next
                System.Windows.Forms.Application.DoEvents()
            Next

            If runState = 3 Then
                HddNoWrite = True
                GoTo Finish
            End If
        Next

        ' Counts the generated amount in units of SIZE_1GB, 100 per round, for the report.
        usTotal += 100

        ' Calculation of writing speed
        speed = SIZE_1GB / 1024 / 1024 / (sw.ElapsedMilliseconds / 1000) * 100

        ' The speed is scaled by 100 because the stopwatch covered the whole round. A 50,000 ms
        ' round gives 976.5625 / 50 × 100 ≈ 1953.1 MB/s.
        infoStr1 = "*" & usTotal & "GB " & speed.ToString("0.0") & "MB/s "

        infoStr1 &= System.BitConverter.ToString(dat, 0, 4) & " " & System.BitConverter.ToString(dat, SIZE_SEC - 4, 4) & "  NotReady = " & notReadyCnt & vbCrLf
        infoStr2 = "  TH"
        For i = 0 To max_TH
            infoStr2 &= " " & (i + 1) & ":" & rndSetCnt(i)
        Next

        infoStr2 &= vbCrLf
        TextBox2.AppendText(infoStr1 & infoStr2)

        TextBox1.Text = dtStart.ToString & " - " & speed.ToString("0.0") & "MB/s "

        For i = 0 To max_TH : rndSetCnt(i) = 0 : Next

        ' Sleep Protection
        SetThreadExecutionState(EXECUTION_STATE.ES_SYSTEM_REQUIRED)

        System.Windows.Forms.Application.DoEvents()

        ' Loops without end; the only way out is the stop check inside the round.
        GoTo Restart
Finish:
    End Function

    ''' <summary>
    ''' Builds a file name from the current time in the current culture's format, with '/' and ':'
    ''' removed. For a format with an eight-digit date, a one-digit hour leaves 14 characters and
    ''' the space becomes '_0' to pad the hour; a two-digit hour leaves 15 and the space becomes
    ''' '_'. The name sits in targetDir behind a fixed two-character prefix.
    ''' </summary>
    Private Function GetFileName() As String
        Dim inputName As String
        inputName = DateTime.Now.ToString : inputName = inputName.Replace("/", "") : inputName = inputName.Replace(":", "")
        If inputName.Length = 14 Then
            inputName = inputName.Replace(" ", "_0")
        Else
            inputName = inputName.Replace(" ", "_")
        End If

        Return targetDir + "©©" + inputName
    End Function


    'RandomThread
    Private Sub RandomThread()

        Dim i As Integer

        ' VB string comparison treats Nothing as equal to an empty string, so this also waits
        ' while Name is still unset.
        Do While System.Threading.Thread.CurrentThread.Name = ""
            System.Threading.Thread.Sleep(1)
        Loop

        i = Integer.Parse(System.Threading.Thread.CurrentThread.Name)
        liveTH(i) = 1

        ' runState converts to Boolean here, so any nonzero state, including 1 and 3, keeps the
        ' worker alive.
        Do While runState
            If i >= threadNum Then Exit Do
            ' In modes 1 and 2 nothing reads the slots, so the worker checks only every 500 ms.
            If wrMode < 3 Then
                System.Threading.Thread.Sleep(500)
            End If

            If usedTH(i) = 1 Then
                GetRnd(i)
                usedTH(i) = 0
                rndSetCnt(i) += 1
            Else
                ' Yields while waiting for the writer to take the slot.
                System.Threading.Thread.Sleep(0)
            End If
        Loop
        liveTH(i) = 0
    End Sub


    '*** Xorshift ***
    Private Sub InitRnd()
        rx = 123456789
        ry = 362436069
        rz = My.Settings.Seed
        ' A saved seed of zero is replaced by a fixed nonzero constant.
        If rz = 0 Then rz = &H1F123BB5
        rw = rr.Next()
        For i As Integer = 0 To max_TH
            xx(i) = rx
            yy(i) = ry
            zz(i) = rz
            ww(i) = rr.Next()
        Next

    End Sub

    ''' <summary>
    ''' Fills worker th's slot with 1024 xorshift steps of four bytes each. y, z and w are kept in
    ''' locals during the loop and written back at the end, while x is updated in the array
    ''' directly. Only that worker's thread runs this for slot th, so its state is never touched by
    ''' another thread.
    ''' </summary>
    Private Sub GetRnd(ByVal th As Integer)
        Dim i As Integer
        Dim u As UInteger
        Dim x As UInteger
        Dim dat As Byte() = sdat(th)
        Dim ry As UInteger = yy(th)
        Dim rz As UInteger = zz(th)
        Dim rw As UInteger = ww(th)

        For i = 0 To SIZE_SEC - 1 Step 4
            x = xx(th) Xor (xx(th) << 11)
            xx(th) = ry
            ry = rz
            rz = rw
            ' The new w mixes the old w with the shifted old x, while the other three words move
            ' down one place.
            rw = rw Xor (rw >> 19) Xor x Xor (x >> 8)
            u = rw
            dat(i) = u And 255
            u >>= 8
            dat(i + 1) = u
            u >>= 8
            dat(i + 2) = u
            u >>= 8
            dat(i + 3) = u
        Next
        yy(th) = ry
        zz(th) = rz
        ww(th) = rw
    End Sub

    ''' <summary>
    ''' Runs the same xorshift step on the shared rx to rw state and is called only from the UI
    ''' thread. size must be a multiple of 4 no larger than the array, since each step writes four
    ''' bytes; callers pass 4096, 768 and 512.
    ''' </summary>
    Private Sub RndNextBytes(ByRef sec As Byte(), ByVal size As Integer)
        Dim i As Integer
        Dim x, u As UInteger
        For i = 0 To size - 1 Step 4
            x = rx Xor (rx << 11)
            rx = ry
            ry = rz
            rz = rw
            rw = rw Xor (rw >> 19) Xor x Xor (x >> 8)
            u = rw
            sec(i) = u And 255
            u >>= 8
            sec(i + 1) = u
            u >>= 8
            sec(i + 2) = u
            u >>= 8
            sec(i + 3) = u
        Next
    End Sub

End Class
