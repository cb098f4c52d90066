' Keeps a queue of audio files in ListBox1 and converts them one at a time on BackgroundWorker1.
' Dropped .wav, .wv and .flac paths are appended to the list. Item 0 is always the file currently
' being converted. When the worker completes, it removes that item and starts the next one, until
' the list is empty or a stop was requested. The Initialmsg text stands in for an empty queue, and
' the run and stop buttons are enabled or disabled to match whether the worker is busy or paused.
Imports System.ComponentModel
Imports System.IO
Public Class Form1

    ''' <summary>
    ''' On startup the list holds only the placeholder text, so there is nothing to run or stop yet.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = SoftName & " " & Version
        Me.Activate()
        ListBox1.HorizontalScrollbar = True
        ListBox1.Items.Add(Initialmsg)
        runbtn.Enabled = False
        stopbtn.Enabled = False

    End Sub
    Private Sub ListBox1_DragEnter( _
            ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles ListBox1.DragEnter
        ' Only file-list drags are accepted; any other drag shows the no-drop cursor, and DragDrop
        ' is not raised for it.
        If e.Data.GetDataPresent(DataFormats.FileDrop) _
            Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub ListBox1_DragDrop( _
            ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles ListBox1.DragDrop
        ' The placeholder is only ever added to an empty list, so it can only be at index 0;
        ' clearing it lets the first dropped path become the head of the queue.
        If ListBox1.Items(0) = Initialmsg Then
            ListBox1.Items.Clear()
        End If
        Dim fs As String() = CType( _
          e.Data.GetData(DataFormats.FileDrop, False), _
          String())
        Dim f As String
        For Each f In fs
            ' Only .wav, .wv and .flac paths, in any case, are queued; other dropped files are
            ' ignored.
            Dim Extension As String = LCase(Path.GetExtension(f))
            If Extension = ".wav" Or Extension = ".wv" Or Extension = ".flac" Then
                ListBox1.Items.Add(f)
            End If
        Next f
        ' If no dropped file matched, the placeholder is put back so the list is never left empty.
        If ListBox1.Items.Count = 0 Then
            ListBox1.Items.Add(Initialmsg)
            Exit Sub
        End If
        ListBox1.ClearSelected()
        ListBox1.SetSelected(0, True)

        ' While a conversion is running, new paths simply join the queue, and the completion
        ' handler will reach them in turn.
        If BackgroundWorker1.IsBusy Then
            Exit Sub
        End If
        BackgroundWorker1.WorkerSupportsCancellation = True     'キャンセル許可
        runbtn.Enabled = False
        stopbtn.Enabled = True
        ' The path is passed as the worker argument because the worker thread must not read
        ' ListBox1 itself.
        BackgroundWorker1.RunWorkerAsync(ListBox1.Items(0))
    End Sub
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        ' The head of the list is the file being converted, handed in by the UI thread; it stays
        ' there until RunWorkerCompleted removes it.
        Dim filename As String = e.Argument

        ' Runs easywavpack.exe with the path in quotes so that spaces survive. If the call returns
        ' False, a message is shown and the whole process exits with code 255, dropping the rest
        ' of the queue.
        If Not CF.DosCP(AppPath & "\easywavpack.exe", """" & filename & """", False) Then
            MsgBox(filename & "変換中にエラーが発生しました")
            System.Environment.Exit(255)
        End If

        ' Cancellation is checked only after the conversion returns, so stopping never interrupts
        ' the current file; it only keeps the next one from starting.
        If worker.CancellationPending Then              'キャンセルされた場合
            e.Cancel = True                             'Cancel 設定
        Else
        End If
    End Sub
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' The head is removed in both outcomes because that file has been processed. For example,
        ' with A, B, C queued and stop pressed during A, A is removed, B is selected, run is
        ' enabled and the worker idles.
        ListBox1.Items.RemoveAt(0)
        If e.Cancelled And ListBox1.Items.Count <> 0 Then
            runbtn.Enabled = True
            ListBox1.SetSelected(0, True)
        Else
            ' On normal completion, an empty list gets the placeholder back and both buttons are
            ' disabled. Otherwise this handler starts the worker again, which chains the whole
            ' queue.
            If ListBox1.Items.Count = 0 Then
                ListBox1.Items.Add(Initialmsg)
                runbtn.Enabled = False
                stopbtn.Enabled = False
            Else
                ListBox1.SetSelected(0, True)
                BackgroundWorker1.RunWorkerAsync(ListBox1.Items(0))
            End If
        End If
    End Sub

    Private Sub runbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles runbtn.Click
        ' Run is only enabled by the cancel branch, and only when items remain, so Items(0) is a
        ' real path here.
        BackgroundWorker1.RunWorkerAsync(ListBox1.Items(0))
        runbtn.Enabled = False
        stopbtn.Enabled = True
    End Sub
    Private Sub stopbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stopbtn.Click
        ' Disabled at once so the request isn't repeated while the current file finishes.
        stopbtn.Enabled = False
        BackgroundWorker1.CancelAsync()
    End Sub
    Private Sub setbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setbtn.Click
        Dim settingForm As Setting = New Setting()
        settingForm.ShowDialog(Me)
        settingForm.Dispose()
    End Sub
    Private Sub infobtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles infobtn.Click
        Dim infoForm As info = New info()
        infoForm.ShowDialog(Me)
        infoForm.Dispose()
    End Sub

    Private Sub runbtn_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles runbtn.Paint
        ' ボタンが使用可能でない場合、グレースケールの画像を描画
        If (runbtn.Image IsNot Nothing) And runbtn.Enabled = False Then
            ControlPaint.DrawImageDisabled(e.Graphics, runbtn.Image, 0, 0, BackColor)
        End If
    End Sub
    Private Sub stopbtn_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles stopbtn.Paint
        ' ボタンが使用可能でない場合、グレースケールの画像を描画
        If (stopbtn.Image IsNot Nothing) And stopbtn.Enabled = False Then
            ControlPaint.DrawImageDisabled(e.Graphics, stopbtn.Image, 0, 0, BackColor)
        End If
    End Sub

End Class
