''' <summary>
''' Drives a MainForm as Program.Main creates it; private members are reached by reflection.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    Private ReadOnly _form As New MainForm()

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
    End Sub

    ' The WithEvents controls are properties, the others fields.
    Private Function Member(name As String) As Object
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim prop = GetType(MainForm).GetProperty(name, flags)
        Return If(prop IsNot Nothing, prop.GetValue(_form), GetType(MainForm).GetField(name, flags).GetValue(_form))
    End Function

    <Fact>
    Public Sub NewWindowWaitsForAVideo()
        Assert.Equal("No file selected", Member("FileNameLabel").Text)
        Assert.Equal("Ready.", Member("StatusLabel").Text)
        Assert.False(Member("Mp3Button").Enabled)
        Assert.False(Member("WavButton").Enabled)
    End Sub
End Class
