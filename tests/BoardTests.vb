''' <summary>
''' Starts the UNO board stand-in in the test output folder, where it makes ./COM10, and stops it
''' when the tests are done.
''' </summary>
Public Class BoardFixture
    Implements IDisposable

    Private ReadOnly board As System.Diagnostics.Process

    Public Sub New()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim port As String = System.IO.Path.Combine(folder, "COM10")
        System.IO.File.Delete(port)
        Dim info As New System.Diagnostics.ProcessStartInfo("mono", "UnoBoard.exe")
        info.WorkingDirectory = folder
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        board = System.Diagnostics.Process.Start(info)
        board.BeginOutputReadLine()
        Dim waited As Integer = 0
        While Not System.IO.File.Exists(port) AndAlso waited < 10000
            System.Threading.Thread.Sleep(50)
            waited += 50
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        board.Kill()
        board.Dispose()
    End Sub
End Class

''' <summary>
''' The jobs that send words: each reply is printed, and a cylinder move sends its two words in order.
''' </summary>
Public Class BoardTests
    Implements IClassFixture(Of BoardFixture)

    Public Sub New(ByVal board As BoardFixture)
    End Sub

    <Theory>
    <InlineData("p23h", "P23H OK")>
    <InlineData("PA0", "PA0 0")>
    <InlineData("m5b", "M5B OK")>
    <InlineData("ColorOn", "COLORON OK")>
    <InlineData("MTFDONE", "MTFDONE OK")>
    Public Sub SingleWordGoesOutUpperCaseAndReplyIsPrinted(ByVal word As String, ByVal reply As String)
        Dim lines As String() = Nothing
        Assert.Equal(0, Driver.Run(word, lines))
        Assert.Equal({reply}, lines)
    End Sub

    <Theory>
    <InlineData("UP", "P8H", "P9L")>
    <InlineData("down", "P9H", "P8L")>
    <InlineData("LAYDOWN", "P4H", "P5L")>
    <InlineData("TURN", "P5H", "P4L")>
    Public Sub CylinderMoveSendsTwoWordsInOrder(ByVal word As String, ByVal first As String, ByVal second As String)
        Dim lines As String() = Nothing
        Assert.Equal(0, Driver.Run(word, lines))
        Assert.Equal({first & " OK", second & " OK"}, lines)
    End Sub
End Class
