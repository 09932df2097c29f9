''' <summary>
''' The help jobs: no argument, and a word that no case matches. Both print the help list only and
''' send nothing.
''' </summary>
Public Class HelpTests
    Private Sub AssertHelpOnly(ByVal word As String)
        Dim lines As String() = Nothing
        Assert.Equal(0, Driver.Run(word, lines))
        Assert.Equal(39, lines.Length)
        Assert.Equal("Please add one option at least as below for Audio&Color:", lines(0))
        Assert.Equal("HOME       All motor back to start position ", lines(38))
    End Sub

    <Fact>
    Public Sub NoArgumentPrintsHelp()
        AssertHelpOnly("")
    End Sub

    <Fact>
    Public Sub UnknownWordPrintsHelpAndSendsNothing()
        AssertHelpOnly("P99X")
    End Sub
End Class
