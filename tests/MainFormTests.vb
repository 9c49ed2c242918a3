''' <summary>
''' Drives a MainForm as Program.Main creates it, on a one-second video made with ffmpeg in a fresh
''' temp folder; private members are reached by reflection.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own form,
    ''' temp folder and title list, and Dispose removes them afterwards.
    ''' </summary>
    Private ReadOnly _form As New MainForm()
    ''' <summary>
    ''' The folder is created while the fields are initialised, so _video, declared next, can
    ''' already point inside it.
    ''' </summary>
    Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly _video As String = Path.Combine(_dir, "clip.mp4")
    ''' <summary>
    ''' Holds the title of every modal dialog answered by Answer, in order, so tests can assert the
    ''' exact sequence of dialogs.
    ''' </summary>
    Private ReadOnly _titles As New List(Of String)

    Public Sub New()
        ' PerformClick raises Click only on a button that can be selected, and that requires the
        ' form to be shown.
        _form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
        ' The recursive delete also removes the clip and any audio files written beside it.
        Directory.Delete(_dir, True)
    End Sub

    Private Const Hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    ' The WithEvents controls are properties, the others fields.
    Private Function Member(name As String) As Object
        ' A name found as neither a property nor a field makes GetField return Nothing, and the
        ' call on it then throws.
        Dim prop = GetType(MainForm).GetProperty(name, Hidden)
        Return If(prop IsNot Nothing, prop.GetValue(_form), GetType(MainForm).GetField(name, Hidden).GetValue(_form))
    End Function

    Private Sub Handle(handler As String, sender As Object, e As EventArgs)
        ' An exception thrown inside the handler reaches the test wrapped in a
        ' TargetInvocationException.
        GetType(MainForm).GetMethod(handler, Hidden).Invoke(_form, {sender, e})
    End Sub

    Private Function Drag(handler As String, ParamArray files As String()) As DragEventArgs
        ' Effect starts as None, so a handler that never sets it reports None, as the rejected
        ' drops expect.
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        Handle(handler, _form, e)
        Return e
    End Function

    Private Sub MakeVideo()
        ' Makes one second of 64x48 test-pattern video at 10 frames per second with a sine-tone
        ' audio track, using ffmpeg found on the PATH; the exit code is not checked.
        Using ffmpeg = Process.Start(New ProcessStartInfo("ffmpeg", $"-v error -f lavfi -i testsrc=duration=1:size=64x48:rate=10 -f lavfi -i sine=duration=1 ""{_video}""") With {.UseShellExecute = False})
            ffmpeg.WaitForExit()
        End Using
    End Sub

    ' Answers each modal dialog that opens during the action, records its title, and pumps messages
    ' until one has been answered.
    Private Sub Answer(respond As Action(Of Form), action As Action)
        ' Dialogs already handled are remembered, so a dialog still open on the next tick is not
        ' answered twice.
        Dim answered As New List(Of Form)
        ' A Windows Forms timer ticks on the UI thread, including inside a ShowDialog loop, so it
        ' can close a dialog while action is blocked.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ' The list is copied first because respond closes forms,
                                       ' which changes OpenForms.
                                       For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso Not answered.Contains(f)).ToList()
                                           answered.Add(dialog)
                                           _titles.Add(dialog.Text)
                                           respond(dialog)
                                       Next
                                   End Sub
            timer.Start()
            action()
            ' If action returns without a dialog having appeared, messages are pumped for up to 20
            ' seconds; if none appears, the method returns anyway and the title assertions then
            ' fail.
            Dim deadline = Date.Now.AddSeconds(20)
            While answered.Count = 0 AndAlso Date.Now < deadline
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
        End Using
    End Sub

    Private Sub Click(button As String, Optional result As DialogResult = DialogResult.No)
        ' No is the default answer; the Yes test shows that Yes takes a different path.
        Answer(Sub(f) f.DialogResult = result, Sub() CType(Member(button), Button).PerformClick())
    End Sub

    <Fact>
    Public Sub NewWindowWaitsForAVideo()
        ' Member returns Object, so Text and Enabled are resolved by late binding.
        Assert.Equal("No file selected", Member("FileNameLabel").Text)
        Assert.Equal("Ready.", Member("StatusLabel").Text)
        Assert.False(Member("Mp3Button").Enabled)
        Assert.False(Member("WavButton").Enabled)
    End Sub

    <Fact>
    Public Sub DragAndDropChoosesOneVideo()
        Assert.Equal(DragDropEffects.Copy, Drag("Form_DragEnter", _video).Effect)
        ' An upper-case extension is accepted, and the path need not exist for DragEnter.
        Assert.Equal(DragDropEffects.Copy, Drag("Form_DragEnter", "/tmp/CLIP.MP4").Effect)
        Assert.Equal(DragDropEffects.None, Drag("Form_DragEnter", "/tmp/notes.txt").Effect)
        ' Two files are refused even when both are the same video.
        Assert.Equal(DragDropEffects.None, Drag("Form_DragEnter", _video, _video).Effect)

        Answer(Sub(f) f.DialogResult = DialogResult.OK, Sub() Drag("Form_DragDrop", "/tmp/notes.txt"))
        Assert.Equal({"Unsupported File"}, _titles)
        Assert.Equal("No file selected", Member("FileNameLabel").Text)
        Assert.False(Member("Mp3Button").Enabled)

        ' The clip has not been written in this test, so the drop is accepted on the path alone.
        Drag("Form_DragDrop", _video)
        Assert.Equal("clip.mp4", Member("FileNameLabel").Text)
        Assert.Equal("Ready to extract.", Member("StatusLabel").Text)
        Assert.True(Member("Mp3Button").Enabled)
        Assert.True(Member("WavButton").Enabled)
    End Sub

    <Fact>
    Public Sub SaveAsMp3WritesBesideTheVideoAndNeverOverwrites()
        MakeVideo()
        Drag("Form_DragDrop", _video)
        Click("Mp3Button")
        Dim first = Path.Combine(_dir, "clip.mp3")
        Assert.Equal({"Extraction Complete"}, _titles)
        Assert.Equal("Done: clip.mp3", Member("StatusLabel").Text)
        ' ffprobe prints each stream's codec name, one per line; expecting exactly "mp3" means the
        ' output has a single audio stream.
        Using probe = Process.Start(New ProcessStartInfo("ffprobe", $"-v error -show_entries stream=codec_name -of csv=p=0 ""{first}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Equal("mp3", probe.StandardOutput.ReadToEnd().Trim())
        End Using
        ' The bytes are kept so the second run can be shown to leave the first file untouched.
        Dim before = File.ReadAllBytes(first)
        Click("Mp3Button")
        Assert.Equal("Done: clip (1).mp3", Member("StatusLabel").Text)
        Assert.True(File.Exists(Path.Combine(_dir, "clip (1).mp3")))
        Assert.Equal(before, File.ReadAllBytes(first))
    End Sub

    <Fact>
    Public Sub SaveAsWavWrites16BitStereoPcmAt44100()
        MakeVideo()
        Drag("Form_DragDrop", _video)
        Click("WavButton")
        ' In the standard WAV layout the fmt chunk follows at offset 12. Its fields sit at fixed
        ' offsets: format at 20, channels at 22, sample rate at 24 and bits per sample at 34.
        Dim header = File.ReadAllBytes(Path.Combine(_dir, "clip.wav")).Take(36).ToArray()
        Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(header, 0, 4))
        Assert.Equal(1, BitConverter.ToInt16(header, 20)) ' PCM
        Assert.Equal(2, BitConverter.ToInt16(header, 22))
        Assert.Equal(44100, BitConverter.ToInt32(header, 24))
        Assert.Equal(16, BitConverter.ToInt16(header, 34))
    End Sub

    <Fact>
    Public Sub FailuresAreReported()
        ' Replacing the video with text makes extraction fail while the drop is still accepted.
        File.WriteAllText(_video, "not a video")
        Drag("Form_DragDrop", _video)
        Click("Mp3Button", DialogResult.OK)
        Assert.Equal("Extraction failed.", Member("StatusLabel").Text)
        Assert.True(Member("Mp3Button").Enabled)
        Assert.True(Member("WavButton").Enabled)

        ' Points the form's private ffmpeg path at a file that does not exist, so WAV extraction
        ' hits the missing-component case.
        GetType(MainForm).GetField("_ffmpegPath", Hidden).SetValue(_form, Path.Combine(_dir, "ffmpeg.exe"))
        Click("WavButton", DialogResult.OK)
        ' Titles accumulate across both clicks, so the order shows which dialog came from which
        ' failure.
        Assert.Equal({"Error", "Missing Component"}, _titles)
        Assert.False(File.Exists(Path.Combine(_dir, "clip.wav")))
    End Sub

    <Fact>
    Public Sub YesOpensTheOutputFolderInExplorer()
        Dim errors As New List(Of Exception)
        Dim handler As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, handler
        Try
            MakeVideo()
            Drag("Form_DragDrop", _video)
            Click("Mp3Button", DialogResult.Yes)
            ' About 200 ms of message pumping lets work posted after the dialog closes run before
            ' the assertions.
            For i = 1 To 20
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Next
        Finally
            ' Application.ThreadException is a shared event, so the handler is removed even if the
            ' test throws.
            RemoveHandler Application.ThreadException, handler
        End Try
        Assert.Equal({"Extraction Complete"}, _titles)
        Assert.Empty(errors)
    End Sub

    <Fact>
    Public Sub AboutLinkShowsTheAboutDialogModally()
        Dim owner As Form = Nothing
        Dim about As Form = Nothing
        Answer(Sub(f)
                   about = f
                   owner = f.Owner
                   ' Closing through AcceptButton shows that the dialog has one and that it yields
                   ' OK.
                   f.AcceptButton.PerformClick()
               End Sub,
               Sub() Handle("AboutLink_Click", Member("AboutLink"), New LinkLabelLinkClickedEventArgs(Nothing)))
        Assert.IsType(Of AboutForm)(about)
        Assert.Same(_form, owner)
        Assert.Equal(DialogResult.OK, about.DialogResult)
        ' The dialog must be disposed once closed, not just hidden.
        Assert.True(about.IsDisposed)
    End Sub
End Class
