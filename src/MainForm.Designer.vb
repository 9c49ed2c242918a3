Imports System.Windows.Forms
Partial Public Class MainForm
    Inherits Form

    Private WithEvents DropPanel As Panel
    Private WithEvents DropLabel As Label
    Private WithEvents FileNameLabel As Label
    Private WithEvents Mp3Button As Button
    Private WithEvents WavButton As Button
    Private WithEvents AboutLink As LinkLabel
    Private ProgressBar1 As ProgressBar
    Private StatusLabel As Label
    Private VersionLabel As Label

    Private Sub InitializeComponent()
        Me.Text = "Video to Audio Extractor"
        Me.ClientSize = New Size(460, 325)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AllowDrop = True

        AboutLink = New LinkLabel With {
            .Text = "About",
            .Location = New Point(400, 4),
            .Size = New Size(45, 16),
            .Font = New Font("Segoe UI", 8),
            .TextAlign = ContentAlignment.MiddleRight
        }

        DropPanel = New Panel With {
            .Location = New Point(20, 20),
            .Size = New Size(420, 130),
            .BorderStyle = BorderStyle.FixedSingle,
            .AllowDrop = True,
            .BackColor = Color.WhiteSmoke
        }

        DropLabel = New Label With {
            .Text = "Drag && drop a video file here",
            .TextAlign = ContentAlignment.MiddleCenter,
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 11),
            .ForeColor = Color.DimGray,
            .AllowDrop = True
        }
        DropPanel.Controls.Add(DropLabel)

        ' Label to show the filename of the selected file
        FileNameLabel = New Label With {
            .Location = New Point(20, 160),
            .Size = New Size(420, 20),
            .Text = "No file selected",
            .Font = New Font("Segoe UI", 9, FontStyle.Italic),
            .ForeColor = Color.Black,
            .AutoEllipsis = True
        }

        Mp3Button = New Button With {
            .Text = "Save as MP3",
            .Location = New Point(20, 190),
            .Size = New Size(200, 40),
            .Font = New Font("Segoe UI", 10, FontStyle.Bold)
        }

        WavButton = New Button With {
            .Text = "Save as WAV",
            .Location = New Point(240, 190),
            .Size = New Size(200, 40),
            .Font = New Font("Segoe UI", 10, FontStyle.Bold)
        }

        ProgressBar1 = New ProgressBar With {
            .Location = New Point(20, 240),
            .Size = New Size(420, 20),
            .Style = ProgressBarStyle.Marquee,
            .MarqueeAnimationSpeed = 0
        }

        StatusLabel = New Label With {
            .Location = New Point(20, 265),
            .Size = New Size(300, 20),
            .Text = "Ready.",
            .Font = New Font("Segoe UI", 9),
            .ForeColor = Color.DimGray
        }

        VersionLabel = New Label With {
            .Location = New Point(390, 265),
            .Size = New Size(50, 20),
            .Text = "v2.0",
            .Font = New Font("Segoe UI", 8),
            .ForeColor = Color.Gray,
            .TextAlign = ContentAlignment.MiddleRight
        }

        Me.Controls.Add(AboutLink)
        Me.Controls.Add(DropPanel)
        Me.Controls.Add(FileNameLabel)
        Me.Controls.Add(Mp3Button)
        Me.Controls.Add(WavButton)
        Me.Controls.Add(ProgressBar1)
        Me.Controls.Add(StatusLabel)
        Me.Controls.Add(VersionLabel)
    End Sub
End Class
