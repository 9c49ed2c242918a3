' Lets the user drop one video file and extract its audio track to MP3 or WAV by running
' ffmpeg.exe from the application folder. A drop passes IsVideoFile, then SelectVideo stores the
' path and enables the format buttons. Each button calls ExtractAudio, which picks a free output
' name next to the video, runs RunFfmpeg on a worker thread and reports the result. _isBusy blocks
' new drops and extractions while ffmpeg runs.
Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Partial Public Class MainForm

    ''' <summary>
    ''' Stays Nothing until a drop succeeds; ExtractAudio returns at once while it is empty.
    ''' </summary>
    Private _selectedVideoPath As String = Nothing
    Private _ffmpegPath As String
    Private ReadOnly _busyLock As New Object
    Private _isBusy As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' ffmpeg is expected beside the executable, but its presence is checked only when an
        ' extraction starts.
        _ffmpegPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ffmpeg.exe")
        SetControlsEnabled(False)
    End Sub

    Private Sub AboutLink_Click(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles AboutLink.LinkClicked
        Using form As New AboutForm()
            form.ShowDialog(Me)
        End Using
    End Sub

    Private Sub SetControlsEnabled(enabled As Boolean)
        Mp3Button.Enabled = enabled
        WavButton.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Wired to the form, panel and label so a drag over any of them is judged alike. Only a single
    ''' file with a known extension gets Copy; anything else gets None, so the drop is refused.
    ''' </summary>
    Private Sub Form_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter, DropPanel.DragEnter, DropLabel.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
            If files IsNot Nothing AndAlso files.Length = 1 AndAlso IsVideoFile(files(0)) Then
                e.Effect = DragDropEffects.Copy
                Return
            End If
        End If
        e.Effect = DragDropEffects.None
    End Sub

    Private Sub Form_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop, DropPanel.DragDrop, DropLabel.DragDrop
        If _isBusy Then Return
        Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
        If files IsNot Nothing AndAlso files.Length > 0 AndAlso IsVideoFile(files(0)) Then
            SelectVideo(files(0))
        Else
            MessageBox.Show(Me, "Please drop a single supported video file.", "Unsupported File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Function IsVideoFile(filePath As String) As Boolean
        ' Lowercasing lets "Clip.MP4" match ".mp4"; a name without an extension yields an empty
        ' string and falls to Case Else.
        Dim ext As String = Path.GetExtension(filePath).ToLowerInvariant()
        Select Case ext
            Case ".mp4", ".mkv", ".avi", ".mov", ".wmv", ".flv", ".webm", ".m4v", ".mpg", ".mpeg", ".ts"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Sub SelectVideo(filePath As String)
        _selectedVideoPath = filePath
        FileNameLabel.Text = Path.GetFileName(filePath)
        DropLabel.Text = "File loaded — choose MP3 or WAV below"
        SetControlsEnabled(True)
        StatusLabel.Text = "Ready to extract."
    End Sub

    Private Sub Mp3Button_Click(sender As Object, e As EventArgs) Handles Mp3Button.Click
        ExtractAudio("mp3")
    End Sub

    Private Sub WavButton_Click(sender As Object, e As EventArgs) Handles WavButton.Click
        ExtractAudio("wav")
    End Sub

    ' If a file already exists at the target path, append (1), (2), … until
    ' an unused name is found so the existing file is never silently overwritten.
    Private Function GetNonConflictingPath(filePath As String) As String
        ' Example: if "clip.mp3" exists, the loop tries "clip (1).mp3", then "clip (2).mp3", and
        ' returns the first name not on disk.
        If Not File.Exists(filePath) Then Return filePath
        Dim dir = Path.GetDirectoryName(filePath)
        Dim stem = Path.GetFileNameWithoutExtension(filePath)
        Dim ext = Path.GetExtension(filePath)
        Dim index = 1
        Dim candidate As String
        Do
            candidate = Path.Combine(dir, $"{stem} ({index}){ext}")
            index += 1
        Loop While File.Exists(candidate)
        Return candidate
    End Function

    ' Runs ffmpeg with the given argument string.
    ' Returns a Tuple(Of Boolean, String) — (Success, error/info output).
    Private Function RunFfmpeg(args As String) As Tuple(Of Boolean, String)
        Dim psi As New ProcessStartInfo With {
            .FileName = _ffmpegPath,
            .Arguments = args,
            .UseShellExecute = False,
            .RedirectStandardError = True,
            .RedirectStandardOutput = True,
            .CreateNoWindow = True
        }

        Using proc As New Process()
            proc.StartInfo = psi
            proc.Start()
            ' Stderr is read to the end before WaitForExit so ffmpeg cannot stall on a full pipe
            ' while this thread waits. That text becomes Item2, and Item1 is true only for exit
            ' code 0.
            Dim errorOutput = proc.StandardError.ReadToEnd()
            proc.WaitForExit()
            Return New Tuple(Of Boolean, String)(proc.ExitCode = 0, errorOutput)
        End Using
    End Function

    Private Async Sub ExtractAudio(format As String)
        If String.IsNullOrEmpty(_selectedVideoPath) Then Return
        If _isBusy Then Return

        If Not File.Exists(_ffmpegPath) Then
            MessageBox.Show(Me, "ffmpeg.exe was not found next to the application. Extraction cannot continue.", "Missing Component", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Output goes beside the source with the same stem: clip.mkv becomes clip.mp3, or clip
        ' (1).mp3 if that name is taken.
        Dim outputPath = Path.Combine(Path.GetDirectoryName(_selectedVideoPath), Path.GetFileNameWithoutExtension(_selectedVideoPath) & "." & format)
        outputPath = GetNonConflictingPath(outputPath)

        ' The flag and the disabled buttons are set before the Await, so clicks or drops during
        ' the run are ignored.
        _isBusy = True
        SetControlsEnabled(False)
        ProgressBar1.MarqueeAnimationSpeed = 30
        StatusLabel.Text = "Extracting audio, please wait..."

        Dim args As String
        If format = "mp3" Then
            ' -vn drops the video stream. MP3 uses the LAME encoder at VBR quality 2, and WAV uses
            ' 16-bit PCM at 44100 Hz stereo. -y stops ffmpeg from waiting on an overwrite prompt,
            ' and the doubled quotes keep paths with spaces intact.
            args = $"-y -i ""{_selectedVideoPath}"" -vn -acodec libmp3lame -q:a 2 ""{outputPath}"""
        Else
            args = $"-y -i ""{_selectedVideoPath}"" -vn -acodec pcm_s16le -ar 44100 -ac 2 ""{outputPath}"""
        End If

        Dim success As Boolean = False
        Dim errorDetail As String = ""

        Try
            ' Task.Run keeps the blocking wait off the UI thread, and the code after Await resumes
            ' on the UI thread, so the control updates below are valid. An exception, such as
            ' ffmpeg failing to start, becomes a failed result carrying its message.
            Dim result = Await Task.Run(Function() RunFfmpeg(args))
            success = result.Item1
            errorDetail = result.Item2
        Catch ex As Exception
            errorDetail = ex.Message
            success = False
        End Try

        ProgressBar1.MarqueeAnimationSpeed = 0
        SetControlsEnabled(True)
        _isBusy = False

        ' Success needs both a zero exit code and the output file on disk; otherwise stderr or the
        ' exception text is shown.
        If success AndAlso File.Exists(outputPath) Then
            StatusLabel.Text = "Done: " & Path.GetFileName(outputPath)

            If MessageBox.Show(Me,
                $"Audio saved successfully:{Environment.NewLine}{outputPath}{Environment.NewLine}{Environment.NewLine}Open the output folder?",
                "Extraction Complete", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                ' The /select switch opens Explorer with the new file highlighted.
                Process.Start("explorer.exe", $"/select,""{outputPath}""")
            End If
        Else
            StatusLabel.Text = "Extraction failed."
            MessageBox.Show(Me,
                "Audio extraction failed." & Environment.NewLine & errorDetail,
                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
End Class
