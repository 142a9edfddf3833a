''' <summary>
''' Checks that cvtdisplay shows -3 as "0", 0.456 as ".46", 3.27 as "3.3" and 12.4 as "12", and that
''' GetFile keeps only the text after the last backslash.
''' </summary>
Public Class Module1Tests
    <Theory>
    <InlineData(-3.0F, "0")>
    <InlineData(0.456F, ".46")>
    <InlineData(3.27F, "3.3")>
    <InlineData(12.4F, "12")>
    Sub CvtdisplayFollowsItsFourRanges(ByVal value As Single, ByVal shown As String)
        Assert.Equal(shown, cvtdisplay(value))
    End Sub

    <Fact>
    Sub GetFileTakesTheNameAfterTheLastBackslash()
        Assert.Equal("", GetFile(""))
        Assert.Equal("a.wav", GetFile("a.wav"))
        Assert.Equal("a.wav", GetFile("\Windows\a.wav"))
        Assert.Equal("", GetFile("\Windows\"))
    End Sub
End Class
