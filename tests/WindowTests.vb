Imports System.Reflection

Public Class WindowTests

    Public Sub New()
        ' The program's base folder ends with a separator, the test host's does not.
        GV.AppPath = AppDomain.CurrentDomain.BaseDirectory & "/"
        ' The form is expected to read its INI from GV.IniFile, so deleting it here makes the
        ' window start on defaults.
        GV.IniFile = GV.AppPath & "easywavpack.ini"
        File.Delete(GV.IniFile)
    End Sub

    Private Shared Sub CallHandler(ByVal form As Form1, ByVal name As String, ByVal e As EventArgs)
        ' The handlers are private, so reflection calls them with the form as sender, as a real
        ' event would.
        GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, e})
    End Sub

    Private Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddMinutes(1)
        ' DoEvents lets the form handle its queued updates while the test waits; it polls every 50
        ' ms for up to a minute, then asserts so a timeout fails.
        While Not done() And Date.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.True(done())
    End Sub

    <Fact>
    Public Sub DroppedFilesAreConvertedInTurnAndStopPausesTheQueue()
        Dim folder As String = NewFolder()
        Dim names As String() = {"One", "Two", "Three"}
        For Each name As String In names
            MakeWav(Path.Combine(folder, name & ".wav"))
        Next
        Dim dropped As String() = names.Select(Function(n) Path.Combine(folder, n & ".wav")).Concat({Path.Combine(folder, "notes.txt")}).ToArray()
        Using form As New Form1()
            form.Show()
            ' notes.txt is dropped along with the three WAVs, but only the WAVs join the queue.
            CallHandler(form, "ListBox1_DragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, dropped), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
            Assert.Equal(3, form.ListBox1.Items.Count)
            ' Stop is asked for while One.wav is converting: that file finishes, the queue pauses
            ' and Run becomes enabled again.
            CallHandler(form, "stopbtn_Click", EventArgs.Empty)
            WaitFor(Function() form.runbtn.Enabled)
            Assert.Equal({"One.wv"}, Directory.GetFiles(folder, "*.wv").Select(AddressOf Path.GetFileName))
            Assert.Equal(2, form.ListBox1.Items.Count)
            CallHandler(form, "runbtn_Click", EventArgs.Empty)
            ' Once the queue empties, the list shows GV.Initialmsg as its only item.
            WaitFor(Function() form.ListBox1.Items(0).Equals(GV.Initialmsg))
            Assert.Equal(3, Directory.GetFiles(folder, "*.wv").Length)
            Assert.False(form.stopbtn.Enabled)
        End Using
    End Sub

End Class
