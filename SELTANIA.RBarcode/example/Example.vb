''' <summary>
''' Example BARTYPE CODE [FILE]: shows an Rbarcode1D with that symbology (a tbarType name) and
''' code in a form, or with FILE saves it there as PNG and shows nothing.
''' </summary>
Module Example
    Sub Main(ByVal args() As String)
        Dim bar As New Rbarcode1D()
        bar.BarType = [Enum].Parse(GetType(Rbarcode1D.tbarType), args(0))
        bar.Code = args(1)
        bar.Size = New Size(600, 300)
        If args.Length > 2 Then
            Environment.ExitCode = bar.saveToFile(args(2), "PNG")
        Else
            Dim f As New Form()
            f.ClientSize = bar.Size
            f.Controls.Add(bar)
            Application.Run(f)
        End If
    End Sub
End Module
