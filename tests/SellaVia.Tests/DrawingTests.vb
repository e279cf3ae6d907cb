Imports System.Drawing.Printing

''' <summary>A white page to draw on, read back pixel by pixel.</summary>
Public Class Page
    Implements IDisposable

    ''' <summary>
    ''' The table tests use coordinates inside this 300 × 200 page.
    ''' </summary>
    Public ReadOnly Bitmap As New Bitmap(300, 200)
    Public ReadOnly g As Graphics = Graphics.FromImage(Bitmap)
    Public ReadOnly Font As New Font("Arial", 10.0F)

    Public Sub New()
        ' A new Bitmap is transparent black, which would count as ink everywhere, so the page is
        ' painted white first.
        g.Clear(Color.White)
    End Sub

    Public Function Pixel(ByVal x As Integer, ByVal y As Integer) As Integer
        ' ToArgb is used because Color equality also compares names, so a pixel read back would
        ' never equal Color.LightGray itself.
        Return Bitmap.GetPixel(x, y).ToArgb()
    End Function

    ''' <summary>Bounds of the pixels that are not white, from column FromX on.</summary>
    Public Function Ink(Optional ByVal FromX As Integer = 0) As Rectangle
        ' Grows a bounding box over every pixel whose red channel is below 200, so faint
        ' anti-aliased edges are left out. An empty page returns Rectangle.Empty. Because only red
        ' is tested, blue ink counts and pure red does not. FromX skips earlier text, for example
        ' the "ab" that comes before a tab.
        Dim r As Rectangle = Rectangle.Empty
        For x As Integer = FromX To Bitmap.Width - 1
            For y As Integer = 0 To Bitmap.Height - 1
                If Bitmap.GetPixel(x, y).R < 200 Then
                    r = If(r.IsEmpty, New Rectangle(x, y, 1, 1), Rectangle.Union(r, New Rectangle(x, y, 1, 1)))
                End If
            Next
        Next
        Return r
    End Function

    ''' <summary>How many separate bands of rows hold ink.</summary>
    Public Function InkRowBands() As Integer
        ' Counts each row that has ink when the row above had none; two text lines with blank rows
        ' between them give 2.
        Dim bands As Integer = 0
        Dim before As Boolean = False
        For y As Integer = 0 To Bitmap.Height - 1
            Dim inked As Boolean = False
            For x As Integer = 0 To Bitmap.Width - 1
                If Bitmap.GetPixel(x, y).R < 200 Then inked = True
            Next
            If inked And Not before Then bands += 1
            before = inked
        Next
        Return bands
    End Function

    ''' <summary>
    ''' The Graphics is released before the bitmap it draws on.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        g.Dispose()
        Bitmap.Dispose()
        Font.Dispose()
    End Sub
End Class

Public Class TableTests

    ''' <summary>
    ''' A 2 × 2 grid that is 200 wide, so each cell is 100 wide and height / 2 tall.
    ''' </summary>
    Private Shared Function Grid(ByVal p As Page, ByVal height As Single) As Table
        Dim t As New Table()
        t.Init(0, 0, 200, height, 2, 2)
        Return t
    End Function

    <Fact()> Public Sub FixedCellsAreShadedAndFreeCellsStayWhite()
        Using p As New Page()
            Grid(p, 100).Draw(p.g)
            ' The expected shading shows that row 0 and column 0 are fixed and cell (1, 1) is
            ' free.
            Assert.Equal(Color.LightGray.ToArgb(), p.Pixel(50, 25))
            Assert.Equal(Color.LightGray.ToArgb(), p.Pixel(50, 75))
            Assert.Equal(Color.White.ToArgb(), p.Pixel(150, 75))
        End Using
    End Sub

    <Fact()> Public Sub BlackWhiteMakesTheShadeGreyAndFaxMakesItWhite()
        Using p As New Page()
            Dim t As Table = Grid(p, 100)
            t.ColorFixed = Color.Red
            t.ColorBlackWhite = True
            t.Draw(p.g)
            ' 76 is red's luminance weight 0.299 × 255 ≈ 76.2, rounded down.
            Assert.Equal(Color.FromArgb(76, 76, 76).ToArgb(), p.Pixel(50, 25))
            ' Redrawing on the same page overwrites the grey, so the fax setting wins over
            ' black-and-white.
            t.OptimizedForFax = True
            t.Draw(p.g)
            Assert.Equal(Color.White.ToArgb(), p.Pixel(50, 25))
        End Using
    End Sub

    <Fact()> Public Sub HeadColCombineIsDrawnAboveRowZero()
        Using p As New Page()
            Dim t As Table = Grid(p, 100)
            t.HeadColCombineHeight = 10
            t.ColorHeadColCombine = Color.Blue
            t.AddHeadColCombine(0, 1, "")
            t.Draw(p.g)
            ' A second draw must leave row 0 at 40: 50 minus the 10-pixel header, not reduced a
            ' second time.
            t.Draw(p.g)
            Assert.Equal(40.0F, t(0))
            Assert.Equal(Color.Blue.ToArgb(), p.Pixel(150, 5))
            Assert.Equal(Color.LightGray.ToArgb(), p.Pixel(150, 15))
            Assert.Equal(Color.White.ToArgb(), p.Pixel(150, 80))
        End Using
    End Sub

    <Fact()> Public Sub TextMatrixDrawsInsideItsCell()
        Using p As New Page()
            ' In a 200-high grid, cell (1, 1) spans (100, 100) to (200, 200). Horizontal text must
            ' stay inside it and be wider than it is tall.
            Grid(p, 200).TextMatrix(p.g, 1, 1, "WWWWWW")
            Dim ink As Rectangle = p.Ink()
            Assert.True(New Rectangle(100, 100, 100, 100).Contains(ink), ink.ToString())
            Assert.True(ink.Width > ink.Height)
        End Using
        Using p As New Page()
            Dim t As Table = Grid(p, 200)
            t.AlignText = Table.eAlignText.BottomToTop
            ' Cell (1, 0) is x 0 to 100, y 100 to 200, so the first index is the row. Text turned
            ' bottom-to-top must be taller than it is wide.
            t.TextMatrix(p.g, 1, 0, "WWWWWW")
            Dim ink As Rectangle = p.Ink()
            Assert.True(New Rectangle(0, 100, 100, 100).Contains(ink), ink.ToString())
            Assert.True(ink.Height > ink.Width)
        End Using
    End Sub

    <Fact()> Public Sub FTextMatrixDrawsOneLinePerPartInItsCell()
        Using p As New Page()
            ' '|' splits the text into two lines, the second of them bold. With a height of 160
            ' the cell is (0, 80, 100, 80). The ink must be centred near x = 50 and show two
            ' separate row bands.
            Grid(p, 160).fTextMatrix(p.g, 1, 0, "a|</BOLD/b/>")
            Dim ink As Rectangle = p.Ink()
            Assert.True(New Rectangle(0, 80, 100, 80).Contains(ink), ink.ToString())
            Assert.InRange(ink.Left + ink.Width / 2, 45, 55)
            Assert.Equal(2, p.InkRowBands())
        End Using
    End Sub

    <Fact()> Public Sub SelectRowOutlinesTheRowInRed()
        Using p As New Page()
            ' Only SelectRow draws here, so row 0 must stay white while row 1's left edge turns
            ' red.
            Grid(p, 100).SelectRow(p.g, 1)
            Assert.Equal(Color.Red.ToArgb(), p.Pixel(2, 75))
            Assert.Equal(Color.White.ToArgb(), p.Pixel(2, 25))
        End Using
    End Sub
End Class

Public Class FStringTests

    <Fact()> Public Sub BoldIsWiderThanPlain()
        Using p As New Page()
            Dim f As New FString()
            f.Draw("mmmm", p.g, p.Font, Brushes.Black, 10, 10)
            Dim plain As Single = f.TextWidth
            Dim plainInk As Rectangle = p.Ink()
            p.g.Clear(Color.White)
            ' The tag name is lower case, so this also checks that names are matched without
            ' regard to case.
            f.Draw("</bold/mmmm/>", p.g, p.Font, Brushes.Black, 10, 10)
            Assert.True(f.TextWidth > plain)
            Assert.True(p.Ink().Right > plainInk.Right)
        End Using
    End Sub

    <Fact()> Public Sub TabMovesThePenToXPlusPos()
        Using p As New Page()
            Dim f As New FString()
            ' With X = 10, the tab puts "I" at 10 + 40 = 50. Ink(35) starts past "ab", and the
            ' range allows for the glyph's side bearing. TextWidth is max(width of "ab", 40 +
            ' width of "I"), so just over 40.
            f.Draw("ab</TAB/40/>I", p.g, p.Font, Brushes.Black, 10, 10)
            Assert.InRange(p.Ink(35).Left, 50, 54)
            Assert.InRange(f.TextWidth, 40.5F, 50.0F)
        End Using
    End Sub

    <Fact()> Public Sub AlignmentsPlaceTheLineAroundXAndY()
        Using p As New Page()
            Dim f As New FString With {.HorizontalAlignment = HorizontalAlignment.Right, .VerticalAlignment = StringAlignment.Far}
            ' Right and Far shift the line left by its width and up by the font height, so the ink
            ' must end just left of x = 100 and just above y = 60.
            f.Draw("Hg", p.g, p.Font, Brushes.Black, 100, 60)
            Dim ink As Rectangle = p.Ink()
            Assert.InRange(ink.Right, 94, 101)
            Assert.InRange(ink.Bottom, 50, 61)
        End Using
    End Sub
End Class

Public Class PageFrameTests
    <Fact()> Public Sub MeasureStringCountsTabsAndLeavesTagsOut()
        Using p As New Page()
            Dim frame As New PageFrame With {.Font = p.Font}
            Dim w = Function(s As String) p.g.MeasureString(s, p.Font).Width
            ' The "A" before the first tab is overtaken, so the width is the larger of the two tab
            ' stops plus their text. The last argument gives the decimal places that must agree,
            ' not pixels.
            Assert.Equal(Math.Max(20 + w("Name"), 60 + w("X")), frame.MeasureString(p.g, "A</TAB/20/>Name</TAB/60/>X", True).Width, 2)
            Assert.Equal(w("Plain"), frame.MeasureString(p.g, "Plain", True).Width, 2)
            ' The tag is dropped and its text is measured in the regular font, as plain "abcd".
            Assert.Equal(w("abcd"), frame.MeasureString(p.g, "</BOLD/abc/>d").Width, 2)
        End Using
    End Sub

    <Fact()> Public Sub OutTextRowfDrawsTaggedTextThroughFString()
        Using p As New Page()
            Dim frame As New PageFrame With {.Font = p.Font}
            ' One call writes one row. The tab places "x" at 80, and Ink(60) starts to the right
            ' of the bold text so that only "x" is found.
            frame.OutTextRowf(p.g, "</BOLD/WWWW/></TAB/80/>x")
            Assert.Equal(1, frame.Row)
            Assert.InRange(p.Ink(60).Left, 80, 84)
        End Using
    End Sub
End Class

Public Class PrintPhysicalTests
    <Fact()> Public Sub SetMarginBoundsReportsAMissingPrinter()
        ' The test assumes the machine has no usable printer: the failure must be recorded in the
        ' two properties rather than thrown.
        Dim printer As New Print_PHYSICAL()
        printer.SetMarginBounds(New PrintDocument())
        Assert.True(printer.InvalidPrinterException)
        Assert.NotEmpty(printer.ExceptionMessage)
    End Sub
End Class
