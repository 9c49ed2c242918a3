' Builds a fixed-size information dialog entirely in code. The constructor sets window behaviour
' and stacks labels and two link labels at absolute coordinates. It wires each link to OpenUrl and
' adds every control at once. The OK button carries a DialogResult, so it ends a modal ShowDialog
' call made by the owner.
Imports System.Windows.Forms

Public Class AboutForm
    Inherits Form

    Public Sub New()
        Me.Text = "About Video to Audio Extractor"
        Me.ClientSize = New Size(380, 300)
        ' A fixed border with no maximize or minimize box keeps the hand-placed layout from being
        ' resized. CenterParent applies when the dialog is shown with an owner.
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowIcon = False

        ' Every control sits at x = 20 with width 340, which leaves a 20-pixel margin on each side
        ' of the 380-pixel client area.
        Dim titleLabel As New Label With {
            .Text = "Video to Audio Extractor",
            .Font = New Font("Segoe UI", 13, FontStyle.Bold),
            .Location = New Point(20, 20),
            .Size = New Size(340, 28)
        }

        Dim versionLabel As New Label With {
            .Text = "Version 2.0",
            .Font = New Font("Segoe UI", 9),
            .Location = New Point(20, 52),
            .Size = New Size(340, 20)
        }

        Dim devLabel As New Label With {
            .Text = "Developed by Alrara Norvetor",
            .Font = New Font("Segoe UI", 9),
            .Location = New Point(20, 82),
            .Size = New Size(340, 20)
        }

        Dim devLink As New LinkLabel With {
            .Text = "alraranorvetor.com",
            .Font = New Font("Segoe UI", 9),
            .Location = New Point(20, 102),
            .Size = New Size(340, 20)
        }
        ' Both link handlers ignore their event arguments and pass a fixed address to OpenUrl.
        AddHandler devLink.LinkClicked, Sub()
                                            OpenUrl("https://alraranorvetor.com")
                                        End Sub

        Dim brandLabel As New Label With {
            .Text = "Garralia Freeware.",
            .Font = New Font("Segoe UI", 9),
            .Location = New Point(20, 134),
            .Size = New Size(340, 20)
        }

        Dim brandLink As New LinkLabel With {
            .Text = "garraliaenterprise.com",
            .Font = New Font("Segoe UI", 9),
            .Location = New Point(20, 154),
            .Size = New Size(340, 20)
        }
        AddHandler brandLink.LinkClicked, Sub()
                                              OpenUrl("https://garraliaenterprise.com")
                                          End Sub

        Dim copyrightLabel As New Label With {
            .Text = "© 2004-2026 Garralia Technologies LLP.",
            .Font = New Font("Segoe UI", 8.5F),
            .ForeColor = Color.DimGray,
            .Location = New Point(20, 186),
            .Size = New Size(340, 20)
        }

        Dim descLabel As New Label With {
            .Text = "Extracts the audio track from a video file and saves it as MP3 or WAV.",
            .Font = New Font("Segoe UI", 8.5F),
            .ForeColor = Color.DimGray,
            .Location = New Point(20, 210),
            .Size = New Size(340, 40)
        }

        Dim okButton As New Button With {
            .Text = "OK",
            .Location = New Point(280, 258),
            .Size = New Size(80, 28),
            .DialogResult = DialogResult.OK
        }

        Me.Controls.AddRange({titleLabel, versionLabel, devLabel, devLink, brandLabel, brandLink, copyrightLabel, descLabel, okButton})
        ' AcceptButton makes Enter press OK, and the button's DialogResult then closes the modal
        ' dialog.
        Me.AcceptButton = okButton
    End Sub

    Private Sub OpenUrl(url As String)
        Try
            ' UseShellExecute = True lets the operating system open the address with its default
            ' handler instead of treating it as an executable. Any failure is swallowed, so a
            ' click never shows an error.
            Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
        Catch
            ' Silently ignore if browser cannot be opened
        End Try
    End Sub

End Class
