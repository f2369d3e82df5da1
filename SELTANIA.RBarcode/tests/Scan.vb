Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports SELTANIA.RBarcode
Imports Xunit
Imports ZXing

''' <summary>
''' Reads back what saveToFile wrote. The bars are read on row Y, above the Demo stamp, which
''' starts at half the bar height. With Xsize 1 each module is one pixel.
''' </summary>
Module Scan
    Public Const Y As Integer = 12

    Function Control(ByVal type As Rbarcode1D.tbarType, ByVal code As String) As Rbarcode1D
        Control = New Rbarcode1D()
        Control.Size = New Size(600, 300)
        Control.BarType = type
        Control.Code = code
    End Function

    Function Save(ByVal bar As Rbarcode1D, Optional ByVal format As String = "PNG") As Bitmap
        Dim file As String = Path.GetTempFileName()
        Assert.Equal(0, bar.saveToFile(file, format))
        Save = New Bitmap(New MemoryStream(System.IO.File.ReadAllBytes(file)))
        System.IO.File.Delete(file)
    End Function

    Function Dark(ByVal bmp As Bitmap, ByVal x As Integer, ByVal row As Integer) As Boolean
        Dark = bmp.GetPixel(x, row).GetBrightness() < 0.5
    End Function

    ' The elements from the first bar to the last: "n" for one module, "w" for more.
    Function Elements(ByVal bmp As Bitmap, Optional ByVal row As Integer = Y) As String
        Dim s As String = ""
        Dim run As Integer = 0
        For x As Integer = 1 To bmp.Width - 1
            run += 1
            If Dark(bmp, x, row) <> Dark(bmp, x - 1, row) Then
                If s <> "" Or Dark(bmp, x, row) Then s &= If(run = 1, "n", "w")
                run = 0
            End If
        Next
        Elements = s.Substring(1)
    End Function

    ' Decodes row Y with ZXing, or returns Nothing. The extension of UPC/EAN goes after a "+".
    Function Decode(ByVal bmp As Bitmap, ByVal format As BarcodeFormat) As String
        Dim row As New Common.BitArray(bmp.Width + 40)
        For x As Integer = 0 To bmp.Width - 1
            row(x + 20) = Dark(bmp, x, Y)
        Next
        Dim hints As New Dictionary(Of DecodeHintType, Object)
        hints(DecodeHintType.POSSIBLE_FORMATS) = New List(Of BarcodeFormat) From {format}
        hints(DecodeHintType.ASSUME_CODE_39_CHECK_DIGIT) = True
        hints(DecodeHintType.USE_CODE_39_EXTENDED_MODE) = True
        hints(DecodeHintType.ASSUME_GS1) = True
        Dim r As Result = New OneD.MultiFormatOneDReader(hints).decodeRow(0, row, hints)
        If r Is Nothing Then Return Nothing
        Decode = r.Text
        If r.ResultMetadata IsNot Nothing AndAlso r.ResultMetadata.ContainsKey(ResultMetadataType.UPC_EAN_EXTENSION) Then
            Decode &= "+" & r.ResultMetadata(ResultMetadataType.UPC_EAN_EXTENSION)
        End If
    End Function
End Module
