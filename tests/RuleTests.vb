''' <summary>
''' Checks the pure conversions: era changes on either side of each tested era start, empty input,
''' and the trimming of padding zeros from quantities.
''' </summary>
Public Class RuleTests
    <Theory>
    <InlineData("19700102", "S45.01.02")>
    <InlineData("19890107", "S64.01.07")>
    <InlineData("19890108", "H01.01.08")>
    <InlineData("20190430", "H31.04.30")>
    <InlineData("20190501", "R01.05.01")>
    <InlineData("19120729", "M45.07.29")>
    <InlineData("", "")>
    Public Sub Wareki_ChangesEraOnItsFirstDay(ByVal strDate As String, ByVal strWareki As String)
        Assert.Equal(strWareki, Convert_ORCADate_Wareki2(strDate))
    End Sub

    <Fact>
    Public Sub Suryo_DropsThePaddingZerosOnly()
        ' Significant fraction digits stay and only the padding goes, so 10.00000 keeps its 10.
        Assert.Equal({"3", "1.5", "10", "0.25"}, {"3.00000", "1.50000", "10.00000", "0.25000"}.Select(Function(s) Convert_Suryo(s)))
    End Sub
End Class
