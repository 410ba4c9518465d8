Public Class CoreTests
    <Fact>
    Public Sub StringDecoderStandInGivesBackItsInput()
        Assert.Equal("abc", StringDecoder.Decode("abc"))
    End Sub
End Class
