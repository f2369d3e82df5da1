' A Windows Forms control that draws one-dimensional barcodes in many symbologies, either on
' screen from OnPaint or into a bitmap through saveToFile. Each property setter stores its value
' in an i-prefixed field and calls Invalidate, so every change triggers a full repaint.
' paintBarcode is the single drawing path: it clears the surface, has CalculatePrintingInfo set
' module widths and bar height, puts the drawing cursor at the margins, runs the one painter
' chosen by BarType, and then lays out the human-readable text. Painters draw by advancing the
' shared cursor paintedPosition and record edge positions and BarcodeChecksum_Digits, which the
' text step reads, so the painter must run before the text code in the same call.
Imports System.ComponentModel
Imports System.Drawing.Imaging


''' <summary>
''' Inherits Control directly and has no child controls; all output comes from paintBarcode, called
''' by OnPaint for the screen and by saveToFile for a bitmap.
''' </summary>
Public Class Rbarcode1D
    Inherits System.Windows.Forms.Control


    ' Variables

    Private Evaluable As Boolean ' Are we running an evaluation version?
    ''' <summary>
    ''' Set by saveToFile around its paint call; while it is True, paintBarcode draws the Demo label
    ''' on every call instead of at random.
    ''' </summary>
    Private Saving As Boolean ' Painting for a file
    ''' <summary>
    ''' Horizontal drawing cursor in pixels. paint_block and paint_postnet_bars advance it by each
    ''' element's width, and after a paint it holds the symbol's right edge, which paintedWidth
    ''' reports.
    ''' </summary>
    Private paintedPosition As Integer 'Position X
    ''' <summary>
    ''' Top of the bars while a painter runs; at the end of paintBarcode it is moved to the bottom
    ''' of the bars or of the text, which paintedHeight reports.
    ''' </summary>
    Private paintedPositionY As Integer 'Position Y
    Private ShowDemo As Boolean ' Show Demo String ?
    ''' <summary>
    ''' Narrow module width, copied from Xsize by CalculatePrintingInfo; pattern digits 1 to 4 are
    ''' multiples of it.
    ''' </summary>
    Private paintedNarrow As Integer ' Width of narrow modules
    ''' <summary>
    ''' Wide module width, Xsize times Nsize; with the defaults 1 × 2 gives 2 pixels.
    ''' </summary>
    Private paintedWide As Integer ' Width of wide modules
    ''' <summary>
    ''' Length of data bars: BarHeight when it is non-zero, otherwise the estimated symbol width
    ''' times Hsize.
    ''' </summary>
    Private paintedBarHeight As Integer ' Height of the painted bars
    ''' <summary>
    ''' Zero means the bar height is derived from the estimated width in CalculatePrintingInfo.
    ''' </summary>
    Private iBarHeight As Integer
    Private iCode As String
    ''' <summary>
    ''' Cleared at the start of each paint; painters that add check characters fill it, and
    ''' paintBarcode falls back to iCode when it is still empty.
    ''' </summary>
    Private BarcodeChecksum_Digits As String ' Text to print (with check characters)
    Private iBartopMargin As Integer
    Private iBarleftMargin As Integer
    Private iBarForeColor As Color = Color.Black ' Color of the bars
    Private iBarBackColor As Color = Color.White ' Background Color
    Private iBarFontColor As Color = Color.Black
    Private iBarFont As Font = New Font(New FontFamily("Arial"), 8)
    Private iBarGuardBarsHeight As Boolean
    ''' <summary>
    ''' When True, the generic text layout places the text above the bars instead of below.
    ''' </summary>
    Private iBarOnTop As Boolean
    Private iBarDrawText As Boolean
    Private iBarType As tbarType ' The type of barcode to generate
    ''' <summary>
    ''' Text drawn over the add-on; cleared each paint and set by the first paintSup2 or paintSup5
    ''' call of that paint.
    ''' </summary>
    Private paintedSupplementText As String
    Private iBarCheckCharacter As Boolean
    ''' <summary>
    ''' Postnet tall bars span this whole height from the bar top; short bars end at the same bottom
    ''' line.
    ''' </summary>
    Private iBarPostnetHeightTallBar As Integer
    Private iBarPostnetHeightShortBar As Integer
    ''' <summary>
    ''' These four fields hold the pixel edges of the left and right digit halves in EAN and UPC
    ''' symbols, recorded around the centre guard so each half's text can be centred under it.
    ''' </summary>
    Private paintedLeftStart As Integer
    Private paintedLeftEnd As Integer
    Private paintedRightStart As Integer
    Private paintedRightEnd As Integer
    ''' <summary>
    ''' Right edge after the end guard. Painters without an end guard leave it 0 and paintBarcode
    ''' then uses the cursor; the generic text is centred between the left margin and this edge.
    ''' </summary>
    Private paintedEndPosition As Integer
    ''' <summary>
    ''' Start and end of the add-on symbol plus its vertical offset, used to centre and place the
    ''' supplement text.
    ''' </summary>
    Private paintedSupStart As Integer
    Private paintedSupEnd As Integer
    Private paintedSupOffset As Integer
    ''' <summary>
    ''' When non-empty, replaces the digits the EAN and UPC painters pass to paintSup2 and
    ''' paintSup5.
    ''' </summary>
    Private iBarSupplement As String ' The Supplement (if any)
    Private iBarguardBars As Boolean
    ''' <summary>
    ''' Extra pixels added to every line paint_block draws; paint_guard sets it only for the
    ''' duration of one guard pattern.
    ''' </summary>
    Private paintedExtraHeight As Integer
    Private iBarExtraHeight As Integer 'Extra Length of the guard bars
    ''' <summary>
    ''' Holds the numeric value of a tUPCESystem as text, "0" or "1".
    ''' </summary>
    Private iBarUPCESystem As String
    Private iBarCODABARStartChar As String
    Private iBarCODABARStopChar As String
    ''' <summary>
    ''' If both supplement flags are set, only the 2-digit add-on is painted because each painter
    ''' tests this flag first.
    ''' </summary>
    Private iBarSupplement2 As Boolean ' Supplement EANUPC 2 Symbols
    Private iBarSupplement5 As Boolean ' Supplement EANUPC 5 Symbols
    Private iBarCode128Set As tCode128Type  ' Character Set
    ''' <summary>
    ''' Narrow module width in pixels; every other width is a multiple of it.
    ''' </summary>
    Private iBarXsize As Integer
    ''' <summary>
    ''' Ratio of wide to narrow modules.
    ''' </summary>
    Private iBarNsize As Integer
    ''' <summary>
    ''' Multiplier of Xsize for the gap between Code 39 characters.
    ''' </summary>
    Private iBarIsize As Integer
    Private iBarHSize As Double
    ''' <summary>
    ''' Estimated symbol width in pixels from CalculatePrintingInfo, read only to derive the bar
    ''' height when BarHeight is 0.
    ''' </summary>
    Private paintedPositionX As Integer
    ''' <summary>
    ''' Gap in pixels between the main symbol's end guard and the add-on.
    ''' </summary>
    Private iSupSeparation As Integer
    ''' <summary>
    ''' paintSup2 and paintSup5 compute the add-on offset as bar height × (1 − this value), so the
    ''' default 1 gives an offset of 0.
    ''' </summary>
    Private iSupHeight As Integer

    ' Patterns
    Private interleaved25() As String
    ''' <summary>
    ''' Tables filled once by InitializeComponents through Split on "ü". Most are flat
    ''' character/pattern pairs searched by getPairPos; the Code 128 tables, the extended maps and
    ''' the parity tables are plain lists indexed directly or searched with getPos.
    ''' </summary>
    Private msi() As String
    Private code93() As String
    Private postnet_pattern() As String
    Private code128_pattern() As String
    Private code128abc() As String
    Private code128subsetB() As String
    Private code128subsetC() As String
    Private EAN13_parity() As String
    Private EAN_right() As String
    Private EAN_leftB() As String
    Private EAN_leftA() As String
    Private UPCE_parity1() As String
    Private UPCE_parity0() As String
    Private code93ext_map() As String
    Private code39ext_map() As String
    Private UPCA_right() As String
    Private UPCA_left() As String
    Private code39() As String
    Private codabar() As String
    Private code11() As String
    Private UPCE_odd() As String
    Private UPCE_even() As String
    Private supplement5_parity() As String

    ''' <summary>
    ''' Counts passed as the size argument of getPairPos or getPos; for the pair tables this is the
    ''' number of pairs, half the array length.
    ''' </summary>
    Private code39_size As Integer
    Private interleaved25_size As Integer
    Private msi_size As Integer
    Private code11_size As Integer
    Private codabar_size As Integer
    Private code93_size As Integer
    Private UPCA_left_size As Integer
    Private postnet_pattern_size As Integer
    Private code128_pattern_size As Integer
    Private code128abc_size As Integer
    Private code128subsetB_size As Integer
    Private code128subsetC_size As Integer
    Private EAN13_parity_size As Integer
    Private EAN_right_size As Integer
    Private EAN_leftB_size As Integer
    Private EAN_leftA_size As Integer
    Private UPCE_parity1_size As Integer
    Private UPCE_parity0_size As Integer
    Private UPCE_odd_size As Integer
    Private UPCE_even_size As Integer
    Private code93ext_map_size As Integer
    Private code39ext_map_size As Integer
    Private UPCA_right_size As Integer

    ' Public enums

    Public Enum tbarType
        BAR39
        BAR39EXT
        INTERLEAVED25
        CODE11
        CODABAR
        MSI
        UPCA
        IND25
        MAT25
        CODE93
        EAN13
        EAN8
        UPCE
        CODE128
        CODE93EXT
        POSTNET
        EAN128
    End Enum
    ''' <summary>
    ''' Its numeric value, stored as text in iBarUPCESystem, chooses between UPCE_parity0 and
    ''' UPCE_parity1 in paintUPCE.
    ''' </summary>
    Public Enum tUPCESystem
        cSystem0
        cSystem1
    End Enum
    ''' <summary>
    ''' In ipaint_code128 this picks the start pattern, the lookup table and the starting checksum
    ''' of 103, 104 or 105.
    ''' </summary>
    Public Enum tCode128Type
        code128A
        code128B
        code128C
    End Enum


    ' Properties

    <Category("Appearance"), Description("Background color of the barcode")> Property BarBackColor() As System.Drawing.Color
        Get
            BarBackColor = iBarBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            iBarBackColor = Value
            ' Like every setter in this class, it calls Invalidate so that OnPaint redraws the
            ' whole symbol with the new value.
            Invalidate()
        End Set
    End Property

    <Description("Color of the modules (bars)"), Category("Appearance")> Property BarForeColor() As System.Drawing.Color
        Get
            BarForeColor = iBarForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            iBarForeColor = Value
            Invalidate()
        End Set
    End Property

    <Description("Top margin (in pixels)"), Category("Format")> Property BartopMargin() As Integer
        Get
            BartopMargin = iBartopMargin
        End Get
        Set(ByVal Value As Integer)
            iBartopMargin = Value
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Left margin (in pixels)")> Property BarleftMargin() As Integer
        Get
            BarleftMargin = iBarleftMargin
        End Get
        Set(ByVal Value As Integer)
            iBarleftMargin = Value
            Invalidate()
        End Set
    End Property

    <Category("Data"), Description("Value to be encoded")> Property Code() As String
        Get
            Code = iCode
        End Get
        Set(ByVal Value As String)
            ' Stored without validation; painters skip or fail on characters absent from their
            ' tables, and the EAN and UPC painters may append a check digit to this field while
            ' painting.
            iCode = Value

            Invalidate()

        End Set
    End Property

    ''' <summary>
    ''' Zero makes CalculatePrintingInfo derive the height from the estimated width and Hsize.
    ''' </summary>
    <Category("Format"), Description("Height of the modules (bars) in pixels")> Property BarHeight() As Integer
        Get
            BarHeight = iBarHeight
        End Get
        Set(ByVal Value As Integer)
            iBarHeight = Value
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Barcoding symbology to use")> Public Property BarType() As tbarType
        Get
            BarType = iBarType
        End Get


        Set(ByVal Value As tbarType)
            iBarType = Value
            Invalidate()
        End Set

    End Property

    <Category("Format"), Description("Height of Tall bars in Postnet symbols")> Property BarPostnetHeightTallBar() As Integer
        Get
            BarPostnetHeightTallBar = iBarPostnetHeightTallBar
        End Get
        Set(ByVal Value As Integer)
            iBarPostnetHeightTallBar = Value
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Height of short bars in Postnet symbols")> Property BarPostnetHeightShortBar() As Integer
        Get
            BarPostnetHeightShortBar = iBarPostnetHeightShortBar
        End Get
        Set(ByVal Value As Integer)
            iBarPostnetHeightShortBar = Value
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Additional length (in pixels) of the bar guards in EAN codes")> Property BarExtraHeight() As Integer
        Get
            BarExtraHeight = iBarExtraHeight
        End Get
        Set(ByVal Value As Integer)
            iBarExtraHeight = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The spacing in paint_code39 falls back to 1 pixel when Isize × Xsize is 0, but all other
    ''' widths scale with this value directly.
    ''' </summary>
    <Category("Format"), Description("Size of modules (bar's width) in pixels")> Public Property Xsize() As Integer
        Get
            Xsize = iBarXsize
        End Get
        Set(ByVal Value As Integer)
            iBarXsize = Value
            Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' Used only when BarHeight is 0: an estimated width of 150 pixels with 0.45 gives CInt(67.5) =
    ''' 68, since CInt rounds halves to the even integer.
    ''' </summary>
    <Category("Format"), Description("Height of modules (bars) as multiplier of the length of the code")> Property Hsize() As Double
        Get
            Hsize = iBarHSize
        End Get
        Set(ByVal Value As Double)
            iBarHSize = Value
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Space between modules (bars) as multiplier of Isize")> Property Isize() As Integer
        Get
            Isize = iBarIsize
        End Get
        Set(ByVal Value As Integer)
            iBarIsize = Value
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Width of wide modules (bars), as multiplier of Isize")> Property Nsize() As Integer
        Get
            Nsize = iBarNsize
        End Get
        Set(ByVal Value As Integer)
            iBarNsize = Value
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Distance between main code and the supplement")> Property BarSupSeparation() As Integer
        Get
            BarSupSeparation = iSupSeparation
        End Get
        Set(ByVal Value As Integer)
            iSupSeparation = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Held as an Integer, so with the offset formula bar height × (1 − value) the value 1 gives
    ''' offset 0 and 0 gives a full bar height.
    ''' </summary>
    <Category("Format"), Description("Height the supplement")> Property BarSupHeight() As Integer
        Get
            BarSupHeight = iSupHeight
        End Get
        Set(ByVal Value As Integer)
            iSupHeight = Value
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Code 128 character set")> Public Property BarCode128Set() As tCode128Type
        Get
            BarCode128Set = iBarCode128Set
        End Get
        Set(ByVal Value As tCode128Type)
            iBarCode128Set = Value

            Invalidate()

        End Set
    End Property


    ''' <summary>
    ''' Exposed as text but stored as a Boolean: the setter uses CBool, which accepts "True",
    ''' "False" or a number and throws on other text; the getter returns "True" or "False".
    ''' </summary>
    <Category("Format"), Description("A 2 digits supplement for EAN codes")> Public Property BarUPCEANSupplement2() As String
        Get
            BarUPCEANSupplement2 = CStr(iBarSupplement2)
        End Get
        Set(ByVal Value As String)
            iBarSupplement2 = CBool(Value)
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("A 5 digits supplement for EAN codes")> Public Property BarUPCEANSupplement5() As String
        Get
            BarUPCEANSupplement5 = CStr(iBarSupplement5)
        End Get
        Set(ByVal Value As String)
            iBarSupplement5 = CBool(Value)
            Invalidate()
        End Set
    End Property

    <Category("Format"), Description("Stop character of codabar symbols")> Public Property BarCODABARStopChar() As String
        Get
            BarCODABARStopChar = iBarCODABARStopChar
        End Get
        Set(ByVal Value As String)
            iBarCODABARStopChar = Value
            Invalidate()
        End Set
    End Property
    <Category("Format"), Description("Start character of codabar symbols")> Public Property BarCODABARStartChar() As String
        Get
            BarCODABARStartChar = iBarCODABARStartChar
        End Get
        Set(ByVal Value As String)
            iBarCODABARStartChar = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Round-trips through text: setting cSystem1 stores "1" and the getter converts it back with
    ''' CInt.
    ''' </summary>
    <Category("Format"), Description("UPC System")> Public Property BarUPCESytem() As tUPCESystem
        Get
            BarUPCESytem = CInt(iBarUPCESystem)
        End Get
        Set(ByVal Value As tUPCESystem)
            iBarUPCESystem = CStr(Value)
            Invalidate()
        End Set
    End Property
    <Category("Format"), Description("Supplement")> Public Property BarSupplement() As String
        Get
            BarSupplement = iBarSupplement
        End Get
        Set(ByVal Value As String)
            iBarSupplement = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Affects only the generic text layout; the EAN, UPC and Postnet layouts ignore it.
    ''' </summary>
    <Description("Paint value on the top of the barcode?"), Category("Appearance")> Public Property BarTextOnTop() As Boolean
        Get
            BarTextOnTop = iBarOnTop
        End Get
        Set(ByVal Value As Boolean)
            iBarOnTop = Value
            Invalidate()
        End Set
    End Property
    <Description("Paint value as text?"), Category("Appearance")> Public Property BarDrawText() As Boolean
        Get
            BarDrawText = iBarDrawText
        End Get
        Set(ByVal Value As Boolean)
            iBarDrawText = Value
            Invalidate()
        End Set
    End Property
    <Description("Color of the text"), Category("Appearance")> Public Property BarFontColor() As System.Drawing.Color
        Get
            BarFontColor = iBarFontColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            iBarFontColor = Value
            Invalidate()
        End Set
    End Property
    <Description("Font of the text"), Category("Appearance")> Public Property BarFont() As Font
        Get
            BarFont = iBarFont
        End Get
        Set(ByVal Value As Font)
            iBarFont = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Also changes the width estimates and whether the EAN and UPC painters append a missing check
    ''' digit to Code.
    ''' </summary>
    <Description("Add checksum character?"), Category("Format")> Public Property BarCheckCharacter() As Boolean
        Get
            BarCheckCharacter = iBarCheckCharacter
        End Get
        Set(ByVal Value As Boolean)
            iBarCheckCharacter = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Only selects the split EAN and UPC text layouts in paintBarcode; guard bars are drawn
    ''' whatever its value.
    ''' </summary>
    <Description("Add guard bars?"), Category("Format")> Public Property BarguardBars() As Boolean
        Get
            BarguardBars = iBarguardBars
        End Get
        Set(ByVal Value As Boolean)
            iBarguardBars = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Tables and defaults are set before any paint can happen, since the painters index the tables
    ''' unconditionally.
    ''' </summary>
    Public Sub New() ' Constructor
        InitializeComponents()


    End Sub

    ''' <summary>
    ''' The pattern tables are flat arrays of pairs: the character at 2·i and its pattern at
    ''' 2·i+1. This searches the even slots only and returns the pair index i, or -1 if the
    ''' character is absent. pairCount is the number of pairs, not the array length. For the digit
    ''' tables the pair index equals the digit value, and the checksum code relies on that.
    ''' </summary>
    Private Function getPairPos(ByVal pairs() As String, ByVal pairCount As Integer, ByVal key As String) As Object
        Dim i As Integer

        getPairPos = -1

        ' Testing only the even slots keeps a pattern string in an odd slot from ever matching a
        ' key.
        For i = 0 To pairCount - 1
            If pairs(i * 2) = key Then
                getPairPos = i
                Exit Function
            End If

        Next

    End Function

    ''' <summary>
    ''' Linear search of a plain list returning the first index of key, or -1. For Code 128 the
    ''' index is the symbol value, used both to pick code128_pattern and as the checksum term.
    ''' </summary>
    Private Function getPos(ByVal values() As String, ByVal count As Integer, ByVal key As String) As Integer

        Dim i As Integer

        getPos = -1
        For i = 0 To count - 1
            If values(i) = key Then
                getPos = i
                Exit Function
            End If
        Next


    End Function
    ''' <summary>
    ''' Returns the index of the first character below a space at or after pos. If there is
    ''' none, it returns 9999, which works as a "never" value when compared with
    ''' findNextLowercase.
    ''' </summary>
    Private Function findNextControlChar(ByVal s As String, ByVal pos As Integer) As Integer
        Dim i As Integer

        For i = pos To Len(s) - 1
            ' Any character sorting below a space, codes 0 to 31, counts as a control character.
            If Me.substr(s, i, 1) < " " Then

                findNextControlChar = i
                Exit Function
            End If
        Next i
        findNextControlChar = 9999

    End Function

    ''' <summary>
    ''' Weights digits 3, 1, 3, ... starting from the rightmost and returns what brings the total to
    ''' a multiple of 10. For "12345678901" the odd positions from the right (1, 9, 7, 5, 3, 1) sum
    ''' to 26 and the rest (0, 8, 6, 4, 2) to 20, so 26 × 3 + 20 = 98, 98 mod 10 = 8 and the check
    ''' is "2".
    ''' </summary>
    Private Function eanCheckDigit(ByVal s As String) As String
        Dim i, j As Integer
        Dim odd As Boolean
        Dim s1 As Integer
        Dim s2 As Integer

        odd = True
        s1 = 0
        s2 = 0
        For i = Len(s) - 1 To 0 Step -1
            If (odd) Then
                ' Asc of the character minus Asc("0") turns a digit character into its value.
                s1 = s1 + Asc(Me.substr(s, i, 1)) - Asc(CStr(0))
            Else
                s2 = s2 + Asc(Me.substr(s, i, 1)) - Asc(CStr(0))
            End If
            odd = Not odd

        Next

        s2 = s1 * 3 + s2
        j = s2 Mod 10
        ' A remainder of 0 keeps the check at 0 rather than 10.
        If (j <> 0) Then j = 10 - j
        eanCheckDigit = "" & j
    End Function
    Public Sub InitializeComponents()
        Me.Size = New System.Drawing.Size(200, 200)

        ShowDemo = False
        iBarGuardBarsHeight = False

        ' code39
        code39 = Split("0ünnnwwnwnnü1üwnnwnnnnwü2ünnwwnnnnwü3üwnwwnnnnnü4ünnnwwnnnwü5üwnnwwnnnnü6ünnwwwnnnnü7ünnnwnnwnwü8üwnnwnnwnnü9ünnwwnnwnnüAüwnnnnwnnwüBünnwnnwnnwüCüwnwnnwnnnüDünnnnwwnnwüEüwnnnwwnnnüFünnwnwwnnnüGünnnnnwwnwüHüwnnnnwwnnüIünnwnnwwnnüJünnnnwwwnnüKüwnnnnnnwwüLünnwnnnnwwüMüwnwnnnnwnüNünnnnwnnwwüOüwnnnwnnwnüPünnwnwnnwnüQünnnnnnwwwüRüwnnnnnwwnüSünnwnnnwwnüTünnnnwnwwnüUüwwnnnnnnwüVünwwnnnnnwüWüwwwnnnnnnüXünwnnwnnnwüYüwwnnwnnnnüZünwwnwnnnnü-ünwnnnnwnwü.üwwnnnnwnnü ünwwnnnwnnü$ünwnwnwnnnü/ünwnwnnnwnü+ünwnnnwnwnü%ünnnwnwnwnü*ünwnnwnwnn", "ü", -1, CompareMethod.Binary)
        code39_size = 44
        ' 2 of 5
        interleaved25 = Split("0ünnwwnü1üwnnnwü2ünwnnwü3üwwnnnü4ünnwnwü5üwnwnnü6ünwwnnü7ünnnwwü8üwnnwnü9ünwnwn", "ü", -1, CompareMethod.Binary)
        interleaved25_size = 10
        msi = Split("0ünwnwnwnwü1ünwnwnwwnü2ünwnwwnnwü3ünwnwwnwnü4ünwwnnwnwü5ünwwnnwwnü6ünwwnwnnwü7ünwwnwnwnü8üwnnwnwnwü9üwnnwnwwn", "ü", -1, CompareMethod.Binary)
        msi_size = 10
        code11 = Split("0ünnnnwü1üwnnnwü2ünwnnwü3üwwnnnü4ünnwnwü5üwnwnnü6ünwwnnü7ünnnwwü8üwnnwnü9üwnnnnü-ünnwnn", "ü", -1, CompareMethod.Binary)
        code11_size = 11
        codabar = Split("0ünnnnnwwü1ünnnnwwnü2ünnnwnnwü3üwwnnnnnü4ünnwnnwnü5üwnnnnwnü6ünwnnnnwü7ünwnnwnnü8ünwwnnnnü9üwnnwnnnü-ünnnwwnnü$ünnwwnnnü:üwnnnwnwü/üwnwnnnwü.üwnwnwnnü+ünnwnwnwüAünnwwnwnüBünwnwnnwüCünnnwnwwüDünnnwwwn", "ü", -1, CompareMethod.Binary)
        codabar_size = 20
        ' Code93
        code93 = Split("0ü131112ü1ü111213ü2ü111312ü3ü111411ü4ü121113ü5ü121212ü6ü121311ü7ü111114ü8ü131211ü9ü141111üAü211113üBü211212üCü211311üDü221112üEü221211üFü231111üGü112113üHü112212üIü112311üJü122112üKü132111üLü111123üMü111222üNü111321üOü121122üPü131121üQü212112üRü212211üSü211122üTü211221üUü221121üVü222111üWü112122üXü112221üYü122121üZü123111ü-ü121131ü.ü311112ü ü311211ü$ü321111ü/ü112131ü+ü113121ü%ü211131ü_1ü121221ü_2ü312111ü_3ü311121ü_4ü122211", "ü", -1, CompareMethod.Binary)
        code93_size = 47
        ' UPC-A
        UPCA_left = Split("0ü3211ü1ü2221ü2ü2122ü3ü1411ü4ü1132ü5ü1231ü6ü1114ü7ü1312ü8ü1213ü9ü3112", "ü", -1, CompareMethod.Binary)
        UPCA_left_size = 10
        UPCA_right = Split("0ü3211ü1ü2221ü2ü2122ü3ü1411ü4ü1132ü5ü1231ü6ü1114ü7ü1312ü8ü1213ü9ü3112", "ü", -1, CompareMethod.Binary)
        UPCA_right_size = 10
        ' UPC-E
        UPCE_odd = Split("0ü3211ü1ü2221ü2ü2122ü3ü1411ü4ü1132ü5ü1231ü6ü1114ü7ü1312ü8ü1213ü9ü3112", "ü", -1, CompareMethod.Binary)
        UPCE_odd_size = 10
        UPCE_even = Split("0ü1123ü1ü1222ü2ü2212ü3ü1141ü4ü2311ü5ü1321ü6ü4111ü7ü2131ü8ü3121ü9ü2113", "ü", -1, CompareMethod.Binary)
        UPCE_even_size = 10
        ' Full ASCII
        code39ext_map = Split("%Uü$Aü$Bü$Cü$Dü$Eü$Fü$Gü$Hü$Iü$Jü$Kü$Lü$Mü$Nü$Oü$Pü$Qü$Rü$Sü$Tü$Uü$Vü$Wü$Xü$Yü$Zü%Aü%Bü%Cü%Dü%Eü ü/Aü/Bü/Cü/Dü/Eü/Fü/Gü/Hü/Iü/Jü/Kü/Lü-ü.ü/Oü0ü1ü2ü3ü4ü5ü6ü7ü8ü9ü/Zü%Fü%Gü%Hü%Iü%Jü%VüAüBüCüDüEüFüGüHüIüJüKüLüMüNüOüPüQüRüSüTüUüVüWüXüYüZü%Kü%Lü%Mü%Nü%Oü%Wü+Aü+Bü+Cü+Dü+Eü+Fü+Gü+Hü+Iü+Jü+Kü+Lü+Mü+Nü+Oü+Pü+Qü+Rü+Sü+Tü+Uü+Vü+Wü+Xü+Yü+Zü%Pü%Qü%Rü%Sü%T", "ü", -1, CompareMethod.Binary)
        code39ext_map_size = 128
        code93ext_map = Split("_2Uü_1Aü_1Bü_1Cü_1Dü_1Eü_1Fü_1Gü_1Hü_1Iü_1Jü_1Kü_1Lü_1Mü_1Nü_1Oü_1Pü_1Qü_1Rü_1Sü_1Tü_1Uü_1Vü_1Wü_1Xü_1Yü_1Zü_2Aü_2Bü_2Cü_2Dü_2Eü ü_3Aü_3Bü_3Cü_3Dü_3Eü_3Fü_3Gü_3Hü_3Iü_3Jü_3Kü_3Lü-ü.ü_3Oü0ü1ü2ü3ü4ü5ü6ü7ü8ü9ü_3Zü_2Fü_2Gü_2Hü_2Iü_2Jü_2VüAüBüCüDüEüFüGüHüIüJüKüLüMüNüOüPüQüRüSüTüUüVüWüXüYüZü_2Kü_2Lü_2Mü_2Nü_2Oü_2Wü_4Aü_4Bü_4Cü_4Dü_4Eü_4Fü_4Gü_4Hü_4Iü_4Jü_4Kü_4Lü_4Mü_4Nü_4Oü_4Pü_4Qü_4Rü_4Sü_4Tü_4Uü_4Vü_4Wü_4Xü_4Yü_4Zü_2Pü_2Qü_2Rü_2Sü_2T", "ü", -1, CompareMethod.Binary)
        code93ext_map_size = 128
        UPCE_parity0 = Split("EEEOOOüEEOEOOüEEOOEOüEEOOOEüEOEEOOüEOOEEOüEOOOEEüEOEOEOüEOEOOEüEOOEOE", "ü", -1, CompareMethod.Binary)
        UPCE_parity0_size = 10
        UPCE_parity1 = Split("OOOEEEüOOEOEEüOOEEOEüOOEEEOüOEOOEEüOEEOOEüOEEEOOüOEOEOEüOEOEEOüOEEOEO", "ü", -1, CompareMethod.Binary)
        UPCE_parity1_size = 10
        ' EAN
        EAN_leftA = Split("0ü3211ü1ü2221ü2ü2122ü3ü1411ü4ü1132ü5ü1231ü6ü1114ü7ü1312ü8ü1213ü9ü3112", "ü", -1, CompareMethod.Binary)
        EAN_leftA_size = 10
        EAN_leftB = Split("0ü1123ü1ü1222ü2ü2212ü3ü1141ü4ü2311ü5ü1321ü6ü4111ü7ü2131ü8ü3121ü9ü2113", "ü", -1, CompareMethod.Binary)
        EAN_leftB_size = 10
        EAN_right = Split("0ü3211ü1ü2221ü2ü2122ü3ü1411ü4ü1132ü5ü1231ü6ü1114ü7ü1312ü8ü1213ü9ü3112", "ü", -1, CompareMethod.Binary)
        EAN_right_size = 10
        EAN13_parity = Split("AAAAAüABABBüABBABüABBBAüBAABBüBBAABüBBBAAüBABABüBABBAüBBABA", "ü", -1, CompareMethod.Binary)
        EAN13_parity_size = 10
        supplement5_parity = Split("EEOOOüEOEOOüEOOEOüEOOOEüOEEOOüOOEEOüOOOEEüOEOEOüOEOOEüOOEOE", "ü", -1, CompareMethod.Binary)
        ' Code128
        code128_pattern = Split("212222ü222122ü222221ü121223ü121322ü131222ü122213ü122312ü132212ü221213ü221312ü231212ü112232ü122132ü122231ü113222ü123122ü123221ü223211ü221132ü221231ü213212ü223112ü312131ü311222ü321122ü321221ü312212ü322112ü322211ü212123ü212321ü232121ü111323ü131123ü131321ü112313ü132113ü132311ü211313ü231113ü231311ü112133ü112331ü132131ü113123ü113321ü133121ü313121ü211331ü231131ü213113ü213311ü213131ü311123ü311321ü331121ü312113ü312311ü332111ü314111ü221411ü431111ü111224ü111422ü121124ü121421ü141122ü141221ü112214ü112412ü122114ü122411ü142112ü142211ü241211ü221114ü413111ü241112ü134111ü111242ü121142ü121241ü114212ü124112ü124211ü411212ü421112ü421211ü212141ü214121ü412121ü111143ü111341ü131141ü114113ü114311ü411113ü411311ü113141ü114131ü311141ü411131", "ü", -1, CompareMethod.Binary)
        code128_pattern_size = 103
        code128abc = Split(" ü!ü""ü#ü$ü%ü&ü'ü(ü)ü*ü+ü,ü-ü.ü/ü0ü1ü2ü3ü4ü5ü6ü7ü8ü9ü:ü;ü<ü=ü>ü?ü@üAüBüCüDüEüFüGüHüIüJüKüLüMüNüOüPüQüRüSüTüUüVüWüXüYüZü[ü\ü]ü^ü_ü" & Chr(0) & "ü" & Chr(1) & "ü" & Chr(2) & "ü" & Chr(3) & "ü" & Chr(4) & "ü" & Chr(5) & "ü" & Chr(6) & "ü" & Chr(7) & "ü" & Chr(8) & "ü" & Chr(9) & "ü" & Chr(10) & "ü" & Chr(11) & "ü" & Chr(12) & "ü" & Chr(13) & "ü" & Chr(14) & "ü" & Chr(15) & "ü" & Chr(16) & "ü" & Chr(17) & "ü" & Chr(18) & "ü" & Chr(19) & "ü" & Chr(20) & "ü" & Chr(21) & "ü" & Chr(22) & "ü" & Chr(23) & "ü" & Chr(24) & "ü" & Chr(25) & "ü" & Chr(26) & "ü" & Chr(27) & "ü" & Chr(28) & "ü" & Chr(29) & "ü" & Chr(30) & "ü" & Chr(31) & "ü_96ü_97ü_98ü_99ü_100ü_101ü_102", "ü", -1, CompareMethod.Binary)
        code128abc_size = 103
        code128subsetB = Split(" ü!ü""ü#ü$ü%ü&ü'ü(ü)ü*ü+ü,ü-ü.ü/ü0ü1ü2ü3ü4ü5ü6ü7ü8ü9ü:ü;ü<ü=ü>ü?ü@üAüBüCüDüEüFüGüHüIüJüKüLüMüNüOüPüQüRüSüTüUüVüWüXüYüZü[ü\ü]ü^ü_ü`üaübücüdüeüfügühüiüjükülümünüoüpüqürüsütüuüvüwüxüyüzü{ü|ü}ü~ü_95ü_96ü_97ü_98ü_99ü_100ü_101ü_102", "ü", -1, CompareMethod.Binary)
        code128subsetB_size = 103
        code128subsetC = Split("00ü01ü02ü03ü04ü05ü06ü07ü08ü09ü10ü11ü12ü13ü14ü15ü16ü17ü18ü19ü20ü21ü22ü23ü24ü25ü26ü27ü28ü29ü30ü31ü32ü33ü34ü35ü36ü37ü38ü39ü40ü41ü42ü43ü44ü45ü46ü47ü48ü49ü50ü51ü52ü53ü54ü55ü56ü57ü58ü59ü60ü61ü62ü63ü64ü65ü66ü67ü68ü69ü70ü71ü72ü73ü74ü75ü76ü77ü78ü79ü80ü81ü82ü83ü84ü85ü86ü87ü88ü89ü90ü91ü92ü93ü94ü95ü96ü97ü98ü99ü_100ü_101ü_102", "ü", -1, CompareMethod.Binary)
        code128subsetC_size = 103
        ' Postnet
        postnet_pattern = Split("0ü11000ü1ü00011ü2ü00101ü3ü00110ü4ü01001ü5ü01010ü6ü01100ü7ü10001ü8ü10010ü9ü10100", "ü", -1, CompareMethod.Binary)
        postnet_pattern_size = 10

        ' defaults
        Evaluable = True
        Saving = False
        paintedNarrow = 1
        paintedPosition = 0
        paintedPositionY = 0
        iBarleftMargin = 10
        iBartopMargin = 10
        iBarType = tbarType.BAR39
        iBarPostnetHeightTallBar = 20
        iBarPostnetHeightShortBar = 10
        iBarguardBars = True
        iBarUPCESystem = CStr(1)
        iBarCODABARStartChar = "A"
        iBarCODABARStopChar = "B"
        iBarSupplement2 = False
        iBarSupplement5 = False
        iBarCode128Set = tCode128Type.code128B
        iBarCheckCharacter = True
        iBarXsize = 1
        iBarNsize = 2
        iBarIsize = 1
        iBarHSize = 0.45
        paintedPositionX = 0
        iSupSeparation = 10
        iSupHeight = 1
        iBarExtraHeight = 10

        Randomize()
        iCode = "123456789012"
        iBarDrawText = True

    End Sub
    ''' <summary>
    ''' Draws size1 adjacent one-pixel vertical lines at the cursor when isBar is set, then advances
    ''' the cursor by size1 either way; spaces are simply skipped pixels over the background that
    ''' paintBarcode cleared. Each line runs from barTop over paintedBarHeight + paintedExtraHeight
    ''' pixels: height 60 with extra 10 gives lines from barTop to barTop + 69.
    ''' </summary>
    Private Sub paint_block(ByVal g As Graphics, ByVal size1 As Integer, ByVal isBar As Boolean, ByVal barTop As Integer)


        Dim i As Integer
        Dim barPen As Pen
        Dim point1 As PointF
        Dim point2 As PointF
        If (isBar) Then
            For i = 0 To size1 - 1
                barPen = New Pen(iBarForeColor, 1)
                point1 = New PointF(paintedPosition + i, barTop)
                point2 = New PointF(paintedPosition + i, barTop + paintedBarHeight - 1 + paintedExtraHeight)
                g.DrawLine(barPen, point1, point2)
                barPen.Dispose()
            Next
        End If
        ' Advancing after drawing keeps consecutive blocks flush with no gap between them.
        paintedPosition = paintedPosition + size1
    End Sub
    Public Sub setSize(ByVal w As Integer, ByVal h As Integer)
        Me.Height = h
        Me.Width = w
    End Sub
    ''' <summary>
    ''' Renders into a new bitmap of the control's size and writes it only when fformat is exactly
    ''' "JPEG", "GIF" or "PNG"; any other string paints but saves nothing. Returns 0 on success, or
    ''' Err.Number when a step after On Error fails.
    ''' </summary>
    Public Function saveToFile(ByVal filename As String, ByVal fformat As String) As Integer
        Dim g As Graphics
        Dim m_Bitmap As Bitmap
        m_Bitmap = New Bitmap(Me.Size.Width, Me.Size.Height)
        g = Graphics.FromImage(m_Bitmap)
        On Error GoTo L1
        ' Cleared so paintBarcode does not open its message box while rendering for the file.
        Evaluable = False
        ' Makes paintBarcode draw the Demo label unconditionally for this render.
        Saving = True
        ' Drawing starts at the margins, so a symbol wider than the control's Size is cut off at
        ' the bitmap edge.
        paintBarcode(g)
        If fformat = "JPEG" Then m_Bitmap.Save(filename, ImageFormat.Jpeg)
        If fformat = "GIF" Then m_Bitmap.Save(filename, ImageFormat.Gif)
        If fformat = "PNG" Then m_Bitmap.Save(filename, ImageFormat.Png)
        Saving = False


        g.Dispose()
        m_Bitmap.Dispose()
L0:
        Exit Function
L1:
        ' Returns the error number and resumes at L0 to leave the function.
        saveToFile = Err.Number
        Resume L0
    End Function
    ''' <summary>
    ''' Draws one bar per character of bars: "1" is tall from barTop, "0" is short and shares the
    ''' same bottom line, and any other character draws nothing but still takes its space. Each bar
    ''' is one line from x to x + narrow − 1, and the cursor then moves narrow + wide pixels, 3 with
    ''' the defaults.
    ''' </summary>
    Private Sub paint_postnet_bars(ByVal g As Graphics, ByVal bars As String, ByVal barTop As Integer)


        Dim i As Integer
        Dim t As String
        Dim shortBar As Integer
        Dim tallBar As Integer
        Dim pen1 As Pen
        Dim point1 As Object
        Dim point2 As Object
        Dim pen2 As Pen
        Dim point3 As Object
        Dim point4 As Object

        shortBar = iBarPostnetHeightShortBar
        tallBar = iBarPostnetHeightTallBar
        For i = 1 To Len(bars)
            t = substr(bars, i - 1, 1)
            If (t = "0") Then
                pen1 = New Pen(iBarForeColor, 1)
                ' The short bar starts tallBar − shortBar below barTop; with 20 and 10 it starts
                ' 10 pixels down, so both kinds end at barTop + 19.
                point1 = New PointF(paintedPosition, barTop + (tallBar - shortBar))
                point2 = New PointF(paintedPosition + paintedNarrow - 1, barTop + tallBar - 1)
                g.DrawLine(pen1, point1, point2)
                pen1.Dispose()
            End If
            If (t = "1") Then
                pen2 = New Pen(iBarForeColor, 1)
                point3 = New PointF(paintedPosition, barTop)
                point4 = New PointF(paintedPosition + paintedNarrow - 1, barTop + tallBar - 1)
                g.DrawLine(pen2, point3, point4)
                pen2.Dispose()
            End If
            ' Narrow for the bar itself plus wide for the gap after it.
            paintedPosition = paintedPosition + paintedNarrow
            paintedPosition = paintedPosition + paintedWide
        Next
    End Sub

    ''' <summary>
    ''' Frames the digits with a tall bar on each side and can append a check digit. In
    ''' postnet_pattern a digit's pair index is its value, so the checksum base is the digit sum;
    ''' the check brings it to a multiple of 10. For "12345" the sum is 15, 15 mod 10 = 5, and the
    ''' check is 10 − 5 = 5.
    ''' </summary>
    Private Sub paint_postnet(ByVal g As Graphics)

        Dim newChar As String
        Dim lchecksum As Integer
        Dim chars As String
        Dim i As Integer
        Dim position1 As Integer
        Dim checksum As Integer
        position1 = 0
        checksum = 0
        ' Get chars to print
        chars = iCode

        ' Leading frame bar, before any digit.
        paint_postnet_bars(g, "1", paintedPositionY)

        For i = Len(iCode) - 1 To 0 Step -1
            newChar = "" & substr(iCode, i, 1)
            ' A character not in the table adds -1 to the sum.
            checksum = checksum + getPairPos(postnet_pattern, postnet_pattern_size, newChar)
        Next
        lchecksum = checksum Mod 10
        If (lchecksum <> 0) Then lchecksum = 10 - lchecksum
        If (iBarCheckCharacter) Then
            chars = chars & CStr(lchecksum)
        End If
        For i = 0 To Len(chars) - 1
            newChar = "" & substr(chars, i, 1)
            ' Every character must be a digit: otherwise position1 is -1 and the pattern index -1
            ' is outside the array.
            position1 = getPairPos(postnet_pattern, postnet_pattern_size, newChar)
            paint_postnet_bars(g, postnet_pattern(position1 * 2 + 1), paintedPositionY)
        Next
        paint_postnet_bars(g, "1", paintedPositionY)
    End Sub

    ''' <summary>
    ''' Pairs digits so that the first of each pair sets the five bar widths and the second the five
    ''' space widths, between a start and an end pattern. The encoded count must be even, so a
    ''' leading "0" is added when Code has an even length and a check follows, or an odd length and
    ''' no check: "1234" with a check becomes "01234", and the check makes six digits.
    ''' </summary>
    Private Sub paint_interleaved25(ByVal g As Graphics)

        Dim ichar1 As String
        Dim ichar2 As String
        Dim j As Integer
        Dim chars As String
        Dim odd As Boolean
        Dim i As Integer
        Dim k As Integer
        Dim position1 As Integer
        Dim position2 As Integer
        position1 = 0
        position2 = 0
        ichar1 = ""
        ichar2 = ""
        ' Get chars to print
        chars = iCode


        paint_pattern(g, "bwbw", "nnnn")
        If (Len(iCode) Mod 2 = 0 And iBarCheckCharacter) Then
            chars = "0" & iCode
        End If
        If (Len(iCode) Mod 2 = 1 And Not iBarCheckCharacter) Then
            chars = "0" & iCode
        End If
        Dim s1 As Integer = 0
        Dim s2 As Integer = 0
        odd = True
        For i = Len(chars) - 1 To 0 Step -1
            ichar1 = "" & substr(chars, i, 1)
            If (odd) Then
                ' Pair index equals digit value, so these lines sum digit values, weighted 3 and 1
                ' alternately from the right as in eanCheckDigit.
                s1 = s1 + getPairPos(interleaved25, interleaved25_size, ichar1)
            Else
                s2 = s2 + getPairPos(interleaved25, interleaved25_size, ichar1)
            End If
            odd = Not odd

        Next

        ' For "01234": from the right, 4 + 2 + 0 = 6 and 3 + 1 = 4, so 6 × 3 + 4 = 22, 22 mod 10 =
        ' 2 and the check is 8, giving "012348".
        j = s1 * 3 + s2
        j = j Mod 10
        If (j <> 0) Then j = 10 - j
        If (iBarCheckCharacter) Then
            chars = chars & CStr(j)
        End If
        ' Steps two digits at a time; the padding above makes the length even, so i + 1 always
        ' lies inside chars.
        For i = 0 To Len(chars) - 1 Step 2
            ichar1 = "" & substr(chars, i, 1)
            ichar2 = "" & substr(chars, i + 1, 1)
            position1 = getPairPos(interleaved25, interleaved25_size, ichar1)
            position2 = getPairPos(interleaved25, interleaved25_size, ichar2)
            For k = 0 To 4
                paint_pattern(g, "b", "" & substr(interleaved25(position1 * 2 + 1), k, 1))
                paint_pattern(g, "w", "" & substr(interleaved25(position2 * 2 + 1), k, 1))
            Next

        Next
        paint_pattern(g, "bwb", "wnn")
        ' Stores the padded digits with their check, so the text under the bars matches what was
        ' encoded.
        BarcodeChecksum_Digits = chars
    End Sub

    ''' <summary>
    ''' Draws each digit's five-element pattern as bars only, each followed by a wide space, between
    ''' fixed start and stop patterns, and appends a computed digit when check characters are on.
    ''' </summary>
    Private Sub paint_ind25(ByVal g As Graphics)

        Dim ichar1 As String
        Dim lchecksum As Integer
        Dim chars As String
        Dim odd As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim position1 As Integer
        Dim checksum As Integer
        position1 = 0
        checksum = 0
        ' Get chars to print
        chars = iCode


        paint_pattern(g, "bwbwbw", "wwwwnw")
        Dim s1 As Integer = 0
        Dim s2 As Integer = 0
        odd = True
        Dim lastIndex As Integer
        Dim patternLength As Integer
        For i = Len(chars) - 1 To 0 Step -1
            ichar1 = "" & substr(chars, i, 1)
            If (odd) Then
                s1 = s1 + Asc(getPairPos(interleaved25, interleaved25_size, ichar1)) - 48
            Else
                s2 = s2 + Asc(getPairPos(interleaved25, interleaved25_size, ichar1)) - 48
            End If
            odd = Not odd

        Next

        lchecksum = s1 * 3 + s2
        lchecksum = lchecksum Mod 10
        If (lchecksum <> 0) Then lchecksum = 10 - lchecksum
        If (iBarCheckCharacter) Then
            chars = chars & CStr(lchecksum)
        End If


        lastIndex = Len(chars) - 1
        For i = 0 To lastIndex
            ichar1 = "" & substr(chars, i, 1)
            position1 = getPairPos(interleaved25, interleaved25_size, ichar1)
            ' Characters not in the table are skipped without drawing or advancing.
            If (position1 >= 0) Then
                ' Index of the pattern's last element, so the inner loop covers all five elements.
                patternLength = Len(interleaved25(position1 * 2 + 1)) - 1
                For j = 0 To patternLength
                    paint_pattern(g, "b", "" & substr(interleaved25(position1 * 2 + 1), j, 1))
                    paint_pattern(g, "w", "w")

                Next
            End If
        Next

        paint_pattern(g, "bwbwb", "wwnww")
    End Sub


    ''' <summary>
    ''' With an 11-character Code and check characters on, the check digit is appended to Code
    ''' itself, so the property reads back 12 digits afterwards and later paints skip this step.
    ''' Digits 0 to 5 use UPCA_left in space-first order and the rest UPCA_right in bar-first order,
    ''' with the centre guard after the sixth. Guards go through paint_guard so they reach
    ''' BarExtraHeight pixels below the data bars.
    ''' </summary>
    Private Sub paintUPCA(ByVal g As Graphics)

        Dim newChar As String
        Dim i As Integer
        Dim L As Integer
        Dim checksum As Integer
        L = 0
        checksum = 0

        If Len(iCode) = 11 And iBarCheckCharacter Then
            iCode &= eanCheckDigit(iCode)
        End If
        paint_guard(g, "bwb", "nnn", 0)
        ' Edges of the left half, recorded for centring its text in paintBarcode.
        paintedLeftStart = paintedPosition
        For i = 0 To Len(iCode) - 1
            newChar = "" & substr(iCode, i, 1)
            ' A character not in the table is skipped, which shortens the symbol rather than
            ' stopping it.
            L = -1
            If (i <= 5) Then
                L = getPairPos(UPCA_left, UPCA_left_size, newChar)
                If L > -1 Then paint_pattern(g, "wbwb", UPCA_left(L * 2 + 1))
            Else
                L = getPairPos(UPCA_right, UPCA_right_size, newChar)
                If L > -1 Then paint_pattern(g, "bwbw", UPCA_right(L * 2 + 1))
            End If

            If (i = 5) Then
                ' The centre guard comes right after the sixth digit; the cursor before and after
                ' it marks where the two halves end and start.
                paintedLeftEnd = paintedPosition
                paint_guard(g, "wbwbw", "nnnnn", 0)
                paintedRightStart = paintedPosition
            End If

        Next i

        paintedRightEnd = paintedPosition
        paint_guard(g, "bwb", "nnn", 0)
        paintedEndPosition = paintedPosition

        ' The 2-digit add-on takes precedence when both flags are set; a non-empty BarSupplement
        ' replaces the digits passed here.
        If iBarSupplement2 Then
            paintSup2(g, CStr(substr(iCode, 1, 2)))
        ElseIf iBarSupplement5 Then
            paintSup5(g, CStr(substr(iCode, 1, 5)))
        End If

    End Sub

    ''' <summary>
    ''' Needs 13 characters, the twelfth-digit check being appended to Code when it is 12 long and
    ''' checks are on. The first digit is not drawn as bars: it selects an EAN13_parity row that
    ''' chooses table A or B for digits 2 to 6, while digit 1 always uses A; a leading 0 selects the
    ''' all-A row.
    ''' </summary>
    Private Sub paintEAN13(ByVal g As Graphics)
        Dim newChar As String
        Dim i As Integer
        Dim oarray() As String
        Dim L As Integer
        Dim parity As String
        Dim checksum As Integer
        L = 0
        checksum = 0

        If Len(iCode) = 12 And iBarCheckCharacter Then
            iCode &= eanCheckDigit(iCode)
        End If
        ' Fewer than 13 characters draws nothing, leaving the cursor at the left margin.
        If (Len(iCode) < 13) Then

        Else
            paint_guard(g, "bwb", "nnn", 0)
            paintedLeftStart = paintedPosition
            ' Val of a non-digit is 0, so such a first character selects the first parity row.
            parity = EAN13_parity(CInt(Val(substr(iCode, 0, 1))))
            L = getPairPos(EAN_leftA, EAN_leftA_size, "" + substr(iCode, 1, 1))
            If L > -1 Then paint_pattern(g, "wbwb", EAN_leftA(L * 2 + 1))
            For i = 2 To 11
                newChar = "" & substr(iCode, i, 1)
                L = -1
                If (i <= 6) Then
                    oarray = EAN_leftA
                    If (substr(parity, i - 2, 1) = "B") Then oarray = EAN_leftB
                    ' EAN_leftB_size serves both left tables because each holds ten pairs.
                    L = getPairPos(oarray, EAN_leftB_size, newChar)
                    If L > -1 Then paint_pattern(g, "wbwb", oarray(L * 2 + 1))
                Else
                    L = getPairPos(EAN_right, EAN_right_size, newChar)
                    If L > -1 Then paint_pattern(g, "bwbw", EAN_right(L * 2 + 1))
                End If

                If (i = 6) Then
                    paintedLeftEnd = paintedPosition
                    paint_guard(g, "wbwbw", "nnnnn", 0)
                    paintedRightStart = paintedPosition
                End If
            Next i
            ' The thirteenth digit closes the right half after the loop.
            L = getPairPos(EAN_right, EAN_right_size, "" + substr(iCode, 12, 1))
            If L > -1 Then paint_pattern(g, "bwbw", EAN_right(L * 2 + 1))
            paintedRightEnd = paintedPosition
            paint_guard(g, "bwb", "nnn", 0)
            paintedEndPosition = paintedPosition

            If iBarSupplement2 Then
                paintSup2(g, CStr(substr(iCode, 2, 2)))
            ElseIf iBarSupplement5 Then
                paintSup5(g, CStr(substr(iCode, 2, 5)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Encodes Code in the single Code 128 set chosen by BarCode128Set, with no switching between
    ''' sets. Each symbol's value is its index in that set's table; the checksum starts at 103, 104
    ''' or 105 for sets A, B and C, adds value × position and takes mod 103. In set B, "AB" has
    ''' values 33 and 34, so 104 + 33 × 1 + 34 × 2 = 205 and 205 mod 103 = 102.
    ''' </summary>
    Private Sub ipaint_code128(ByVal g As Graphics)
        Dim newChar As String
        Dim lchecksum As Integer
        Dim i As Integer
        Dim L As Integer
        Dim chars As String
        Dim oarray() As String
        Dim sum As Integer
        Dim weight As Integer
        Dim tableSize As Integer

        L = 0
        lchecksum = 0
        oarray = code128abc
        If (iBarCode128Set = tCode128Type.code128B) Then oarray = code128subsetB
        sum = 103
        If (iBarCode128Set = tCode128Type.code128B) Then
            oarray = code128subsetB
            sum = 104
        End If
        If (iBarCode128Set = tCode128Type.code128C) Then
            oarray = code128subsetC
            sum = 105
        End If

        If (iBarCode128Set = tCode128Type.code128B) Then
            paint_pattern(g, "bwbwbw", "211214")
        End If
        If (iBarCode128Set = tCode128Type.code128C) Then
            paint_pattern(g, "bwbwbw", "211232")
        End If
        ' Any setting other than B or C is painted with the set A start pattern.
        If Not (iBarCode128Set = tCode128Type.code128B) And Not (iBarCode128Set = tCode128Type.code128C) Then
            paint_pattern(g, "bwbwbw", "211412")
        End If

        weight = 1
        For i = 0 To Len(iCode) - 1
            newChar = "" & substr(iCode, i, 1)
            ' Set C takes two digits per symbol; advancing i here makes the For's own increment
            ' skip the second digit.
            If (iBarCode128Set = tCode128Type.code128C) Then
                chars = "" & newChar
                i = i + 1 ' next character
                If (i < Len(iCode)) Then 'we should have a pair of numbers
                    chars = chars + substr(iCode, i, 1)
                Else 'last number
                    ' A lone final digit: the "_100" entry is emitted, then value 16 + digit is
                    ' encoded, which is that digit's index in code128subsetB; a final 7 becomes
                    ' "23".
                    L = getPos(code128subsetC, code128subsetC_size, "_100")
                    sum = sum + L * weight
                    weight = weight + 1
                    paint_pattern(g, "bwbwbw", code128_pattern(L))
                    chars = "" & Val(chars) + 16
                End If
                ' Lookup by the two-character string; a pair containing a non-digit is not found
                ' and is skipped.
                L = getPos(code128subsetC, code128subsetC_size, chars)

                If (L >= 0) Then
                    paint_pattern(g, "bwbwbw", code128_pattern(L))
                    sum = sum + L * weight
                End If
            Else
                tableSize = code128abc_size
                If (iBarCode128Set = tCode128Type.code128B) Then
                    tableSize = code128subsetB_size
                End If
                L = getPos(oarray, tableSize, newChar)
                If (L >= 0) Then
                    paint_pattern(g, "bwbwbw", code128_pattern(L))
                    sum = sum + L * weight
                End If

            End If
            ' Raised once per loop pass; in set C a pass covers two digits, so weights follow
            ' symbols rather than characters.
            weight = weight + 1

        Next i

        If (iBarCheckCharacter) Then
            ' The result lies between 0 and 102, always a valid index into code128_pattern.
            lchecksum = sum Mod 103
            paint_pattern(g, "bwbwbw", code128_pattern(lchecksum))
        End If

        paint_pattern(g, "bwbwbwb", "2331112")
    End Sub
    ''' <summary>
    ''' Counterpart of findNextControlChar for "a" to "z". When neither kind occurs, both return
    ''' 9999 and a comparison with "&lt;" is False.
    ''' </summary>
    Private Function findNextLowercase(ByVal s As String, ByVal pos As Integer) As Integer
        Dim i As Integer

        For i = pos To Len(s) - 1
            If ((substr(s, i, 1) >= "a") And (substr(s, i, 1) <= "z")) Then

                findNextLowercase = i
                Exit Function
            End If
        Next i
        findNextLowercase = 9999

    End Function

    ''' <summary>
    ''' Picks set C when at least four characters remain from pos1 and all four are digits;
    ''' otherwise set A if a control character comes before the next lowercase letter, else set B.
    ''' With neither present both searches give 9999 and B wins: "12ab" gives B and "1234x" gives C.
    ''' </summary>
    Private Function code128NextSet(ByVal s As String, ByVal pos1 As Integer) As tCode128Type
        ' AndAlso keeps the four digit tests from running when fewer than four characters remain.
        If (Len(s) >= pos1 + 4 AndAlso (isDigit(CStr(substr(s, pos1, 1))) And isDigit(CStr(substr(s, pos1 + 1, 1))) And isDigit(CStr(substr(s, pos1 + 2, 1))) And isDigit(CStr(substr(s, pos1 + 3, 1))))) Then
            code128NextSet = tCode128Type.code128C
        Else
            If (findNextControlChar(s, pos1) < findNextLowercase(s, pos1)) Then
                code128NextSet = tCode128Type.code128A
            Else
                code128NextSet = tCode128Type.code128B
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps five particular single characters, Chr 202, 201, 200, 197 and 196, to the "_102",
    ''' "_101", "_100", "_97" and "_96" entries of the Code 128 tables; any other string is returned
    ''' unchanged.
    ''' </summary>
    Private Function code128SpecialToken(ByVal s As String) As String
        Dim c1 As String
        Dim c2 As String
        Dim c3 As String
        Dim c4 As String
        Dim c5 As String
        c1 = "" & Chr(202)
        c2 = "" & Chr(197)
        c3 = "" & Chr(196)
        c4 = "" & Chr(201)
        c5 = "" & Chr(200)
        If (s = c1) Then s = "_102"
        If (s = c4) Then s = "_101"
        If (s = c5) Then s = "_100"
        If (s = c2) Then s = "_97"
        If (s = c3) Then s = "_96"
        code128SpecialToken = s
    End Function

    ''' <summary>
    ''' Callers pass single characters; an empty string gives False because it sorts before "0".
    ''' </summary>
    Private Function isDigit(ByVal s As String) As Boolean
        isDigit = False
        If (s >= "0" And s <= "9") Then isDigit = True
    End Function


    ''' <summary>
    ''' Encodes Code in Code 128 with automatic set switching, always starting in set C. In C, digit
    ''' pairs form one symbol, a lone digit moves to B or A for that digit, and a non-digit switches
    ''' set and is then re-read. In A or B, four digits ahead switch back to C, and a character
    ''' missing from the current set gets a one-character shift or a full switch. Weight rises once
    ''' per emitted symbol: "1234" gives 105 + 102 × 1 + 12 × 2 + 34 × 3 = 333 and check 333 mod 103
    ''' = 24.
    ''' </summary>
    Private Sub ipaint_code128UCC_c_or_B_or_A(ByVal g As Graphics)
        Dim newChar As String
        Dim lchecksum As Integer
        Dim actualSet As tCode128Type
        Dim done As Boolean
        Dim i As Integer
        Dim value As Integer
        Dim L As Integer
        Dim newCharBuild As String
        Dim oarray() As String
        Dim iSum As Integer
        Dim weight As Integer
        Dim tableSize As Integer

        value = 0
        lchecksum = 0
        ' Overwrites the field behind BarCode128Set, so that property reads code128C after an
        ' EAN128 paint.
        iBarCode128Set = tCode128Type.code128C
        oarray = code128abc
        If (iBarCode128Set = tCode128Type.code128B) Then oarray = code128subsetB
        iSum = 103
        If (iBarCode128Set = tCode128Type.code128B) Then
            oarray = code128subsetB
            iSum = 104
        End If
        If (iBarCode128Set = tCode128Type.code128C) Then
            oarray = code128subsetC
            iSum = 105
        End If

        If (iBarCode128Set = tCode128Type.code128B) Then
            paint_pattern(g, "bwbwbw", "211214")
        End If
        If (iBarCode128Set = tCode128Type.code128C) Then
            paint_pattern(g, "bwbwbw", "211232")
        End If
        If Not (iBarCode128Set = tCode128Type.code128B) And Not (iBarCode128Set = tCode128Type.code128C) Then
            paint_pattern(g, "bwbwbw", "211412")
        End If

        actualSet = iBarCode128Set
        weight = 1


        For i = 0 To Len(iCode) - 1


            oarray = code128abc
            If (actualSet = tCode128Type.code128B) Then
                oarray = code128subsetB
            End If
            If (actualSet = tCode128Type.code128C) Then
                oarray = code128subsetC
            End If
            newChar = "" & substr(iCode, i, 1)

            newChar = code128SpecialToken(newChar)

            ' True only before the first symbol, since every later addition raises iSum above 105;
            ' the "_102" entry is emitted once right after the start pattern.
            If (iSum = 105) Then
                value = getPos(code128subsetC, code128subsetC_size, "_102")
                paint_pattern(g, "bwbwbw", code128_pattern(value))
                iSum = iSum + value * weight
                weight = weight + 1
            End If


            ' While in set C, each branch below sets done when it has emitted something for this
            ' character.
            If (actualSet = tCode128Type.code128C) Then
                done = False
                newCharBuild = "" & newChar
                ' Requires a following character, with AndAlso avoiding the read past the end, and
                ' requires both to be digits.
                If (i < Len(iCode) - 1 AndAlso (isDigit(newCharBuild) And isDigit(CStr(substr(iCode, i + 1, 1))))) Then
                    newCharBuild = newCharBuild & substr(iCode, i + 1, 1)
                    value = getPos(code128subsetC, code128subsetC_size, newCharBuild)
                    If (value >= 0) Then
                        paint_pattern(g, "bwbwbw", code128_pattern(value))
                        iSum = iSum + value * weight
                    End If

                    done = True
                    ' Consumes the second digit; the loop's own increment moves past it.
                    i = i + 1 'we use the pair of characters
                End If

                ' A non-digit that is itself a set C entry, such as a mapped special token, is
                ' encoded without leaving C.
                If (Not done And Not isDigit(newCharBuild)) Then
                    value = getPos(code128subsetC, code128subsetC_size, newChar)
                    If (value >= 0) Then
                        paint_pattern(g, "bwbwbw", code128_pattern(value))
                        iSum = iSum + value * weight
                        done = True
                    End If
                End If
                ' Generate the B or A patterns
                If (Not done And isDigit(newCharBuild)) Then
                    ' A lone digit, either last or followed by a non-digit: switch to B, or to A
                    ' when a control character precedes the next lowercase letter. The digit is
                    ' looked up in the B table, where digits have the same indexes as in
                    ' code128abc.
                    actualSet = tCode128Type.code128B
                    If (i < Len(iCode) - 1 AndAlso findNextControlChar(iCode, i + 1) < findNextLowercase(iCode, i + 1)) Then
                        actualSet = tCode128Type.code128A
                    End If
                    value = getPos(code128subsetC, code128subsetC_size, "_100")

                    If (actualSet = tCode128Type.code128A) Then
                        value = getPos(code128subsetC, code128subsetC_size, "_101")

                    End If
                    iSum = iSum + value * weight
                    weight = weight + 1
                    paint_pattern(g, "bwbwbw", code128_pattern(value))
                    value = getPos(code128subsetB, code128subsetB_size, newChar)
                    If (value >= 0) Then
                        paint_pattern(g, "bwbwbw", code128_pattern(value))
                        iSum = iSum + value * weight

                    End If
                    done = True
                End If
                ' Switch to the set of the next characters
                If Not done And Not isDigit(newCharBuild) Then
                    ' A non-digit not in set C: code128NextSet cannot return C here because the
                    ' character at i is not a digit. Stepping i back makes the next pass encode
                    ' this same character in the new set.
                    actualSet = code128NextSet(iCode, i)
                    L = getPos(code128subsetC, code128subsetC_size, "_100")
                    If (actualSet = tCode128Type.code128A) Then
                        L = getPos(code128subsetC, code128subsetC_size, "_101")
                    End If
                    paint_pattern(g, "bwbwbw", code128_pattern(L))
                    iSum = iSum + L * weight
                    i = i - 1
                End If
            ElseIf (code128NextSet(iCode, i) = tCode128Type.code128C) Then
                ' In A or B, four digits ahead switch back to C with the "_99" entry; i is stepped
                ' back so the digits are re-read in C.
                L = getPos(code128subsetB, code128subsetB_size, "_99")
                If (actualSet = tCode128Type.code128A) Then
                    L = getPos(code128abc, code128abc_size, "_99")
                End If
                paint_pattern(g, "bwbwbw", code128_pattern(L))
                iSum = iSum + L * weight
                actualSet = tCode128Type.code128C
                i = i - 1
            Else
                ' Process B or A characters
                tableSize = code128abc_size
                ' tableSize must match oarray, which the loop top chose from actualSet.
                If (actualSet = tCode128Type.code128B) Then
                    tableSize = code128subsetB_size
                End If
                If (actualSet = tCode128Type.code128C) Then
                    tableSize = code128subsetC_size
                End If
                value = getPos(oarray, tableSize, newChar)

                ' Character missing from A but present in B: if a control character still comes
                ' first, emit "_98" and stay in A; otherwise emit "_100" and switch to B. Either
                ' way this character is then looked up in the B table.
                If ((actualSet = tCode128Type.code128A) And (value = -1)) AndAlso getPos(code128subsetB, code128subsetB_size, newChar) >= 0 Then
                    L = 0
                    If (findNextControlChar(iCode, i) < findNextLowercase(iCode, i)) Then
                        L = getPos(oarray, tableSize, "_98")
                    Else
                        L = getPos(oarray, tableSize, "_100")
                        actualSet = tCode128Type.code128B
                    End If
                    paint_pattern(g, "bwbwbw", code128_pattern(L))
                    iSum = iSum + L * weight
                    weight = weight + 1
                    oarray = code128subsetB
                    tableSize = code128subsetB_size
                End If
                ' Looked up again because oarray may have just been changed to the B table.
                value = getPos(oarray, tableSize, newChar)

                ' Character missing from B but present in A: "_98" keeps B when a lowercase letter
                ' comes before the next control character, otherwise "_101" switches to A; the
                ' character is then looked up in code128abc.
                If ((actualSet = tCode128Type.code128B) And (value = -1)) AndAlso getPos(code128abc, code128abc_size, newChar) >= 0 Then
                    L = 0
                    If (findNextControlChar(iCode, i) > findNextLowercase(iCode, i)) Then
                        L = getPos(oarray, tableSize, "_98")
                    Else
                        L = getPos(oarray, tableSize, "_101")
                        actualSet = tCode128Type.code128A
                    End If
                    paint_pattern(g, "bwbwbw", code128_pattern(L))
                    iSum = iSum + L * weight
                    weight = weight + 1
                    oarray = code128abc
                    tableSize = code128abc_size
                End If
                value = getPos(oarray, tableSize, newChar)

                If (value >= 0) Then
                    paint_pattern(g, "bwbwbw", code128_pattern(value))
                    iSum = iSum + value * weight
                End If
            End If
            weight = weight + 1
        Next i

        ' Calculate checksum

        If (iBarCheckCharacter) Then
            ' Gives 0 to 102, always a valid code128_pattern index.
            lchecksum = iSum Mod 103
            paint_pattern(g, "bwbwbw", code128_pattern(lchecksum))

        End If
        paint_pattern(g, "bwbwbwb", "2331112")
    End Sub

    ''' <summary>
    ''' Same layout as EAN-13 but with eight characters, four per half, all left digits from table A
    ''' and no parity digit; a 7-character Code gets its check digit appended when checks are on.
    ''' </summary>
    Private Sub paintEAN8(ByVal g As Graphics)
        Dim newChar As String
        Dim i As Integer
        Dim L As Integer
        Dim checksum As Integer
        L = 0
        checksum = 0

        If Len(iCode) = 7 And iBarCheckCharacter Then
            iCode &= eanCheckDigit(iCode)
        End If
        ' Fewer than 8 characters draws nothing.
        If (Len(iCode) < 8) Then

        Else
            paint_guard(g, "bwb", "nnn", 0)
            paintedLeftStart = paintedPosition
            For i = 0 To 7
                newChar = "" & substr(iCode, i, 1)
                L = -1
                If (i <= 3) Then
                    L = getPairPos(EAN_leftA, EAN_leftA_size, newChar)
                    If L > -1 Then paint_pattern(g, "wbwb", EAN_leftA(L * 2 + 1))
                Else
                    L = getPairPos(EAN_right, EAN_right_size, newChar)
                    If L > -1 Then paint_pattern(g, "bwbw", EAN_right(L * 2 + 1))
                End If
                If (i = 3) Then
                    paintedLeftEnd = paintedPosition
                    paint_guard(g, "wbwbw", "nnnnn", 0)
                    paintedRightStart = paintedPosition
                End If
            Next i
            paintedRightEnd = paintedPosition
            paint_guard(g, "bwb", "nnn", 0)
            paintedEndPosition = paintedPosition
            If iBarSupplement2 Then
                paintSup2(g, CStr(substr(iCode, 2, 2)))
            ElseIf iBarSupplement5 Then
                paintSup5(g, CStr(substr(iCode, 2, 5)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compresses a 12-character Code into six digits by the rules below, then draws them between a
    ''' normal start guard and a six-element end guard, with no centre guard. Rules are tested in
    ''' order and a later match replaces an earlier one. For "012000003455", positions 3 to 5 read
    ''' "000", giving "12" &amp; "345" &amp; "0" = "123450"; no later rule matches. If none matches,
    ''' chars stays empty and only the guards are drawn.
    ''' </summary>
    Private Sub paintUPCE(ByVal g As Graphics)
        Dim newChar As String
        Dim lastDigit As Integer
        Dim chars As String
        Dim i As Integer
        Dim L As Integer
        Dim oarray() As String
        Dim parity As String
        L = 0
        lastDigit = 0
        chars = ""

        If Len(iCode) = 11 And iBarCheckCharacter Then
            iCode &= eanCheckDigit(iCode)
        End If
        If (Len(iCode) < 12) Then

        Else
            ' The last digit of Code, with the number system, picks the parity row; each "E" in
            ' that row selects the even table for its position.
            lastDigit = CInt(Val(substr(iCode, 11, 1)))
            If substr(iCode, 3, 3) = "000" Or substr(iCode, 3, 3) = "100" Or substr(iCode, 3, 3) = "200" Then
                chars = substr(iCode, 1, 2) & substr(iCode, 8, 3) & substr(iCode, 3, 1)
            End If
            If substr(iCode, 3, 3) = "300" Or substr(iCode, 3, 3) = "400" Or substr(iCode, 3, 3) = "500" Or substr(iCode, 3, 3) = "600" Or substr(iCode, 3, 3) = "700" Or substr(iCode, 3, 3) = "800" Or substr(iCode, 3, 3) = "900" Then
                chars = substr(iCode, 1, 3) & substr(iCode, 9, 2) & "3"
            End If
            If substr(iCode, 4, 2) = "10" Or substr(iCode, 4, 2) = "20" Or substr(iCode, 4, 2) = "30" Or substr(iCode, 4, 2) = "40" Or substr(iCode, 4, 2) = "50" Or substr(iCode, 4, 2) = "60" Or substr(iCode, 4, 2) = "70" Or substr(iCode, 4, 2) = "80" Or substr(iCode, 4, 2) = "90" Then
                chars = substr(iCode, 1, 4) & substr(iCode, 10, 1) & "4"
            End If
            If substr(iCode, 5, 1) <> "0" Then
                chars = substr(iCode, 1, 5) & substr(iCode, 10, 1)
            End If
            ' The compressed digits, not Code, become the text shown between the guards.
            BarcodeChecksum_Digits = chars
            paint_guard(g, "bwb", "nnn", 0)
            paintedLeftStart = paintedPosition
            parity = UPCE_parity0(lastDigit)
            ' CDbl of "1" selects system 1; any other stored value keeps the parity0 row.
            If CDbl(iBarUPCESystem) = 1 Then
                parity = UPCE_parity1(lastDigit)
            End If
            For i = 0 To Len(chars) - 1
                newChar = "" & substr(chars, i, 1)
                L = -1
                oarray = UPCE_odd
                If substr(parity, i, 1) = "E" Then
                    oarray = UPCE_even
                End If
                ' UPCE_even_size is used for both tables, since each holds ten pairs.
                L = getPairPos(oarray, UPCE_even_size, newChar)
                If L > -1 Then paint_pattern(g, "wbwb", oarray(L * 2 + 1))
            Next i
            ' No right half exists; this edge is used together with paintedLeftStart to centre the
            ' six digits.
            paintedRightEnd = paintedPosition
            paint_guard(g, "wbwbwb", "nnnnnn", 0)
            paintedEndPosition = paintedPosition
            If iBarSupplement2 Then
                paintSup2(g, CStr(substr(chars, 0, 2)))
            ElseIf iBarSupplement5 Then
                paintSup5(g, CStr(substr(chars, 0, 5)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a two-digit add-on after a gap of BarSupSeparation pixels. The value mod 4 selects odd
    ''' or even tables per digit: 0 gives OO, 1 OE, 2 EO and 3 EE. "34" is 34 mod 4 = 2, so its
    ''' first digit uses the even table and its second the odd table.
    ''' </summary>
    Public Sub paintSup2(ByVal g As Graphics, ByVal chars As String)
        Dim value As Integer
        Dim parity As String
        Dim L As Integer
        Dim oarray() As String

        If Len(iBarSupplement) > 0 Then
            chars = iBarSupplement
        End If
        ' With the default BarSupHeight of 1 the offset is 0.
        paintedSupOffset = paintedBarHeight * (1 - iSupHeight)
        ' Only the first add-on text of a paint is kept; paintBarcode clears it before the
        ' painters run.
        If Len(paintedSupplementText) = 0 Then
            paintedSupplementText = chars
        End If
        ' Any length other than 2 draws nothing and leaves the cursor unmoved.
        If Len(chars) <> 2 Then

        Else
            paintedPosition = paintedPosition + iSupSeparation
            paintedSupStart = paintedPosition
            value = CInt(Val(chars))
            parity = "OO"
            If value Mod 4 = 1 Then parity = "OE"
            If value Mod 4 = 2 Then parity = "EO"
            If value Mod 4 = 3 Then parity = "EE"
            ' Drawn through paint_guard, so the add-on bars also get the extra guard height.
            paint_guard(g, "bwb", "112", paintedSupOffset)
            oarray = UPCE_odd
            If substr(parity, 0, 1) = "E" Then
                oarray = UPCE_even
            End If
            L = getPairPos(oarray, UPCE_even_size, CStr(substr(chars, 0, 1)))
            If L > -1 Then paint_guard(g, "wbwb", oarray(L * 2 + 1), paintedSupOffset)
            ' Separator elements between the two digits.
            paint_guard(g, "wb", "11", paintedSupOffset)
            oarray = UPCE_odd
            If substr(parity, 1, 1) = "E" Then
                oarray = UPCE_even
            End If
            L = getPairPos(oarray, UPCE_even_size, CStr(substr(chars, 1, 1)))
            If L > -1 Then paint_guard(g, "wbwb", oarray(L * 2 + 1), paintedSupOffset)
            paintedSupEnd = paintedPosition
        End If
    End Sub

    ''' <summary>
    ''' Five-digit add-on: weights digits 3 and 9 alternately from the right, and the last decimal
    ''' digit of the total picks the supplement5_parity row. For "52495" the odd positions from the
    ''' right are 5, 4, 5, summing to 14, and the others 9 and 2, summing to 11; 14 × 3 + 11 × 9 =
    ''' 141, so row 1. Any length other than 5 draws nothing.
    ''' </summary>
    Public Sub paintSup5(ByVal g As Graphics, ByVal chars As String)
        If Len(iBarSupplement) > 0 Then
            chars = iBarSupplement
        End If
        paintedSupOffset = paintedBarHeight * (1 - iSupHeight)
        If Len(paintedSupplementText) = 0 Then
            paintedSupplementText = chars
        End If
        If Len(chars) <> 5 Then

        Else
            Dim lastDigit, i, j As Integer
            Dim odd As Boolean = True
            Dim parity As String
            Dim L As Integer
            Dim oarray() As String
            Dim sumEven As Integer
            Dim sumOdd As Integer = 0
            sumEven = 0
            lastDigit = 0
            For i = Len(chars) - 1 To 0 Step -1
                If (odd) Then
                    sumOdd = CInt(sumOdd + Val(substr(chars, i, 1)))
                Else
                    sumEven = CInt(sumEven + Val(substr(chars, i, 1)))
                End If
                odd = Not odd
            Next i
            sumEven = sumOdd * 3 + sumEven * 9
            Dim total As String = "" & sumEven
            ' Takes the last character of the decimal total, that is the total mod 10.
            lastDigit = CInt(Val(substr(total, Len(total) - 1, 1)))
            parity = supplement5_parity(lastDigit)
            paintedPosition = paintedPosition + iSupSeparation
            paintedSupStart = paintedPosition
            paint_guard(g, "bwb", "112", paintedSupOffset)
            For j = 0 To 4
                oarray = UPCE_odd
                If substr(parity, j, 1) = "E" Then
                    oarray = UPCE_even
                End If
                L = getPairPos(oarray, UPCE_even_size, CStr(substr(chars, j, 1)))
                If L > -1 Then paint_guard(g, "wbwb", oarray(L * 2 + 1), paintedSupOffset)
                ' Separators go only between digits, four in all.
                If j < 4 Then
                    paint_guard(g, "wb", "11", paintedSupOffset)
                End If
            Next j
            paintedSupEnd = paintedPosition
        End If
    End Sub

    ''' <summary>
    ''' Each digit takes its five-element pattern from the interleaved25 table plus a trailing
    ''' narrow element, drawn as alternating bar and space between fixed start and stop patterns;
    ''' characters not in the table are skipped.
    ''' </summary>
    Private Sub paint_mat25(ByVal g As Graphics)
        Dim newChar As String
        Dim chars As String
        Dim i As Integer
        Dim L As Integer = 0
        Dim lastIndex As Integer

        chars = iCode
        paint_pattern(g, "bwbwbw", "wnnnnn")
        lastIndex = Len(chars) - 1
        For i = 0 To lastIndex
            newChar = CStr(substr(iCode, i, 1))
            L = getPairPos(interleaved25, interleaved25_size, newChar)
            If L >= 0 Then
                paint_pattern(g, "bwbwbw", interleaved25(L * 2 + 1) & "n")
            End If
        Next i

        paint_pattern(g, "bwbwbw", "wnnnnn")
    End Sub

    ''' <summary>
    ''' Wraps the data in the "*" pattern at both ends and leaves a gap of Isize × Xsize pixels, at
    ''' least 1, after the start character and after every data or check character. Characters not
    ''' in the table are skipped. The check is the sum of pair indices mod 43: "AB" is 10 + 11 = 21,
    ''' the entry "L".
    ''' </summary>
    Private Sub paint_code39(ByVal g As Graphics)
        Dim newChar As String
        Dim i As Integer
        Dim spacing As Integer
        Dim L As Integer = 0
        Dim iSum As Integer = 0
        Dim lastIndex As Integer

        paint_pattern(g, "bwbwbwbwb", code39(getPairPos(code39, code39_size, "*") * 2 + 1))
        spacing = iBarIsize * iBarXsize
        If spacing = 0 Then spacing = 1
        paintedPosition = paintedPosition + spacing
        lastIndex = Len(iCode) - 1
        For i = 0 To lastIndex
            newChar = CStr(substr(iCode, i, 1))
            L = getPairPos(code39, code39_size, newChar)
            If L > -1 Then
                iSum = iSum + L
                paint_pattern(g, "bwbwbwbwb", code39(L * 2 + 1))
                paintedPosition = paintedPosition + spacing
            End If
        Next i
        If (iBarCheckCharacter) Then
            L = iSum Mod 43
            paint_pattern(g, "bwbwbwbwb", code39(L * 2 + 1))
            paintedPosition = paintedPosition + spacing
            ' Text shows Code plus the check character; without a check, paintBarcode falls back
            ' to Code alone.
            BarcodeChecksum_Digits = iCode & "" & code39(L * 2)
        End If
        paint_pattern(g, "bwbwbwbwb", code39(getPairPos(code39, code39_size, "*") * 2 + 1))
    End Sub

    ''' <summary>
    ''' Computes two check values from the right, the first with weights cycling 1 to 10, the second
    ''' starting at 2 and cycling back to 1 after 9 and including the first check at weight 1. For
    ''' "123", 3 × 1 + 2 × 2 + 1 × 3 = 10, so check1 is entry 10, "-"; then 10 + 3 × 2 + 2 × 3 + 1 ×
    ''' 4 = 26 and check2 = 26 mod 11 = 4.
    ''' </summary>
    Private Sub ipaint_code11(ByVal g As Graphics)
        ' Code11

        Dim newChar As String
        Dim check1, check2, i As Integer
        Dim L As Integer = 0
        Dim iSum As Integer = 0
        Dim weight As Integer
        Dim lastIndex As Integer

        paint_pattern(g, "bwbwbw", "nnwwnn")
        weight = 1
        iSum = 0
        For i = Len(iCode) - 1 To 0 Step -1
            iSum = iSum + getPairPos(code11, code11_size, "" + substr(iCode, i, 1)) * weight
            weight = weight + 1
            If (weight = 11) Then
                weight = 1
            End If
        Next i
        check1 = iSum Mod 11
        weight = 2
        iSum = check1
        For i = Len(iCode) - 1 To 0 Step -1
            iSum = iSum + getPairPos(code11, code11_size, "" + substr(iCode, i, 1)) * weight
            weight = weight + 1
            If (weight = 10) Then
                weight = 1
            End If
        Next i
        check2 = iSum Mod 11

        lastIndex = Len(iCode) - 1
        For i = 0 To lastIndex
            newChar = CStr(substr(iCode, i, 1))
            L = getPairPos(code11, code11_size, newChar)
            If L > -1 Then
                ' The five-element pattern plus an appended narrow space forms the gap between
                ' characters.
                paint_pattern(g, "bwbwbw", code11(L * 2 + 1) & "n")
            End If
        Next i

        If (iBarCheckCharacter) Then
            paint_pattern(g, "bwbwbw", code11(check1 * 2 + 1) & "n")
            BarcodeChecksum_Digits = iCode & code11(check1 * 2)
            ' The second check is drawn only when Code is longer than 10 characters.
            If Len(iCode) > 10 Then
                paint_pattern(g, "bwbwbw", code11(check2 * 2 + 1) & "n")
                BarcodeChecksum_Digits &= code11(check2 * 2)
            End If
        End If

        paint_pattern(g, "bwbwb", "nnwwn")

    End Sub

    ''' <summary>
    ''' Start and stop characters come from BarCODABARStartChar and BarCODABARStopChar and must be
    ''' in the codabar table, since their lookup indexes the pattern directly. The check sums the
    ''' pair indices of start, data and stop and brings them to a multiple of 16: start A (16), stop
    ''' B (17) and data "12" give 36, 36 mod 16 = 4, check 12, the ":" entry.
    ''' </summary>
    Private Sub paintCODABAR(ByVal g As Graphics)
        Dim newChar As String
        Dim check As Integer
        Dim i As Integer
        Dim L As Integer = 0
        Dim iSum As Integer = 0
        Dim lastIndex As Integer

        paint_pattern(g, "bwbwbwbw", codabar(getPairPos(codabar, codabar_size, "" & iBarCODABARStartChar) * 2 + 1) & "n")
        iSum = getPairPos(codabar, codabar_size, "" & iBarCODABARStartChar) + getPairPos(codabar, codabar_size, "" & iBarCODABARStopChar)
        For i = Len(iCode) - 1 To 0 Step -1
            iSum = iSum + getPairPos(codabar, codabar_size, "" + substr(iCode, i, 1))
        Next i
        check = iSum Mod 16
        If (check <> 0) Then check = 16 - check

        lastIndex = Len(iCode) - 1
        For i = 0 To lastIndex
            newChar = CStr(substr(iCode, i, 1))
            L = getPairPos(codabar, codabar_size, newChar)
            If L > -1 Then
                paint_pattern(g, "bwbwbwbw", codabar(L * 2 + 1) & "n")
            End If
        Next i
        If (iBarCheckCharacter) Then
            BarcodeChecksum_Digits = iCode & codabar(check * 2)
            paint_pattern(g, "bwbwbwbw", codabar(check * 2 + 1) & "n")
        End If
        paint_pattern(g, "bwbwbwb", codabar(getPairPos(codabar, codabar_size, "" & iBarCODABARStopChar) * 2 + 1))
    End Sub

    ''' <summary>
    ''' Check digit: digits in odd positions from the right are joined into a number and doubled,
    ''' and the decimal digits of that result are added to the remaining digits. For "1234", the
    ''' joined digits are "24", doubled to 48, so 4 + 8 + 3 + 1 = 16 and the check is 10 − 6 = 4.
    ''' </summary>
    Private Sub ipaint_msi(ByVal g As Graphics)

        Dim newChar As String
        Dim lchecksum As Integer
        Dim i As Integer
        Dim odd As Boolean
        Dim oddDigits As String
        Dim l As Integer = 0
        Dim iSum As Integer = 0
        Dim lastIndex As Integer

        paint_pattern(g, "bw", "wn")
        iSum = 0
        oddDigits = ""
        odd = True
        For i = Len(iCode) - 1 To 0 Step -1
            If (Not odd) Then
                ' Pair index equals digit value; Asc of its text minus 48 recovers that value
                ' again.
                iSum = iSum + Asc(getPairPos(msi, msi_size, "" + substr(iCode, i, 1))) - 48
            End If
            If (odd) Then
                oddDigits = getPairPos(msi, msi_size, "" + substr(iCode, i, 1)) & oddDigits
            End If
            odd = Not odd
        Next i
        oddDigits = "" & Val(oddDigits) * 2
        For i = Len(oddDigits) - 1 To 0 Step -1
            iSum = iSum + Asc(getPairPos(msi, msi_size, "" + substr(oddDigits, i, 1))) - 48
        Next i

        lchecksum = iSum Mod 10
        If (lchecksum <> 0) Then lchecksum = 10 - lchecksum

        lastIndex = Len(iCode) - 1
        For i = 0 To lastIndex
            newChar = CStr(substr(iCode, i, 1))
            l = getPairPos(msi, msi_size, newChar)
            If l > -1 Then
                paint_pattern(g, "bwbwbwbw", msi(l * 2 + 1))
            End If
        Next i
        If (iBarCheckCharacter) Then
            paint_pattern(g, "bwbwbwbw", msi(lchecksum * 2 + 1))
            BarcodeChecksum_Digits = iCode & msi(lchecksum * 2)
        End If
        paint_pattern(g, "bwb", "nwn")

    End Sub

    ''' <summary>
    ''' Each input character is replaced by the one or two Code 39 characters its map entry
    ''' gives. The check is computed over those characters, not over the input. Characters with
    ''' codes of 128 and above are dropped.
    ''' </summary>
    Private Sub paint_code39ext(ByVal g As Graphics)
        Dim asciiValue As Integer
        Dim newChar As String
        Dim extChars As String
        Dim i, spacing, j As Integer
        Dim L As Integer = 0
        Dim iSum As Integer = 0
        Dim lastIndex As Integer
        Dim lastChar As Integer

        paint_pattern(g, "bwbwbwbwb", code39(getPairPos(code39, code39_size, "*") * 2 + 1))
        spacing = iBarIsize * iBarXsize
        If spacing = 0 Then spacing = 1
        paintedPosition = paintedPosition + spacing
        lastIndex = Len(iCode) - 1
        For i = 0 To lastIndex
            asciiValue = Asc(substr(iCode, i, 1))
            If asciiValue < 128 Then
                ' The map is indexed by character code, so code 65 reads entry 65.
                extChars = code39ext_map(asciiValue)
                lastChar = Len(extChars) - 1
                For j = 0 To lastChar
                    newChar = CStr(substr(extChars, j, 1))
                    L = getPairPos(code39, code39_size, newChar)
                    If L > -1 Then
                        iSum = iSum + L
                        paint_pattern(g, "bwbwbwbwb", code39(L * 2 + 1))
                        paintedPosition = paintedPosition + spacing
                    End If
                Next j
            End If
        Next i
        If (iBarCheckCharacter) Then
            L = iSum Mod 43
            paint_pattern(g, "bwbwbwbwb", code39(L * 2 + 1))
            paintedPosition = paintedPosition + spacing
            ' Text shows the original Code plus the check character, not the mapped characters.
            BarcodeChecksum_Digits = iCode & "" & code39(L * 2)
        End If
        paint_pattern(g, "bwbwbwbwb", code39(getPairPos(code39, code39_size, "*") * 2 + 1))
    End Sub

    ''' <summary>
    ''' Draws each data character's six-element pattern between start and stop patterns, then two
    ''' checks from the right, weights cycling 1 to 20 and 1 to 15, mod 47, the second including the
    ''' first at weight 1. For "AB": 11 × 1 + 10 × 2 = 31, entry "V"; then 31 + 11 × 2 + 10 × 3 =
    ''' 83, 83 mod 47 = 36, entry "-".
    ''' </summary>
    Private Sub ipaint_code93(ByVal g As Graphics)
        ' code93

        Dim newChar As String
        Dim check1, check2, i As Integer
        Dim L As Integer = 0
        Dim iSum As Integer = 0
        Dim weight As Integer
        Dim lastIndex As Integer

        paint_pattern(g, "bwbwbw", "111141")
        lastIndex = Len(iCode)
        For i = 0 To lastIndex
            newChar = "" & substr(iCode, i, 1)
            L = getPairPos(code93, code93_size, newChar)
            If L > -1 Then
                iSum = iSum + L
                paint_pattern(g, "bwbwbw", code93(L * 2 + 1))
            End If
        Next i

        weight = 1
        iSum = 0
        For i = Len(iCode) - 1 To 0 Step -1
            iSum = iSum + getPairPos(code93, code93_size, "" & substr(iCode, i, 1)) * weight
            weight = weight + 1
            If (weight = 21) Then
                weight = 1
            End If
        Next i
        check1 = iSum Mod 47
        weight = 2
        iSum = check1
        For i = Len(iCode) - 1 To 0 Step -1
            iSum = iSum + getPairPos(code93, code93_size, "" & substr(iCode, i, 1)) * weight
            weight = weight + 1
            If (weight = 16) Then
                weight = 1
            End If
        Next i
        check2 = iSum Mod 47

        If (iBarCheckCharacter) Then
            paint_pattern(g, "bwbwbw", code93(check1 * 2 + 1))
            paint_pattern(g, "bwbwbw", code93(check2 * 2 + 1))
            ' Only the first character of each check entry is added to the text, so "_1" to "_4"
            ' show as "_".
            BarcodeChecksum_Digits = iCode & substr(code93(check1 * 2), 0, 1) & substr(code93(check2 * 2), 0, 1)
        End If

        paint_pattern(g, "bwbwbwb", "1111411")

    End Sub

    ''' <summary>
    ''' Each character maps through code93ext_map to one Code 93 symbol or, for a three-character
    ''' entry such as "_1A", to one of the "_1" to "_4" symbols followed by a letter. Both checks
    ''' use the mapped symbols with the same weight cycles as ipaint_code93.
    ''' </summary>
    Private Sub ipaint_code93ext(ByVal g As Graphics)
        ' Code93ext

        Dim asciiValue As Byte
        Dim newChar As String
        Dim check1, check2 As Integer
        Dim extChars As String
        Dim i As Integer
        Dim L As Integer = 0
        Dim iSum As Integer = 0
        Dim lastIndex As Integer
        Dim weight As Integer

        paint_pattern(g, "bwbwbw", "111141")
        lastIndex = Len(iCode) - 1
        For i = 0 To lastIndex
            asciiValue = Asc(substr(iCode, i, 1))
            If asciiValue < 128 Then
                extChars = code93ext_map(asciiValue)
                If Len(extChars) = 3 Then
                    newChar = substr(extChars, 0, 1) + substr(extChars, 1, 1)
                    L = getPairPos(code93, code93_size, newChar)
                    paint_pattern(g, "bwbwbw", code93(L * 2 + 1))
                    newChar = substr(extChars, 2, 1)
                Else
                    newChar = substr(extChars, 0, 1)
                End If
                L = getPairPos(code93, code93_size, newChar)
                iSum = iSum + L
                paint_pattern(g, "bwbwbw", code93(L * 2 + 1))
            End If
        Next i

        weight = 1
        iSum = 0
        For i = Len(iCode) - 1 To 0 Step -1
            asciiValue = Asc(substr(iCode, i, 1))
            If asciiValue < 128 Then
                extChars = code93ext_map(asciiValue)
                If Len(extChars) = 3 Then
                    newChar = substr(extChars, 0, 1) + substr(extChars, 1, 1)
                    L = getPairPos(code93, code93_size, newChar)
                    ' Walking from the right, a pair's trailing letter takes the current weight
                    ' and its prefix the next one, wrapping 20 to 1 through weight Mod 20 + 1.
                    iSum = iSum + L * (weight Mod 20 + 1)
                    newChar = substr(extChars, 2, 1)
                    L = getPairPos(code93, code93_size, newChar)
                    iSum = iSum + L * weight
                    weight = weight + 1
                    If (weight = 21) Then
                        weight = 1
                    End If
                    weight = weight + 1
                    If (weight = 21) Then
                        weight = 1
                    End If
                Else
                    newChar = substr(extChars, 0, 1)
                    L = getPairPos(code93, code93_size, newChar)
                    iSum = iSum + L * weight
                    weight = weight + 1
                    If (weight = 21) Then
                        weight = 1
                    End If
                End If
            End If
        Next i
        check1 = iSum Mod 47
        weight = 2
        iSum = check1
        For i = Len(iCode) - 1 To 0 Step -1
            asciiValue = Asc(substr(iCode, i, 1))
            If asciiValue < 128 Then
                extChars = code93ext_map(asciiValue)
                If Len(extChars) = 3 Then
                    newChar = substr(extChars, 0, 1) + substr(extChars, 1, 1)
                    L = getPairPos(code93, code93_size, newChar)
                    iSum = iSum + L * (weight Mod 15 + 1)
                    newChar = substr(extChars, 2, 1)
                    L = getPairPos(code93, code93_size, newChar)
                    iSum = iSum + L * weight
                    weight = weight + 1
                    If (weight = 16) Then
                        weight = 1
                    End If
                    weight = weight + 1
                    If (weight = 16) Then
                        weight = 1
                    End If
                Else
                    newChar = substr(extChars, 0, 1)
                    L = getPairPos(code93, code93_size, newChar)
                    iSum = iSum + L * weight
                    weight = weight + 1
                    If (weight = 16) Then
                        weight = 1
                    End If
                End If
            End If
        Next i
        check2 = iSum Mod 47

        If (iBarCheckCharacter) Then
            paint_pattern(g, "bwbwbw", code93(check1 * 2 + 1))
            paint_pattern(g, "bwbwbw", code93(check2 * 2 + 1))
            BarcodeChecksum_Digits = iCode & substr(code93(check1 * 2), 0, 1) & substr(code93(check2 * 2), 0, 1)
        End If

        paint_pattern(g, "bwbwbwb", "1111411")
    End Sub

    ''' <summary>
    ''' Draws at the current bar top with no extra height; data symbols go through here, guards
    ''' through paint_guard.
    ''' </summary>
    Private Sub paint_pattern(ByVal g As Graphics, ByVal chars As String, ByVal pattern As String)
        paint_pattern_at(g, chars, pattern, paintedPositionY)
    End Sub

    ''' <summary>
    ''' Walks chars and pattern in step: "b" in chars draws a bar, anything else leaves a space, and
    ''' the pattern character gives the width, "n" or "1" narrow, "w" wide, "2" to "4" that many
    ''' narrows. "bwb" with "nwn" at Xsize 1 and Nsize 2 draws 1 pixel, skips 2 and draws 1,
    ''' advancing 4. Unknown width characters draw nothing and do not advance.
    ''' </summary>
    Private Sub paint_pattern_at(ByVal g As Graphics, ByVal chars As String, ByVal pattern As String, ByVal barTop As Integer)


        Dim i As Integer
        Dim t As String
        Dim t2 As String

        For i = 0 To Len(chars) - 1
            t = substr(chars, i, 1)
            t2 = substr(pattern, i, 1)

            If (t2 = "n") Then paint_block(g, paintedNarrow, (t = "b"), barTop)
            If (t2 = "w") Then paint_block(g, paintedWide, (t = "b"), barTop)
            If (t2 = "1") Then paint_block(g, paintedNarrow, (t = "b"), barTop)
            If (t2 = "2") Then paint_block(g, paintedNarrow * 2, (t = "b"), barTop)
            If (t2 = "3") Then paint_block(g, paintedNarrow * 3, (t = "b"), barTop)
            If (t2 = "4") Then paint_block(g, paintedNarrow * 4, (t = "b"), barTop)

        Next
    End Sub

    ''' <summary>
    ''' Zero-based wrapper over Mid; a start past the end yields an empty string instead of an
    ''' error. Returns Object, so callers wrap it in CStr or concatenation.
    ''' </summary>
    Private Function substr(ByVal s As String, ByVal pos As Integer, ByVal length As Integer) As Object
        substr = Mid(s, pos + 1, length)
    End Function

    ' Guard bars are painted with the extra height
    Private Sub paint_guard(ByVal g As Graphics, ByVal chars As String, ByVal pattern As String, ByVal offset As Integer)
        ' Guards reach iBarExtraHeight pixels below the data bars; resetting to 0 afterwards keeps
        ' later data symbols at normal length.
        paintedExtraHeight = iBarExtraHeight
        paint_pattern_at(g, chars, pattern, paintedPositionY)
        paintedExtraHeight = 0
    End Sub

    ''' <summary>
    ''' Estimates the symbol width in pixels per symbology from module counts rather than by
    ''' painting; the estimate matters only for the bar height when BarHeight is 0. It also sets the
    ''' narrow and wide module widths every painter uses, so it must run before any painter.
    ''' </summary>
    Private Sub CalculatePrintingInfo()
        Dim asciiValue As Integer
        Dim finalchars As Integer

        finalchars = Len(iCode)
        paintedNarrow = iBarXsize
        paintedWide = iBarXsize * iBarNsize

        If Me.BarType = tbarType.INTERLEAVED25 Then ' Interleaved 2of5
            If (finalchars Mod 2 = 0 And iBarCheckCharacter) Then
                finalchars = finalchars + 1
            End If
            If (finalchars Mod 2 = 1 And Not iBarCheckCharacter) Then
                finalchars = finalchars + 1
            End If
            If iBarCheckCharacter Then
                finalchars = finalchars + 1
            End If


            ' For "12345" with a check: odd length and a check adds nothing for evenness, the
            ' check makes 6, so 6 / 2 × (3 + 4) × 1 + 7 = 28 pixels at Xsize 1 and Nsize 2.
            paintedPositionX = CInt(finalchars / 2 * (3 + 2 * iBarNsize) * iBarXsize + 7 * iBarXsize)
        End If

        If Me.BarType = tbarType.UPCA Then 'UPCA 
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            paintedPositionX = finalchars * 7 * iBarXsize + 11 * iBarXsize

        End If

        If Me.BarType = tbarType.EAN13 Then 'EAN13 
            paintedPositionX = finalchars * 7 * iBarXsize + 11 * iBarXsize
        End If

        If Me.BarType = tbarType.EAN8 Then 'EAN8
            paintedPositionX = finalchars * 7 * iBarXsize + 11 * iBarXsize
        End If

        If Me.BarType = tbarType.CODE128 Then 'Code128
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            If iBarCode128Set <> tCode128Type.code128C Then
                paintedPositionX = ((11 * finalchars) + 35) * iBarXsize
            Else
                ' Set C packs two digits per symbol, so each counted character gets half a symbol
                ' width.
                paintedPositionX = (((11 * 0.5) * finalchars) + 35) * iBarXsize
            End If
        End If

        If Me.BarType = tbarType.EAN128 Then 'EAN128
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            paintedPositionX = (11 * finalchars + 35) * iBarXsize
        End If


        If Me.BarType = tbarType.UPCE Then ' UPC-E

            paintedPositionX = (1 * 42 * iBarXsize) + 9 * iBarXsize
        End If

        If Me.BarType = tbarType.IND25 Then 'Industrial 2 of 5
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            paintedPositionX = (finalchars * (3 + 2 * iBarNsize) * iBarXsize) + 7 * iBarXsize
        End If
        If Me.BarType = tbarType.MAT25 Then 'Matrix 2 of 5
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            paintedPositionX = (finalchars * (3 + 2 * iBarNsize) * iBarXsize) + 7 * iBarXsize
        End If
        If Me.BarType = tbarType.MSI Then 'MSI
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            paintedPositionX = (finalchars * (4 + 4 * (iBarNsize)) * iBarXsize) + ((1 + iBarNsize) * iBarXsize) + ((2 + iBarNsize) * iBarXsize)

        End If
        If Me.BarType = tbarType.CODABAR Then 'CODABAR
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            paintedPositionX = (finalchars + 2) * (4 + 3 * (iBarNsize)) * iBarXsize

        End If
        If Me.BarType = tbarType.CODE11 Then 'CODE-11
            If (iBarCheckCharacter) Or Len(iCode) > 10 Then finalchars = finalchars + 1
            paintedPositionX = (finalchars + 2 + 1) * (3 + 2 * (iBarNsize)) * iBarXsize

        End If
        If Me.BarType = tbarType.POSTNET Then 'Postnet
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            ' Postnet uses a fixed width of 10 × Xsize, whatever the digit count.
            paintedPositionX = iBarXsize * 10
        End If
        If Me.BarType = tbarType.BAR39 Then '39 CODE
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            ' With the defaults, "123456789012" plus a check is 13 characters: (13 + 2) × (3 × 2 +
            ' 6) + 14 × 1 = 194 pixels.
            paintedPositionX = (finalchars + 2) * (3 * (iBarNsize) + 6) * iBarXsize + (finalchars + 1) * iBarIsize * iBarXsize
        End If

        Dim newChar As String
        Dim position1 As Integer
        Dim lastIndex As Integer

        If Me.BarType = tbarType.BAR39EXT Then '39 EXT.CODE
            finalchars = 0
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            lastIndex = Len(iCode) - 1
            For position1 = 0 To lastIndex
                asciiValue = Asc(substr(iCode, position1, 1))
                If asciiValue < 128 Then
                    newChar = code39ext_map(asciiValue)
                    finalchars = finalchars + Len(newChar)
                End If
            Next position1
            paintedPositionX = (finalchars + 2) * (3 * (iBarNsize) + 6) * iBarXsize + (finalchars + 1) * iBarIsize * iBarXsize
        End If

        ' Counts one or two symbols per character from the lengths of the Code 39 extended map
        ' entries, for both Code 93 types.
        If Me.BarType = tbarType.CODE93 Or Me.BarType = tbarType.CODE93EXT Then ' CODE 93
            finalchars = 0
            If (iBarCheckCharacter) Then finalchars = finalchars + 1
            lastIndex = Len(iCode) - 1
            For position1 = 0 To lastIndex
                asciiValue = Asc(substr(iCode, position1, 1))
                If asciiValue < 128 Then
                    newChar = code39ext_map(asciiValue)
                    If Len(newChar) = 1 Then
                        finalchars = finalchars + 1
                    Else
                        finalchars = finalchars + 2
                    End If
                End If
            Next position1

            paintedPositionX = (finalchars + 2) * (9 * iBarXsize) + (finalchars + 1) * iBarIsize * iBarXsize
        End If

        ' With the 194-pixel default estimate and Hsize 0.45, the bars are CInt(87.3) = 87 pixels
        ' long.
        If (iBarHeight = 0) Then
            ' Height from the width of the code
            paintedBarHeight = CInt(paintedPositionX * iBarHSize)
        Else
            paintedBarHeight = iBarHeight
        End If

    End Sub
    ''' <summary>
    ''' Single drawing path for both screen and file. After painting, paintedPosition holds the
    ''' symbol's right edge and paintedPositionY the bottom of bars or text, which paintedWidth and
    ''' paintedHeight report.
    ''' </summary>
    Public Sub paintBarcode(ByVal g As Graphics)
        ' Each Exit Sub in the text code below disposes it first.
        Dim textBrush As New SolidBrush(iBarFontColor)

        ' Shown at most once per instance, because Evaluable is cleared right after and saveToFile
        ' clears it before painting.
        If Evaluable = True Then
            MsgBox("You are running an evaluation version. Please register at http:'www.vendor.example/barcode_dotnet.html", MsgBoxStyle.ApplicationModal, "RBarcode Evaluation version")
        End If
        Evaluable = False


        ' Clearing first is why paint_block never draws spaces: they stay the background color.
        g.Clear(iBarBackColor)
        ' Paint code
        BarcodeChecksum_Digits = ""
        ' Reset so paintSup2 and paintSup5 can store this paint's add-on text.
        paintedSupplementText = ""


        Call CalculatePrintingInfo()


        ' Painters start at the margins and move right from there.
        paintedPosition = iBarleftMargin
        paintedPositionY = iBartopMargin
        Dim textLocation As PointF
        paintedEndPosition = 0


        ' BarType holds one value, so at most one painter runs; a value outside the enum paints no
        ' bars.
        If Me.BarType = tbarType.CODE11 Then ipaint_code11(g)
        If Me.BarType = tbarType.MSI Then ipaint_msi(g)
        If Me.BarType = tbarType.CODABAR Then paintCODABAR(g)
        If Me.BarType = tbarType.BAR39 Then paint_code39(g)
        If Me.BarType = tbarType.BAR39EXT Then paint_code39ext(g)
        If Me.BarType = tbarType.INTERLEAVED25 Then paint_interleaved25(g)
        If Me.BarType = tbarType.CODE93 Then ipaint_code93(g)
        If Me.BarType = tbarType.EAN8 Then paintEAN8(g)
        If Me.BarType = tbarType.EAN13 Then paintEAN13(g)
        If Me.BarType = tbarType.UPCA Then paintUPCA(g)
        If Me.BarType = tbarType.UPCE Then paintUPCE(g)
        If Me.BarType = tbarType.CODE128 Then ipaint_code128(g)
        If Me.BarType = tbarType.EAN128 Then ipaint_code128UCC_c_or_B_or_A(g)
        If Me.BarType = tbarType.CODE93EXT Then ipaint_code93ext(g)
        If Me.BarType = tbarType.IND25 Then paint_ind25(g)
        If Me.BarType = tbarType.MAT25 Then paint_mat25(g)
        If Me.BarType = tbarType.POSTNET Then ' Postnet
            paint_postnet(g)
        End If

        ' Painters without an end guard leave this at 0, so the cursor marks the right edge
        ' instead.
        If paintedEndPosition = 0 Then paintedEndPosition = paintedPosition

        If Len(BarcodeChecksum_Digits) = 0 Then
            BarcodeChecksum_Digits = iCode
        End If


        ' Default result height; every text branch below overwrites it.
        paintedPositionY = paintedBarHeight + iBartopMargin

        Dim i2 As Object = Rnd()

        ' The red Demo label is drawn over the middle of the bars whenever Saving is set, and
        ' otherwise when Rnd() exceeds 0.5, so screen repaints show it at random.
        If Saving Or i2 > 0.5 Then
            Dim Demofont As New Font(New FontFamily("Arial"), 10)
            g.FillRectangle(New SolidBrush(Color.White), New Rectangle(iBarleftMargin, CInt(iBartopMargin + paintedBarHeight / 2), CInt(g.MeasureString("Demo", Demofont).Width), CInt(g.MeasureString("Demo", Demofont).Height)))
            textLocation = New PointF(iBarleftMargin, CSng(iBartopMargin + paintedBarHeight / 2))
            g.DrawString("Demo", Demofont, New SolidBrush(Color.Red), textLocation)
        End If

        ' Print human readable text
        If (iBarDrawText) Then

            Dim wt As Long
            Dim newChar As String
            Dim m As Long
            Dim iOffset As Integer
            Dim textmesurement As SizeF


            ' The size of "X" stands in for one character cell when centring text; its width falls
            ' back to the height when it measures 0.
            textmesurement = g.MeasureString("X", iBarFont)
            m = textmesurement.Height
            On Error Resume Next
            newChar = "X"
            textmesurement = g.MeasureString(newChar, iBarFont)
            wt = textmesurement.Width
            On Error GoTo 0
            If (wt = 0) Then wt = m


            If (iBarSupplement2 Or iBarSupplement5) Then
                If (Me.BarType = tbarType.EAN8 Or Me.BarType = tbarType.UPCA Or Me.BarType = tbarType.UPCE Or Me.BarType = tbarType.EAN13) Then
                    ' Centres the add-on text over the add-on: a 20-pixel add-on with two 6-pixel
                    ' characters gives (20 − 12) / 2 = 4.
                    iOffset = CInt((paintedSupEnd - paintedSupStart - Len(paintedSupplementText) * wt) / 2)
                    If iOffset < 0 Then iOffset = 0
                    ' The text sits at the add-on's offset below the top margin, moved up 2
                    ' pixels.
                    textLocation = New PointF(paintedSupStart + iOffset, iBartopMargin + paintedSupOffset - 2)
                    g.DrawString(paintedSupplementText, iBarFont, textBrush, textLocation)

                End If
            End If

            ' Postnet text is centred below the tall bars; Exit Sub skips every later layout.
            If Me.BarType = tbarType.POSTNET Then ' Postnet
                iOffset = CInt((paintedEndPosition - iBarleftMargin - Len(BarcodeChecksum_Digits) * wt) / 2)
                If iOffset < 0 Then iOffset = 0
                textLocation = New PointF(iBarleftMargin + iOffset, iBarPostnetHeightTallBar + m + 1 + iBartopMargin)
                g.DrawString(BarcodeChecksum_Digits, iBarFont, textBrush, textLocation)
                paintedPositionY = CInt(textLocation.Y + m)
                textBrush.Dispose()
                Exit Sub
            End If


            ' Needs the guard flag and 13 digits, otherwise the generic layout is used. The first
            ' digit goes left of the left margin, the next six are centred under the left half and
            ' the last six under the right half.
            If Me.BarType = tbarType.EAN13 And iBarguardBars And Len(BarcodeChecksum_Digits) >= 13 Then
                iOffset = 0
                textLocation = New PointF(iBarleftMargin - wt - 2, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(BarcodeChecksum_Digits, 0, 1)), iBarFont, textBrush, textLocation)


                Dim halfWidth As Single
                halfWidth = paintedLeftEnd - paintedLeftStart
                textmesurement = g.MeasureString(CStr(substr(BarcodeChecksum_Digits, 1, 6)), iBarFont)
                iOffset = CInt((halfWidth - textmesurement.Width) / 2)
                If iOffset < 0 Then iOffset = 0
                textLocation = New PointF(paintedLeftStart + iOffset, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(BarcodeChecksum_Digits, 1, 6)), iBarFont, textBrush, textLocation)

                halfWidth = paintedRightEnd - paintedRightStart
                textmesurement = g.MeasureString(CStr(substr(BarcodeChecksum_Digits, 7, 6)), iBarFont)
                iOffset = CInt((halfWidth - textmesurement.Width) / 2)
                If iOffset < 0 Then iOffset = 0
                textLocation = New PointF(paintedRightStart + iOffset, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(BarcodeChecksum_Digits, 7, 6)), iBarFont, textBrush, textLocation)

                paintedPositionY = CInt(paintedBarHeight + m + 1 + iBartopMargin)
                textBrush.Dispose()
                Exit Sub
            End If


            ' First digit left of the margin, five digits centred under each half, and the
            ' remaining text right of the end guard.
            If Me.BarType = tbarType.UPCA And iBarguardBars And Len(BarcodeChecksum_Digits) >= 12 Then

                iOffset = 0
                textLocation = New PointF(iBarleftMargin - wt, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(BarcodeChecksum_Digits, 0, 1)), iBarFont, textBrush, textLocation)

                Dim halfWidth As Single
                halfWidth = paintedLeftEnd - paintedLeftStart
                textmesurement = g.MeasureString(CStr(substr(BarcodeChecksum_Digits, 1, 5)), iBarFont)
                iOffset = CInt((halfWidth - textmesurement.Width) / 2)
                If iOffset < 0 Then iOffset = 0
                textLocation = New PointF(paintedLeftStart + iOffset, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(BarcodeChecksum_Digits, 1, 5)), iBarFont, textBrush, textLocation)

                halfWidth = paintedRightEnd - paintedRightStart
                textmesurement = g.MeasureString(CStr(substr(BarcodeChecksum_Digits, 6, 5)), iBarFont)
                iOffset = CInt((halfWidth - textmesurement.Width) / 2)
                If iOffset < 0 Then iOffset = 0
                textLocation = New PointF(paintedRightStart + iOffset, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(BarcodeChecksum_Digits, 6, 5)), iBarFont, textBrush, textLocation)

                ' add check character
                textLocation = New PointF(paintedEndPosition + 3, paintedBarHeight + 4 + iBartopMargin)
                ' Reads from index 11; with 12 digits that is the check digit alone.
                g.DrawString(CStr(substr(BarcodeChecksum_Digits, 11, 2)), iBarFont, textBrush, textLocation)

                paintedPositionY = CInt(paintedBarHeight + m + 1 + iBartopMargin)

                textBrush.Dispose()
                Exit Sub
            End If

            ' Four digits centred under each half, measured between the edges recorded by
            ' paintEAN8.
            If (Me.BarType = tbarType.EAN8 And iBarguardBars And Len(BarcodeChecksum_Digits) >= 8) Then

                iOffset = 0
                Dim halfWidth As Single
                halfWidth = paintedLeftEnd - paintedLeftStart
                textmesurement = g.MeasureString(CStr(substr(BarcodeChecksum_Digits, 0, 4)), iBarFont)
                iOffset = CInt((halfWidth - textmesurement.Width) / 2)
                If iOffset < 0 Then iOffset = 0
                textLocation = New PointF(paintedLeftStart + iOffset, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(iCode, 0, 4)), iBarFont, textBrush, textLocation)

                halfWidth = paintedRightEnd - paintedRightStart
                textmesurement = g.MeasureString(CStr(substr(BarcodeChecksum_Digits, 4, 4)), iBarFont)
                iOffset = CInt((halfWidth - textmesurement.Width) / 2)
                If iOffset < 0 Then iOffset = 0
                textLocation = New PointF(paintedRightStart + iOffset, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(iCode, 4, 4)), iBarFont, textBrush, textLocation)


                paintedPositionY = CInt(paintedBarHeight + m + 1 + iBartopMargin)


                textBrush.Dispose()
                Exit Sub
            End If


            ' The first character of Code goes left of the margin and the six compressed digits
            ' are centred between paintedLeftStart and paintedRightEnd.
            If (Me.BarType = tbarType.UPCE And iBarguardBars) Then
                iOffset = 0

                textLocation = New PointF(iBarleftMargin - wt - 2, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(CStr(substr(iCode, 0, 1)), iBarFont, textBrush, textLocation)

                Dim digitsWidth As Single
                digitsWidth = paintedRightEnd - paintedLeftStart
                textmesurement = g.MeasureString(BarcodeChecksum_Digits, iBarFont)
                iOffset = CInt((digitsWidth - textmesurement.Width) / 2)
                If iOffset < 0 Then iOffset = 0
                textLocation = New PointF(paintedLeftStart + iOffset, paintedBarHeight + 4 + iBartopMargin)
                g.DrawString(BarcodeChecksum_Digits, iBarFont, textBrush, textLocation)

                paintedPositionY = CInt(paintedBarHeight + m + 1 + iBartopMargin)
                textBrush.Dispose()
                Exit Sub
            End If


            ' Generic layout: text is centred between the left margin and paintedEndPosition; an
            ' end at 204 with margin 10 and text 80 pixels wide gives an offset of (194 − 80) / 2
            ' = 57, and a negative offset is clamped to 0.
            Dim symbolWidth As Single

            symbolWidth = paintedEndPosition - iBarleftMargin
            textmesurement = g.MeasureString(BarcodeChecksum_Digits, iBarFont)
            iOffset = CInt((symbolWidth - textmesurement.Width) / 2)
            If iOffset < 0 Then iOffset = 0
            If (iBarOnTop = False) Then
                textLocation = New PointF(iBarleftMargin + iOffset, paintedBarHeight + iBartopMargin + 4)
                g.DrawString(BarcodeChecksum_Digits, iBarFont, textBrush, textLocation)
            Else
                ' On top, the text uses a fixed y of 4, independent of BartopMargin.
                textLocation = New PointF(iBarleftMargin + iOffset, 4)
                g.DrawString(BarcodeChecksum_Digits, iBarFont, textBrush, textLocation)
            End If

            ' Set to the same value whether the text is above or below the bars.
            paintedPositionY = CInt(paintedBarHeight + m + 1 + iBartopMargin)


        End If


        textBrush.Dispose()
    End Sub


    ''' <summary>
    ''' Right edge from the most recent paintBarcode call, including the left margin; it is 0 before
    ''' the first paint.
    ''' </summary>
    <Description("Width of the painted barcode image?"), Category("Format")> ReadOnly Property paintedWidth() As Integer
        Get
            paintedWidth = paintedPosition
        End Get
    End Property
    ''' <summary>
    ''' Bottom of the bars or text from the most recent paint, including the top margin.
    ''' </summary>
    <Description("Height of the painted barcode image?"), Category("Format")> ReadOnly Property paintedHeight() As Integer
        Get
            paintedHeight = paintedPositionY
        End Get
    End Property
    ''' <summary>
    ''' Every repaint regenerates the whole symbol from the current properties; Invalidate in the
    ''' setters triggers it.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        Me.paintBarcode(pe.Graphics)
    End Sub

    ''' <summary>
    ''' Only calls the base; paintBarcode clears to BarBackColor itself.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(pevent)

    End Sub

End Class
