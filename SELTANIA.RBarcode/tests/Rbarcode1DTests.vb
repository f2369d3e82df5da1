Imports System.Drawing
Imports SELTANIA.RBarcode
Imports SELTANIA.RBarcode.Rbarcode1D
Imports Xunit
Imports ZXing

Public Class Rbarcode1DTests

    ' Each symbology that ZXing reads, saved and decoded; check characters are part of the text
    ' where ZXing keeps them.
    <Theory>
    <InlineData(tbarType.BAR39, "CODE39", BarcodeFormat.CODE_39, "CODE39")>
    <InlineData(tbarType.BAR39EXT, "Ab1~", BarcodeFormat.CODE_39, "Ab1~")>
    <InlineData(tbarType.INTERLEAVED25, "1234", BarcodeFormat.ITF, "012348")>
    <InlineData(tbarType.CODABAR, "12345", BarcodeFormat.CODABAR, "123450")>
    <InlineData(tbarType.UPCA, "03600029145", BarcodeFormat.UPC_A, "036000291452")>
    <InlineData(tbarType.CODE93, "CODE 93", BarcodeFormat.CODE_93, "CODE 93")>
    <InlineData(tbarType.EAN13, "400638133393", BarcodeFormat.EAN_13, "4006381333931")>
    <InlineData(tbarType.EAN8, "9638507", BarcodeFormat.EAN_8, "96385074")>
    <InlineData(tbarType.UPCE, "14210000526", BarcodeFormat.UPC_E, "14252611")>
    <InlineData(tbarType.CODE128, "Hello 128", BarcodeFormat.CODE_128, "Hello 128")>
    <InlineData(tbarType.CODE93EXT, "Code93", BarcodeFormat.CODE_93, "Code93")>
    <InlineData(tbarType.EAN128, "0112345678901231", BarcodeFormat.CODE_128, "]C10112345678901231")>
    Public Sub Decodes(ByVal type As tbarType, ByVal code As String, ByVal format As BarcodeFormat, ByVal expected As String)
        Assert.Equal(expected, Decode(Save(Control(type, code)), format))
    End Sub

    ' The others against the standard's patterns (as zint draws them), "n" narrow and "w" wide.
    <Theory>
    <InlineData(tbarType.CODE11, "123-45", "nnwwnnwnnnwnnwnnwnwwnnnnnnwnnnnnwnwnwnwnnnwnwnnnnnwwn")>
    <InlineData(tbarType.MSI, "1234", "wnnwnwnwwnnwnwwnnwnwnwwnwnnwwnnwnwnwwnnwnwnwn")>
    <InlineData(tbarType.MAT25, "1234", "wnnnnnwnnnwnnwnnwnwwnnnnnnwnwnwnnnn")>
    Public Sub DrawsPatterns(ByVal type As tbarType, ByVal code As String, ByVal expected As String)
        Assert.Equal(expected, Elements(Save(Control(type, code))))
    End Sub

    ' Industrial 2 of 5 keeps its data in the bars alone, and this control draws every space
    ' wide, so only the bars are compared.
    <Fact>
    Public Sub DrawsIndustrial25Bars()
        Dim bars As String = ""
        Dim e As String = Elements(Save(Control(tbarType.IND25, "1234")))
        For i As Integer = 0 To e.Length - 1 Step 2
            bars &= e(i)
        Next
        Assert.Equal("wwnwnnnwnwnnwwwnnnnnwnwwnnwnwnw", bars)
    End Sub

    ' POSTNET: "1" for a tall bar, framed, with the check digit 5.
    <Fact>
    Public Sub DrawsPostnet()
        Dim bar As Rbarcode1D = Control(tbarType.POSTNET, "12345")
        bar.BarHeight = 100
        Dim bmp As Bitmap = Save(bar)
        Dim tall As String = ""
        For x As Integer = 1 To bmp.Width - 1
            If Dark(bmp, x, 25) And Not Dark(bmp, x - 1, 25) Then tall &= If(Dark(bmp, x, 11), "1", "0")
        Next
        Assert.Equal("10001100101001100100101010010101", tall)
    End Sub

    ' Without BarSupplement the add-on takes digits of the code. BarSupHeight 0 moves its text
    ' below the bars, off the scanline.
    <Theory>
    <InlineData(tbarType.UPCA, "03600029145", 2, "", "036000291452+36")>
    <InlineData(tbarType.UPCA, "03600029145", 5, "", "036000291452+36000")>
    <InlineData(tbarType.EAN13, "400638133393", 5, "24536", "4006381333931+24536")>
    Public Sub DrawsSupplements(ByVal type As tbarType, ByVal code As String, ByVal digits As Integer, ByVal supplement As String, ByVal expected As String)
        Dim bar As Rbarcode1D = Control(type, code)
        bar.BarUPCEANSupplement2 = CStr(digits = 2)
        bar.BarUPCEANSupplement5 = CStr(digits = 5)
        bar.BarSupplement = supplement
        bar.BarSupHeight = 0
        Assert.Equal(expected, Decode(Save(bar), If(type = tbarType.UPCA, BarcodeFormat.UPC_A, BarcodeFormat.EAN_13)))
    End Sub

    <Theory>
    <InlineData("PNG", "Png")>
    <InlineData("GIF", "Gif")>
    <InlineData("JPEG", "Jpeg")>
    Public Sub SavesFileFormats(ByVal name As String, ByVal format As String)
        Dim bmp As Bitmap = Save(Control(tbarType.CODE128, "File"), name)
        Assert.Equal(format, New ImageFormatConverter().ConvertToString(bmp.RawFormat))
        Assert.Equal("File", Decode(bmp, BarcodeFormat.CODE_128))
    End Sub

    ' Symbols that rest on single entries and rules: the Code 93 table (Y and the $ shift), the
    ' Code 39 Extended map index, the Code 93 Extended check weights of a shift (C, then K),
    ' FNC1 drawn once, the switch to set A, the Code 128 table entries, and the ANSI code 128
    ' past the end of the Extended maps, which is dropped.
    <Theory>
    <InlineData(tbarType.CODE93, "XYZ", BarcodeFormat.CODE_93, "XYZ")>
    <InlineData(tbarType.CODE93EXT, "A" & ChrW(1) & "B", BarcodeFormat.CODE_93, "A" & ChrW(1) & "B")>
    <InlineData(tbarType.BAR39EXT, "a~" & ChrW(127), BarcodeFormat.CODE_39, "a~" & ChrW(127))>
    <InlineData(tbarType.CODE93EXT, "aBBBBBBBBBBBBBBBBBBB", BarcodeFormat.CODE_93, "aBBBBBBBBBBBBBBBBBBB")>
    <InlineData(tbarType.CODE93EXT, "aBBBBBBBBBBBBB", BarcodeFormat.CODE_93, "aBBBBBBBBBBBBB")>
    <InlineData(tbarType.EAN128, "ABC", BarcodeFormat.CODE_128, "]C1ABC")>
    <InlineData(tbarType.EAN128, "A" & ChrW(9) & "1234", BarcodeFormat.CODE_128, "]C1A" & ChrW(9) & "1234")>
    <InlineData(tbarType.CODE128, "A""B\C|D", BarcodeFormat.CODE_128, "A""B\C|D")>
    <InlineData(tbarType.BAR39EXT, "A" & ChrW(8364) & "B", BarcodeFormat.CODE_39, "AB")>
    <InlineData(tbarType.CODE93EXT, "A" & ChrW(8364) & "B", BarcodeFormat.CODE_93, "AB")>
    Public Sub DecodesTableEntriesAndShifts(ByVal type As tbarType, ByVal code As String, ByVal format As BarcodeFormat, ByVal expected As String)
        Assert.Equal(expected, Decode(Save(Control(type, code)), format))
    End Sub

    ' A character that is not a digit is skipped instead of read at index -1 of the tables, so
    ' saving succeeds.
    <Theory>
    <InlineData(tbarType.UPCA, "0360002914X")>
    <InlineData(tbarType.EAN13, "40063813339X")>
    <InlineData(tbarType.EAN8, "963850X")>
    <InlineData(tbarType.UPCE, "1421000052X")>
    Public Sub SkipsNonDigits(ByVal type As tbarType, ByVal code As String)
        Save(Control(type, code))
    End Sub

    ' Set A's quote, backslash and control characters are entries of their own.
    <Fact>
    Public Sub DrawsCode128SetAControls()
        Dim bar As Rbarcode1D = Control(tbarType.CODE128, "A""\" & ChrW(9) & ChrW(0))
        bar.BarCode128Set = tCode128Type.code128A
        Assert.Equal("A""\" & ChrW(9) & ChrW(0), Decode(Save(bar), BarcodeFormat.CODE_128))
    End Sub

    ' The supplement text follows BarSupplement from paint to paint.
    <Fact>
    Public Sub RedrawsSupplementText()
        Dim bar As Rbarcode1D = Control(tbarType.UPCA, "036000291452")
        bar.BarUPCEANSupplement2 = "True"
        bar.BarSupplement = "12"
        Save(bar)
        bar.BarSupplement = "34"
        Dim fresh As Rbarcode1D = Control(tbarType.UPCA, "036000291452")
        fresh.BarUPCEANSupplement2 = "True"
        fresh.BarSupplement = "34"
        Assert.Equal(Pixels(Save(fresh)), Pixels(Save(bar)))
    End Sub

    ' An EAN-13 too short to draw gets the plain text, not the EAN-13 layout left of the margin.
    <Fact>
    Public Sub DrawsNothingLeftOfShortEAN13()
        Dim bar As Rbarcode1D = Control(tbarType.EAN13, "400638133393")
        bar.BarCheckCharacter = False
        Dim bmp As Bitmap = Save(bar)
        For x As Integer = 0 To 8
            For yy As Integer = 0 To bmp.Height - 1
                Assert.False(Dark(bmp, x, yy))
            Next
        Next
    End Sub

    Private Function Pixels(ByVal bmp As Bitmap) As String
        Dim sb As New System.Text.StringBuilder()
        For yy As Integer = 0 To 120
            For x As Integer = 0 To 300
                sb.Append(If(Dark(bmp, x, yy), "1", "0"))
            Next
        Next
        Pixels = sb.ToString()
    End Function
End Class
