' Enables visual styles and runs MainForm's message loop on an STA thread.
Imports System.Windows.Forms
Module Program
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New MainForm())
    End Sub
End Module
