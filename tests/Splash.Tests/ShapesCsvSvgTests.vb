Imports System.IO
Imports System.Text

''' <summary>
''' Issue 11, job 4: the CSV reader and the SVG colour strings, as far as the kept files use them.
''' </summary>
Public Class ShapesCsvSvgTests

    Private Shared Function Open(ByVal strText As String, Optional ByVal strSeparator As String = ",") As CSVFile
        Dim objFile As New CSVFile With {.Separator = strSeparator}
        objFile.AttachFile(New StreamReader(New MemoryStream(Encoding.UTF8.GetBytes(strText))))
        Return objFile
    End Function

    <Fact>
    Public Sub Csv_HeadersAndQuotedFieldsRead()
        Dim objFile As CSVFile = Open("Name,Length,Note" & vbCrLf & "# a comment" & vbCrLf & "line, 12.5 ,""a, b""" & vbCrLf & vbCrLf & "arc,,x" & vbCrLf)
        Assert.Equal(3, objFile.HeaderCount)
        Assert.Equal(1, objFile.FindHeader("len"))
        objFile.StartLine()
        objFile.ProcessLine2()
        Assert.Equal("line", objFile.StringItem("Name"))
        Assert.Equal(12.5, objFile.NumericItem(1))
        Assert.Equal("a, b", objFile.StringItem("Note"))
        objFile.StartLine()
        objFile.ProcessLine2()
        Assert.Equal(5, objFile.LineNumber)
        Assert.Equal("arc", objFile.StringItem(0))
        Assert.Equal(-1.0, objFile.NumericItem("Length"))
        objFile.StartLine()
        Assert.True(objFile.EOF)
    End Sub

    <Fact>
    Public Sub Csv_SeparatorChosenFromHeader()
        Dim objFile As CSVFile = Open("a" & vbTab & "b" & vbTab & "c" & vbCrLf & "1" & vbTab & "2" & vbTab & "3", "*")
        Assert.Equal(vbTab, objFile.Separator)
        objFile.StartLine()
        objFile.ProcessLine2()
        Assert.Equal("3", objFile.StringItem("c"))
    End Sub

    <Fact>
    Public Sub Svg_ColoursWithOpacity()
        Assert.Equal("fill: none; ", AppendSVGColour(New StringBuilder, Color.Empty, "fill").ToString)
        Assert.Equal("stroke: #0000ff; ", AppendSVGColour(New StringBuilder, Color.Blue, "stroke").ToString)
        Assert.Equal("fill: #ff0000; fill-opacity: 0.5; ", AppendSVGColour(New StringBuilder, Color.FromArgb(128, 255, 0, 0), "fill").ToString)
        Assert.Equal("stop-color: #00ff00; stop-opacity: 0.5; ", ToSVGWithA(Color.FromArgb(128, 0, 255, 0), "stop-color"))
        Assert.Equal("000010", ToWebNumber(Color.FromArgb(16)))
    End Sub
End Class
