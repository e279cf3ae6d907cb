Imports System.Globalization
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions

Public Class PageFrame
    ''' <summary>
    ''' Horizontal inset from the margin box on each side of the client area; Init subtracts it
    ''' twice from the width, and the watermark angle adds 20 back.
    ''' </summary>
    Private Const _Offset_LeftRight As Single = 10.0F
    ''' <summary>
    ''' Vertical gap kept below the header and above the footer; Init subtracts it twice from the
    ''' client height.
    ''' </summary>
    Private Const _Offset_TopBottom As Single = 3.0F
    Private _LogoBitmap As Bitmap
    Private _Logo_Width As Single
    ''' <summary>
    ''' Width of the middle header cell between the logo cell and the position column, recomputed in
    ''' Draw from the margin width.
    ''' </summary>
    Private _BV_Width As Single
    Private _Pos_Width As Single
    Private _Date_Width As Single
    Private _Header_Height As Single
    Private _Footer_Height As Single
    ''' <summary>
    ''' Area for row output: the margin box minus the left/right inset, the header, the footer and
    ''' the top/bottom gaps; set only by Init.
    ''' </summary>
    Private _ClientBounds As RectangleF
    Private _Printer As Print_PHYSICAL
    Private _Project_Heading As String
    Private _ProNr_Heading As String
    Private _Side_Heading As String
    Private _Pos_Heading As String
    Private _Date_Heading As String

#Region "WaterMark"
    ''' <summary>
    ''' Used as the em size when the text is added to the path, so it is in the units of the
    ''' Graphics passed to OutTextWatermark.
    ''' </summary>
    Private _WaterMarkFontSize As Single
    Public Property WaterMarkFontSize() As Single
        Set(ByVal value As Single)
            _WaterMarkFontSize = value
        End Set
        Get
            Return _WaterMarkFontSize
        End Get
    End Property

    Private _WaterMarkVisible As Boolean
    Public Property WaterMarkVisible() As Boolean
        Set(ByVal value As Boolean)
            _WaterMarkVisible = value
        End Set
        Get
            Return _WaterMarkVisible
        End Get
    End Property

    Private _WaterMarkText As String
    Public Property WaterMarkText() As String
        Set(ByVal value As String)
            _WaterMarkText = value
        End Set
        Get
            Return _WaterMarkText
        End Get
    End Property

    Private _WaterMarkPenWidth As Single
    Public Property WaterMarkPenWidth() As Single
        Set(ByVal value As Single)
            _WaterMarkPenWidth = value
        End Set
        Get
            Return _WaterMarkPenWidth
        End Get
    End Property

    Private _WaterMarkColor As Color
    Public Property WaterMarkColor() As Color
        Set(ByVal value As Color)
            _WaterMarkColor = value
        End Set
        Get
            Return _WaterMarkColor
        End Get
    End Property

    ''' <summary>
    ''' When it has no value the watermark is only outlined; otherwise the path is filled first and
    ''' the outline is drawn over it.
    ''' </summary>
    Private _WaterMarkFillColor As Nullable(Of Color)
    Public Property WaterMarkFillColor() As Nullable(Of Color)
        Set(ByVal value As Nullable(Of Color))
            _WaterMarkFillColor = value
        End Set
        Get
            Return _WaterMarkFillColor
        End Get
    End Property

#End Region

    Private _ColorBlackWhite As Boolean
    Public Property ColorBlackWhite() As Boolean
        Set(ByVal Value As Boolean)
            ' The matrix is rebuilt only when the value changes. True gives a grayscale matrix
            ' whose three input rows weight red, green and blue by 0.3, 0.59 and 0.11 for every
            ' output channel, so a pure red pixel becomes gray 0.3; False restores the identity
            ' matrix.
            If _ColorBlackWhite <> Value Then
                _ColorBlackWhite = Value
                If Value = True Then
                    _ColorMatrix = New ColorMatrix(New Single()() {New Single() {0.3F, 0.3F, 0.3F, 0, 0}, _
                                                                New Single() {0.59F, 0.59F, 0.59F, 0, 0}, _
                                                                New Single() {0.11F, 0.11F, 0.11F, 0, 0}, _
                                                                New Single() {0, 0, 0, 1, 0}, _
                                                                New Single() {0, 0, 0, 0, 1}})

                Else
                    _ColorMatrix = New ColorMatrix()
                End If
            End If
        End Set
        Get
            Return _ColorBlackWhite
        End Get
    End Property

    ''' <summary>
    ''' Identity by default, so the logo is drawn in its own colors until ColorBlackWhite is set
    ''' True; Draw applies it to the logo only.
    ''' </summary>
    Private _ColorMatrix As ColorMatrix = New ColorMatrix()

    Public ReadOnly Property ClientBound As RectangleF
        Get
            Return _ClientBounds
        End Get
    End Property

    Public Property LogoBitmap As Bitmap
        Get
            Return _LogoBitmap
        End Get
        Set(ByVal Value As Bitmap)
            _LogoBitmap = Value
        End Set
    End Property

    Private _Project As IStructureProject
    Property Data_Project As IStructureProject
        Get
            Return _Project
        End Get
        Set(ByVal value As IStructureProject)
            _Project = value
        End Set
    End Property

    Private _FileName As String
    Public Property FileName() As String
        Set(ByVal Value As String)
            _FileName = Value
        End Set
        Get
            Return _FileName
        End Get
    End Property

    Private _addInfo As String
    Public Property AddInfo() As String
        Set(ByVal Value As String)
            _addInfo = Value
        End Set
        Get
            Return _addInfo
        End Get

    End Property


    Private _TextDALNONO_LANLADEX As String
    Public Property TextDALNONO_LANLADEX() As String
        Get
            Return _TextDALNONO_LANLADEX
        End Get
        Set(ByVal Value As String)
            _TextDALNONO_LANLADEX = Value
        End Set
    End Property

    ''' <summary>
    ''' The five heading getters share _useResources: until any heading setter runs they return
    ''' resource strings. The first set switches all five to their own fields, so headings not set
    ''' afterwards return Nothing.
    ''' </summary>
    Public Property Project_Heading() As String
        Get
            If _useResources Then
                Return My.Resources.Development
            Else
                Return _Project_Heading
            End If
        End Get
        Set(ByVal value As String)
            _Project_Heading = value
            _useResources = False
        End Set
    End Property

    Public Property ProNr_Heading() As String
        Get
            If _useResources Then
                Return My.Resources.ProNr
            Else
                Return _ProNr_Heading
            End If
        End Get
        Set(ByVal value As String)
            _ProNr_Heading = value
            _useResources = False
        End Set
    End Property

    Public Property Side_Heading() As String
        Get
            If _useResources Then
                Return My.Resources.Side
            Else
                Return _Side_Heading
            End If
        End Get
        Set(ByVal value As String)
            _Side_Heading = value
            _useResources = False
        End Set
    End Property

    Public Property Pos_Heading() As String
        Get
            If _useResources Then
                Return My.Resources.Pos
            Else
                Return _Pos_Heading
            End If
        End Get
        Set(ByVal value As String)
            _Pos_Heading = value
            _useResources = False
        End Set
    End Property

    Public Property Date_Heading() As String
        Get
            If _useResources Then
                Return My.Resources.DateText
            Else
                Return _Date_Heading
            End If
        End Get
        Set(ByVal value As String)
            _Date_Heading = value
            _useResources = False
        End Set
    End Property

    Public Property Logo_Width() As Single
        Set(ByVal Value As Single)
            _Logo_Width = Value
        End Set
        Get
            Return _Logo_Width
        End Get
    End Property

    Public Property Pos_Width() As Single
        Set(ByVal Value As Single)
            _Pos_Width = Value
        End Set
        Get
            Return _Pos_Width
        End Get
    End Property

    Public Property Date_Width() As Single
        Set(ByVal Value As Single)
            _Date_Width = Value
        End Set
        Get
            Return _Date_Width
        End Get
    End Property

    Public Property Header_Height() As Single
        Set(ByVal Value As Single)
            _Header_Height = Value
        End Set
        Get
            Return _Header_Height
        End Get
    End Property

    Public Property Footer_Height() As Single
        Set(ByVal Value As Single)
            _Footer_Height = Value
        End Set
        Get
            Return _Footer_Height
        End Get
    End Property

    Private _Copyright As String
    Public Property Copyright() As String
        Set(ByVal Value As String)
            _Copyright = Value
        End Set
        Get
            Return _Copyright
        End Get
    End Property

    Private _Visible As Boolean
    Public Property Visible() As Boolean
        Set(ByVal Value As Boolean)
            _Visible = Value
        End Set
        Get
            Return _Visible
        End Get
    End Property

    ''' <summary>
    ''' _Page with _StartRow and _EndRow forms the visible window; _Row is the running row over all
    ''' pages, starting at 1.
    ''' </summary>
    Private _Page As Integer
    Private _MaxPage As Integer
    Private _HeightRow As Single
    ''' <summary>
    ''' Whole rows that fit in the client height; several methods divide by it, so it must be
    ''' positive before any row method runs.
    ''' </summary>
    Private _RowsPage As Integer
    Private _Row As Integer
    Private _StartRow As Integer
    Private _EndRow As Integer
    Private _Font As Font
    Private _fString As FString
    ''' <summary>
    ''' X is the right end of the last drawn text or line; Y is recomputed from _Row whenever
    ''' Current is read.
    ''' </summary>
    Private _Current As System.Drawing.PointF
    Private _ptf As PointF
    Private _strfmt As StringFormat

    ''' <summary>
    ''' True from the constructor; cleared by the first heading setter.
    ''' </summary>
    Private _useResources As Boolean
    ''' <summary>
    ''' Invariant culture, used to parse tab positions with a dot as decimal separator.
    ''' </summary>
    Private _neutralCultur As CultureInfo
    ''' <summary>
    ''' Replaces the font and recomputes the layout with the printer from an earlier Init call, so
    ''' that call must come first.
    ''' </summary>
    Public Sub Init(ByVal MainFont As Font)
        _Font = MainFont
        Init(_Printer)
    End Sub
    Public Sub Init(ByVal Printer As Print_PHYSICAL, ByVal MainFont As Font)
        _Font = MainFont
        Init(Printer)
    End Sub
    ''' <summary>
    ''' Derives the layout. Example: margin box 10,10,190,277 with header 25 and footer 12 gives
    ''' client X 20, Y 38, width 170 and height 277-25-12-6 = 234. A measured row height of 4.5 then
    ''' gives 52 rows per page. The row height is measured on the printer's measurement graphics in
    ''' millimeters.
    ''' </summary>
    Public Sub Init(ByVal Printer As Print_PHYSICAL)
        _Printer = Printer
        Dim g As Graphics
        Dim Ra As Rectangle
        Ra = _Printer.MarginBounds
        _ClientBounds.X = Ra.Left + _Offset_LeftRight
        _ClientBounds.Y = Ra.Top + _Header_Height + _Offset_TopBottom
        _ClientBounds.Width = Ra.Width - 2 * _Offset_LeftRight
        _ClientBounds.Height = Ra.Height - _Header_Height - _Footer_Height - 2 * _Offset_TopBottom
        g = _Printer.PrintDocument.PrinterSettings.CreateMeasurementGraphics()
        g.PageUnit = GraphicsUnit.Millimeter
        g.PageScale = 1
        _HeightRow = g.MeasureString("ABC", _Font).Height
        g.Dispose()
        ' Int floors the quotient, so a partial last row is dropped.
        _RowsPage = CInt(Int(_ClientBounds.Height / _HeightRow))
    End Sub

    ''' <summary>
    ''' Selects the page to draw. With 52 rows per page, Page 2 gives the window 53 to 104 and
    ''' resets _Row to 1, so the caller replays all output from the start and only rows 53 to 104
    ''' are drawn.
    ''' </summary>
    Public Property Page() As Integer
        Set(ByVal value As Integer)
            _Page = value
            _StartRow = (_Page - 1) * _RowsPage + 1
            _EndRow = _Page * _RowsPage
            _Row = 1
        End Set
        Get
            Return _Page
        End Get
    End Property
    ''' <summary>
    ''' Default indexed property giving the page of a row, rounded up: with 52 rows per page, row 52
    ''' is on page 1 and row 53 on page 2; row 0 gives page 0.
    ''' </summary>
    Default Public ReadOnly Property PageOfRow(ByVal Row As Integer) As Integer
        Get
            Dim Page As Integer
            Page = Row \ _RowsPage
            If Row / _RowsPage - Page > 0 Then
                Page = Page + 1
            End If
            Return Page
        End Get
    End Property
    ''' <summary>
    ''' Remainder of _Row by the rows per page: row 55 with 52 per page gives 3, but the last row of
    ''' a page, such as 52, gives 0 rather than 52.
    ''' </summary>
    Public ReadOnly Property RowOfPage() As Integer
        Get
            Return _Row - (_Row \ _RowsPage) * _RowsPage
        End Get
    End Property
    Public Property Row() As Integer
        Get
            Return _Row
        End Get
        Set(ByVal value As Integer)
            _Row = value
        End Set
    End Property
    Public ReadOnly Property HeightRow() As Single
        Get
            Return _HeightRow
        End Get
    End Property
    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal value As Font)
            _Font = value
        End Set
    End Property
    ''' <summary>
    ''' Y is the bottom edge of the current row within its page: (_Row-1) mod rows per page, plus
    ''' one, times the row height. With 52 rows of 4.5, row 53 gives Top + 4.5, the same as row 1.
    ''' </summary>
    Public ReadOnly Property Current() As PointF
        Get
            _Current.Y = _ClientBounds.Top + (_Row - ((_Row - 1) \ _RowsPage) * _RowsPage) * _HeightRow
            Return _Current
        End Get
    End Property
    ''' <summary>
    ''' The window from the Page setter; every drawing method checks it, so rows of other pages
    ''' advance _Row without drawing.
    ''' </summary>
    Private Function IsPage() As Boolean
        Return _Row >= _StartRow And _Row <= _EndRow
    End Function

    ''' <summary>
    ''' Rows left until the end of the current page, using the same rounded-up page as PageOfRow:
    ''' with 52 per page, row 50 gives 2, row 52 gives 0 and row 53 gives 51.
    ''' </summary>
    Public Function RowDistanceToPageEnd() As Integer
        Dim Page As Integer
        Page = CInt(Int(_Row / _RowsPage))
        If _Row / _RowsPage - Page > 0 Then
            Page = Page + 1
        End If
        Return Page * _RowsPage - _Row
    End Function
    ''' <summary>
    ''' Blank line that is suppressed at the top of a page: _Row advances only when its position
    ''' within its page is above 1. With 52 per page, row 53 stays put and row 54 moves to 55.
    ''' </summary>
    Public Sub OutTextRow()
        Dim Page As Integer
        Page = CInt(Int(_Row / _RowsPage))
        If _Row / _RowsPage - Page > 0 Then
            Page = Page + 1
        End If
        If _Row - _RowsPage * (Page - 1) > 1 Then
            _Row = _Row + 1
        End If
    End Sub
    ''' <summary>
    ''' Each call goes through the suppression above, so at the first row of a page none of the nLF
    ''' lines advance.
    ''' </summary>
    Public Sub OutTextRow(ByVal nLF As Integer)
        Dim i As Integer
        For i = 1 To nLF
            OutTextRow()
        Next
    End Sub
    ''' <summary>
    ''' Draws at the client left, offset from the window start by the current row, and records the
    ''' text end in _Current.X; the row advances when CrLf is True whether or not the row was drawn.
    ''' </summary>
    Public Sub OutTextRow(ByVal g As Graphics, ByVal Text As String, ByVal CrLf As Boolean)
        If IsPage() Then
            g.DrawString(Text, _Font, Brushes.Black, _ClientBounds.Left, _ClientBounds.Top + (_Row - _StartRow) * _HeightRow)
            _Current.X = _ClientBounds.Left + g.MeasureString(Text, _Font, _ptf, _strfmt).Width
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub
    Public Sub OutTextRow(ByVal g As Graphics, ByVal Text As String)
        OutTextRow(g, Text, True)
    End Sub
    Public Sub OutTextRow(ByVal g As Graphics, ByVal x As Single, ByVal Row As Integer, ByVal Text As String)
        OutTextRow(g, x, Row, Text, True)
    End Sub
    ''' <summary>
    ''' Visibility is decided by the field _Row, while the Row argument only sets the vertical
    ''' position; x is an absolute page coordinate, not relative to the client area.
    ''' </summary>
    Public Sub OutTextRow(ByVal g As Graphics, ByVal x As Single, ByVal Row As Integer, ByVal Text As String, ByVal CrLf As Boolean)
        If IsPage() Then
            g.DrawString(Text, _Font, Brushes.Black, x, _ClientBounds.Top + (Row - _StartRow) * _HeightRow)
            _Current.X = x + g.MeasureString(Text, _Font, _ptf, _strfmt).Width
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub
    Public Sub LineRow(ByVal g As Graphics)
        LineRow(g, 0, _ClientBounds.Width, True)
    End Sub
    Public Sub LineRow(ByVal g As Graphics, ByVal CrLf As Boolean)
        LineRow(g, 0, _ClientBounds.Width, CrLf)
    End Sub
    ''' <summary>
    ''' Horizontal rule through the middle of the current row, with x and length relative to the
    ''' client left; the shorter overloads span the full client width with a 0.25 black pen.
    ''' </summary>
    Public Sub LineRow(ByVal g As Graphics, ByVal x As Single, ByVal length As Single, ByVal CrLf As Boolean)
        If IsPage() Then
            Dim Y As Single
            Y = _ClientBounds.Top + (Row - _StartRow) * _HeightRow + 0.5F * _HeightRow
            Using pen As New Pen(Color.Black, 0.25F)
                g.DrawLine(pen, _ClientBounds.Left + x, Y, _ClientBounds.Left + x + length, Y)
            End Using
            _Current.X = _ClientBounds.Left + x + length
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub

    Public Sub LineRow(ByVal g As Graphics, ByVal penWidth As Single, ByVal penDashStyle As Drawing2D.DashStyle, ByVal penColor As Drawing.Color)
        LineRow(g, penWidth, penDashStyle, penColor, 0, _ClientBounds.Width, True)
    End Sub
    ''' <summary>
    ''' Same rule with a caller-chosen pen width, dash style and color; the pen is disposed after
    ''' drawing.
    ''' </summary>
    Public Sub LineRow(ByVal g As Graphics, ByVal penWidth As Single, ByVal penDashStyle As Drawing2D.DashStyle, ByVal penColor As Drawing.Color, ByVal x As Single, ByVal length As Single, ByVal CrLf As Boolean)
        If IsPage() Then
            Dim Y As Single
            Y = _ClientBounds.Top + (Row - _StartRow) * _HeightRow + 0.5F * _HeightRow
            Using pen As New Pen(penColor, penWidth)
                pen.DashStyle = penDashStyle
                g.DrawLine(pen, _ClientBounds.Left + x, Y, _ClientBounds.Left + x + length, Y)
            End Using

            _Current.X = _ClientBounds.Left + x + length
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub

    Public Sub LineRowPage(ByVal g As Graphics)
        LineRowPage(g, 0, _Printer.MarginBounds.Width, True)
    End Sub
    Public Sub LineRowPage(ByVal g As Graphics, ByVal CrLf As Boolean)
        LineRowPage(g, 0, _Printer.MarginBounds.Width, CrLf)
    End Sub
    ''' <summary>
    ''' Rule measured from the printer's left margin instead of the client left, so the default
    ''' length covers the whole margin width. Drawing is clipped to the margin box, and the Graphics
    ''' state is saved and restored so the clip does not carry into later drawing.
    ''' </summary>
    Public Sub LineRowPage(ByVal g As Graphics, ByVal x As Single, ByVal length As Single, ByVal CrLf As Boolean)
        If IsPage() Then
            Dim state As System.Drawing.Drawing2D.GraphicsState
            state = g.Save()
            g.SetClip(_Printer.MarginBounds)
            Dim Y As Single
            Y = _ClientBounds.Top + (Row - _StartRow) * _HeightRow + 0.5F * _HeightRow
            Using pen As New Pen(Color.Black, 0.25F)
                g.DrawLine(pen, _Printer.Margins.Left + x, Y, _Printer.Margins.Left + x + length, Y)
            End Using
            _Current.X = _Printer.Margins.Left + x + length
            g.Restore(state)
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub

    Public Sub LineRowPage(ByVal g As Graphics, ByVal penWidth As Single, ByVal penDashStyle As Drawing2D.DashStyle, ByVal penColor As Drawing.Color)
        LineRowPage(g, penWidth, penDashStyle, penColor, 0, _Printer.MarginBounds.Width, True)
    End Sub
    ''' <summary>
    ''' Same wide rule with a caller-chosen pen width, dash style and color.
    ''' </summary>
    Public Sub LineRowPage(ByVal g As Graphics, ByVal penWidth As Single, ByVal penDashStyle As Drawing2D.DashStyle, ByVal penColor As Drawing.Color, ByVal x As Single, ByVal length As Single, ByVal CrLf As Boolean)
        If IsPage() Then
            Dim state As System.Drawing.Drawing2D.GraphicsState
            state = g.Save()
            g.SetClip(_Printer.MarginBounds)
            Dim Y As Single
            Y = _ClientBounds.Top + (Row - _StartRow) * _HeightRow + 0.5F * _HeightRow
            Using pen As New Pen(penColor, penWidth)
                pen.DashStyle = penDashStyle
                g.DrawLine(pen, _Printer.Margins.Left + x, Y, _Printer.Margins.Left + x + length, Y)
            End Using

            _Current.X = _Printer.Margins.Left + x + length
            g.Restore(state)
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub

    ''' <summary>
    ''' Draws through _fString rather than Graphics.DrawString and takes the text end from its
    ''' TextWidth after drawing, so _Current.X follows the width reported by that object.
    ''' </summary>
    Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String, ByVal CrLf As Boolean)
        If IsPage() Then
            _fString.Draw(Text, g, _Font, Brushes.Black, _ClientBounds.Left, _ClientBounds.Top + (_Row - _StartRow) * _HeightRow)
            _Current.X = _ClientBounds.Left + _fString.TextWidth
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub
    Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String)
        OutTextRowf(g, Text, True)
    End Sub
    Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String, ByVal FontColor As Drawing.Color)
        OutTextRowf(g, Text, True, FontColor)
    End Sub
    ''' <summary>
    ''' The brush is created per call and disposed after drawing.
    ''' </summary>
    Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String, ByVal CrLf As Boolean, ByVal FontColor As Drawing.Color)
        If IsPage() Then
            Using FontBrush As New SolidBrush(FontColor)
                _fString.Draw(Text, g, _Font, FontBrush, _ClientBounds.Left, _ClientBounds.Top + (_Row - _StartRow) * _HeightRow)
            End Using
            _Current.X = _ClientBounds.Left + _fString.TextWidth
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub
    Public Sub OutTextRowf(ByVal g As Graphics, ByVal x As Single, ByVal Row As Integer, ByVal Text As String)
        OutTextRowf(g, x, Row, Text, True)
    End Sub
    ''' <summary>
    ''' As with OutTextRow, drawing depends on the field _Row; the Row argument only places the text
    ''' vertically.
    ''' </summary>
    Public Sub OutTextRowf(ByVal g As Graphics, ByVal x As Single, ByVal Row As Integer, ByVal Text As String, ByVal CrLf As Boolean)
        If IsPage() Then
            _fString.Draw(Text, g, _Font, Brushes.Black, x, _ClientBounds.Top + (Row - _StartRow) * _HeightRow)
            _Current.X = x + _fString.TextWidth
        End If
        If CrLf Then
            _Row = _Row + 1
        End If
    End Sub

    ''' <summary>
    ''' Uses "{0}" so each wrapped line is printed unchanged.
    ''' </summary>
    Public Sub OutTextMultiRowf(ByVal g As Graphics, ByVal text As String)
        OutTextMultiRowf(g, text, "{0}")
    End Sub
    ''' <summary>
    ''' Word-wraps text over as many rows as needed; each finished line goes through String.Format,
    ''' with format as the pattern and the line as its only argument, and then to OutTextRowf, which
    ''' advances one row.
    ''' </summary>
    Public Sub OutTextMultiRowf(ByVal g As Graphics, ByVal text As String, ByVal format As String)
        ' Null or empty text yields a single blank line, which is suppressed at the top of a page.
        If text Is Nothing OrElse text.Length = 0 Then
            OutTextRow()
            Return
        End If

        Dim elements As String() = text.Split(New Char() {" "c})
        Dim line As String = elements(0)
        ' Estimates characters per row from the average width of ten sample letters: a client
        ' width of 170 with the sample measuring 20 allows 85 characters.
        Dim maxNumCharsInRow As Integer = CInt(ClientBound.Width / g.MeasureString("abcdefghij", Font).Width * 10.0F)
        ' A format containing BOLD lowers the limit by 8 characters.
        If format.Contains("BOLD") Then
            maxNumCharsInRow -= 8
        End If
        Dim i As Integer = 1
        Dim K As Integer = elements.Length - 1
        While i <= K
            ' The limit is checked on the text without markup and without the joining space, so
            ' the added space is not counted.
            If GetPurText(line + elements(i)).Length < maxNumCharsInRow Then
                If line <> String.Empty Then
                    line += " "
                End If
                line += elements(i)
            Else
                If line <> String.Empty Then
                    OutTextRowf(g, String.Format(format, line))
                    line = String.Empty
                    ' Stepping i back retries the same word on the now empty line.
                    i -= 1
                Else
                    ' A word that alone reaches the limit becomes its own line and is flushed when
                    ' the next word is checked, so it is never split.
                    line = elements(i)
                End If
            End If
            i += 1
        End While
        ' The remaining line is printed at the end, so text made only of spaces still produces one
        ' row.
        OutTextRowf(g, String.Format(format, line))
    End Sub

    ''' <summary>
    ''' Draws the configured watermark only when it is visible and has text; WaterMarkText must not
    ''' be Nothing while visible, since its Length is read.
    ''' </summary>
    Public Sub OutTextWatermark(ByVal g As Graphics)
        If _WaterMarkVisible AndAlso _WaterMarkText.Length > 0 Then
            OutTextWatermark(g, Me.WaterMarkText)
        End If
    End Sub
    ''' <summary>
    ''' Converts the text to an outline path, centers its bounds in the client area and turns it to
    ''' run along the diagonal. The Graphics state is saved first and restored at the end, because
    ''' the transform set here replaces any existing one.
    ''' </summary>
    Public Sub OutTextWatermark(ByVal g As Graphics, ByVal text As String)
        '******************************************
        'Wasserzeichen
        '******************************************
        Dim state As System.Drawing.Drawing2D.GraphicsState
        state = g.Save()

        Dim x As Integer
        Dim y As Integer
        Dim path As GraphicsPath = New GraphicsPath()
        Dim font As Font = New Font("Arial", _WaterMarkFontSize)

        path.AddString(text, font.FontFamily, CType(font.Style, Integer), _WaterMarkFontSize, New PointF(0, 0), New StringFormat())
        Dim boundingRect As RectangleF = path.GetBounds()

        ' Offset that puts the path bounds in the middle of the client area; the bounds' Left and
        ' Top are subtracted because glyph outlines do not begin exactly at the path origin. CInt
        ' rounds to whole units.
        x = CInt(Me.ClientBound.Left + ((Me.ClientBound.Width - boundingRect.Width) / 2.0F) - boundingRect.Left)
        y = CInt(Me.ClientBound.Top + ((Me.ClientBound.Height - boundingRect.Height) / 2.0F) - boundingRect.Top)

        Dim translation As Drawing2D.Matrix = New Drawing2D.Matrix()
        translation.Translate(x, y)

        'Wasserzeichen mittig positionieren
        Dim trans_ContentOfCenter As New Drawing2D.Matrix
        trans_ContentOfCenter.Translate(CSng(0.5 * boundingRect.Width), CSng((0.5 * boundingRect.Height)))

        'Größe des Wasserzeichen berechnen um es rotiert dann diagonal auf das Blatt zu zeichnen.
        'tan (alpha) = gegenecke / ankathete
        'tan = (Y_Blatt / X_Blatt)
        Dim trans_Rotation As New Drawing2D.Matrix
        ' H+6 and W+20 undo the top/bottom and left/right offsets, so the angle follows the
        ' diagonal of the area between header and footer across the margin width. Example: a
        ' client of 170 by 234 gives atan(240/190) ≈ 51.6 degrees, applied as -51.6 so the text
        ' rises from lower left to upper right.
        trans_Rotation.Rotate(-CSng((Math.Atan((Me.ClientBound.Height + 6.0F) / (Me.ClientBound.Width + 20.0F)) * 180 / Math.PI)))

        'ZURÜCKVERSCHIEBEN
        Dim trans_Back As New Drawing2D.Matrix
        trans_Back.Translate(CSng(-0.5 * boundingRect.Width), CSng(-0.5 * boundingRect.Height))

        ' Multiply prepends by default, so points pass through trans_Back, then the rotation, then
        ' trans_ContentOfCenter, then the centering translation. The path therefore turns around
        ' the point half its bounds' width and height from the origin and then moves into place.
        translation.Multiply(trans_ContentOfCenter)
        translation.Multiply(trans_Rotation)
        translation.Multiply(trans_Back)

        Dim pen As Pen = New Pen(_WaterMarkColor, _WaterMarkPenWidth)
        g.Transform = translation
        ' Filled before the outline so the outline stays visible on top.
        If _WaterMarkFillColor.HasValue Then
            g.FillPath(New SolidBrush(_WaterMarkFillColor.Value), path)
        End If
        g.DrawPath(pen, path)

        g.Restore(state)
    End Sub

    ''' <summary>
    ''' Moves _Row to the first row of the next page: the rounded-up page times rows per page, plus
    ''' one. With 52 per page, rows 50 and 52 both go to 53, but row 53 already counts as page 2 and
    ''' goes to 105.
    ''' </summary>
    Public Sub NewPage()
        Dim Page As Integer
        Page = CInt(Int(_Row / _RowsPage))
        If _Row / _RowsPage - Page > 0 Then
            Page = Page + 1
        End If
        _Row = Page * _RowsPage + 1
        _Current.Y = _ClientBounds.Top
    End Sub
    ''' <summary>
    ''' Draws the frame with empty side and position texts.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics)
        Draw(g, "", "")
    End Sub
    Public Sub Draw(ByVal g As Graphics, ByVal Side As String)
        Draw(g, Side, "")
    End Sub
    ''' <summary>
    ''' Draws the header and footer frame when Visible is True. It sets the Graphics to millimeters
    ''' at scale 1, so all sizes here and in the layout are read as millimeters. LogoBitmap must be
    ''' set, since its size and resolution are read unconditionally.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal Side As String, ByVal Position As String)
        If _Visible = True Then
            Dim Pen As New Pen(Color.Black, 0.2F)
            Dim FontH As New Font("Arial", 8)
            g.PageUnit = GraphicsUnit.Millimeter
            g.PageScale = 1

            '*************************************
            ' PAGE INFORMATION
            '*************************************
            Dim state As System.Drawing.Drawing2D.GraphicsState
            state = g.Save()

            If _Printer.PrintDocument.DefaultPageSettings.Landscape Then
            End If


            Dim R As Rectangle
            R = _Printer.MarginBounds
            Dim Width As Single
            Dim Height As Single
            ' Pixel size divided by dots per inch, times 25.4, gives the logo size in millimeters.
            Width = _LogoBitmap.Width / _LogoBitmap.HorizontalResolution * 25.4F
            Height = _LogoBitmap.Height / _LogoBitmap.VerticalResolution * 25.4F
            Dim A As Single
            ' One factor for both axes keeps the aspect ratio while leaving 1 mm on each side of
            ' the cell. Example: 600 by 300 px at 300 dpi is 50.8 by 25.4 mm; with a 40 mm logo
            ' cell and a 25 mm header, A = min(38/50.8, 23/25.4) ≈ 0.748, giving about 38 by 19 mm
            ' centered in the cell.
            A = Math.Min((_Logo_Width - 2) / Width, (_Header_Height - 2) / Height)
            Width = Width * A
            Height = Height * A
            Dim Dest As Rectangle
            Dest = New Rectangle(CInt(R.Left + (_Logo_Width - Width) / 2.0F), CInt(R.Top + (_Header_Height - Height) / 2.0F), CInt(Width), CInt(Height))

            Dim Atts As Imaging.ImageAttributes = New Imaging.ImageAttributes()
            Atts.SetColorMatrix(_ColorMatrix)
            g.DrawImage(_LogoBitmap, Dest, 0, 0, _LogoBitmap.Width, _LogoBitmap.Height, GraphicsUnit.Pixel, Atts)
            g.DrawRectangle(Pen, _Printer.MarginBounds)
            ' The file name is placed at the bottom edge of the margin box, so it prints just
            ' below the frame.
            g.DrawString(_FileName, FontH, Brushes.Black, R.Left, R.Top + R.Height)
            ' The middle header cell takes whatever width the logo cell and the position column
            ' leave.
            _BV_Width = R.Width - _Logo_Width - _Pos_Width

            Dim P1 As PointF
            Dim P2 As PointF

            ' Header grid: a line across under the header, then verticals after the logo cell and
            ' after the middle cell.
            P1 = New PointF(R.Left, R.Top + _Header_Height)
            P2 = New PointF(P1.X + R.Width, P1.Y)
            g.DrawLine(Pen, P1, P2)

            P1.X = P1.X + _Logo_Width
            P1.Y = R.Top
            P2.X = P1.X
            g.DrawLine(Pen, P1, P2)

            P1.X = P1.X + _BV_Width
            P2.X = P1.X
            g.DrawLine(Pen, P1, P2)

            ' The right column is split by a horizontal line at half the header height. P2.Y stays
            ' on that line, so the following vertical at half the column width runs only from the
            ' top to the middle, separating the number cell from the side cell above the position
            ' cell.
            P1.Y = P1.Y + _Header_Height / 2.0F
            P2.X = P2.X + _Pos_Width
            P2.Y = P1.Y
            g.DrawLine(Pen, P1, P2)
            P1.X = P1.X + _Pos_Width / 2.0F
            P1.Y = R.Top
            P2.X = P1.X
            g.DrawLine(Pen, P1, P2)

            ' Footer grid: a line across at the footer top and a vertical that cuts off the date
            ' cell on the right.
            P1.X = R.Left
            P1.Y = R.Top + R.Height - _Footer_Height
            P2.X = P1.X + R.Width
            P2.Y = P1.Y
            g.DrawLine(Pen, P1, P2)
            P1.X = P1.X + (R.Width - _Date_Width)
            P2.X = P1.X
            P2.Y = P1.Y + _Footer_Height
            g.DrawLine(Pen, P1, P2)

            Dim Height_Heading As Single
            ' Height of one heading line, used as the line step in every cell.
            Height_Heading = g.MeasureString("ABC", FontH).Height

            Dim RA As RectangleF

            ' Each text cell is the grid cell inset by 1 mm and set as the clip, so long texts are
            ' cut at the cell border instead of running into neighboring cells.
            RA.X = R.Left + _Logo_Width + 1.0F
            RA.Y = R.Top + 1
            RA.Width = _BV_Width - 2
            RA.Height = _Header_Height - 2
            g.SetClip(RA)

            '######################################
            'Ausgabe des Projektnamens
            '######################################
            g.DrawString(Project_Heading, FontH, Brushes.Black, RA.X, RA.Y)
            ' The first three indexed values of the project fill lines two to four; AddInfo is
            ' printed on line five even without a project.
            If Not (_Project Is Nothing) Then
                g.DrawString(_Project(0), FontH, Brushes.Black, RA.X, RA.Y + Height_Heading)
                g.DrawString(_Project(1), FontH, Brushes.Black, RA.X, RA.Y + 2 * Height_Heading)
                g.DrawString(_Project(2), FontH, Brushes.Black, RA.X, RA.Y + 3 * Height_Heading)
            End If
            g.DrawString(_addInfo, FontH, Brushes.Black, RA.X, RA.Y + 4 * Height_Heading)

            ' Moves to the left half of the upper right cell for the heading and project number.
            RA.X = RA.X + _BV_Width
            RA.Width = _Pos_Width / 2.0F - 2
            RA.Height = _Header_Height / 2.0F - 2

            '##################################################
            'Ausgabe und Klippung der Projektnummer die in einen schmalen Kasten 'reingequetscht werden muss
            '##################################################
            g.SetClip(RA)
            g.DrawString(ProNr_Heading, FontH, Brushes.Black, RA.X, RA.Y)
            If Not (_Project Is Nothing) Then
                g.DrawString(_Project.PrNr, FontH, Brushes.Black, RA.X, RA.Y + Height_Heading)
            End If
            ' Shifts to the right half of the upper cell for the side text.
            RA.X = RA.X + _Pos_Width / 2.0F
            g.SetClip(RA)

            '##################################################
            'Ausgabe und Klippung für Seite
            g.DrawString(Side_Heading, FontH, Brushes.Black, RA.X, RA.Y)
            g.DrawString(Side, FontH, Brushes.Black, RA.X, RA.Y + Height_Heading)

            ' Back to the column start and down half the header height for the position cell,
            ' which spans the full column width.
            RA.X = RA.X - _Pos_Width / 2.0F
            RA.Y = RA.Y + _Header_Height / 2.0F
            RA.Width = _Pos_Width - 2
            g.SetClip(RA)

            '#######################################################
            'Ausgabe und Klippung Pos
            g.DrawString(Pos_Heading, FontH, Brushes.Black, RA.X, RA.Y)
            g.DrawString(Position, FontH, Brushes.Black, RA.X, RA.Y + Height_Heading)

            ' Footer left cell with the first two address lines of the project.
            RA.X = R.Left + 1
            RA.Y = R.Top + R.Height - _Footer_Height + 1
            RA.Width = R.Width - _Date_Width - 2
            RA.Height = _Footer_Height - 2
            g.SetClip(RA)
            If Not (_Project Is Nothing) Then
                g.DrawString(_Project.Adr(0), FontH, Brushes.Black, RA.X, RA.Y)
                g.DrawString(_Project.Adr(1), FontH, Brushes.Black, RA.X, RA.Y + Height_Heading)
            End If
            ' Footer date cell with today's date in the current culture's short format.
            RA.X = RA.X + (R.Width - _Date_Width)
            RA.Width = _Date_Width - 2
            g.SetClip(RA)
            g.DrawString(Date_Heading, FontH, Brushes.Black, RA.X, RA.Y)
            g.DrawString(System.DateTime.Now.ToShortDateString, FontH, Brushes.Black, RA.X, RA.Y + Height_Heading)
            g.Restore(state)


            state = g.Save()
            g.TranslateTransform(CSng(R.Left) - g.MeasureString("ABC", FontH).Height, CSng(R.Top + R.Height) - _Footer_Height)
            g.RotateTransform(-90.0F)
            g.DrawString(_TextDALNONO_LANLADEX & _Copyright, FontH, Brushes.Black, 0, 0)
            g.Restore(state)
            Atts.Dispose()
            FontH.Dispose()
            Pen.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Starts with resource headings and creates the helper objects used by text output and tab
    ''' parsing.
    ''' </summary>
    Public Sub New()

        _useResources = True
        _fString = New FString
        _neutralCultur = New CultureInfo("", False) 'Kultur für total neutrales Format (ohne Tausendertrennzeichen)
    End Sub

    Public Sub SetRowAtCurrentY(ByVal Y As Double)
        ' Keeps the page base from _Row and adds the row that contains Y; a Y above the client top
        ' counts as the first row. Example: 4 mm rows, _Row 30 with 24 per page, Y = Top + 10
        ' gives 24 + 2 + 1 = 27, and _Row 24 keeps the base 0 of its page.
        _Row = (CInt(Int((_Row - 1) / _RowsPage)) * _RowsPage) + CInt(Int(Math.Max(0, Y - _ClientBounds.Top) / _HeightRow)) + 1
    End Sub

    ''' <summary>
    ''' Strips inline markup of the form &lt;/NAME/text/&gt; and keeps the inner text:
    ''' "&lt;/B/Hello/&gt;" becomes "Hello", while a match containing TAB, such as
    ''' "&lt;/TAB/30/&gt;", is removed entirely. Inner text containing a slash does not match and
    ''' stays as it is.
    ''' </summary>
    Private Function GetPurText(ByVal text As String) As String
        Dim matchs As MatchCollection = Regex.Matches(text, "</ *\w* */( *[^/]* *)/>")
        For Each m As Match In matchs

            Dim tag As String = m.Value
            Dim txt As String = m.Groups(1).Value
            ' The test is on the whole match, so inner text containing TAB is dropped as well.
            If tag.Contains("TAB") Then
                txt = ""
            End If
            text = text.Replace(tag, txt)
        Next
        Return text
    End Function

#Region "MeasureString"
    'Neue MeasureString-Funktionen für TAB-Berechnung
    Public Function MeasureString(ByVal g As Graphics, ByVal text As String) As SizeF
        Return MeasureString(g, text, _Font)
    End Function

    ''' <summary>
    ''' Measures the text as shown, with markup removed.
    ''' </summary>
    Public Function MeasureString(ByVal g As Graphics, ByVal text As String, ByVal font As Font) As SizeF
        Return g.MeasureString(GetPurText(text), font, _ptf, _strfmt)
    End Function

    'Textlängenmessung mit TABS
    Public Function MeasureString(ByVal g As Graphics, ByVal text As String, ByVal measureWithTAB As Boolean) As SizeF
        Return MeasureString(g, text, measureWithTAB, _Font)
    End Function

    ''' <summary>
    ''' With measureWithTAB, the width becomes the largest tab position plus the width of the
    ''' segment after that tab; text before the first tab is not counted. Example:
    ''' "Name&lt;/TAB/40/&gt;Value" with "Value" measuring 12 gives width 52. Without tab markers,
    ''' or with measureWithTAB False, the markup-free size is returned, and the height always comes
    ''' from that measurement.
    ''' </summary>
    Public Function MeasureString(ByVal g As Graphics, ByVal text As String, ByVal measureWithTAB As Boolean, ByVal font As Font) As SizeF
        Dim sz As SizeF = MeasureString(g, text, font)
        Dim maxWidth As Double = 0

        ' Prüfen ob TAB-Unterstützung gewünscht ist
        If measureWithTAB Then
            Dim mc As MatchCollection = System.Text.RegularExpressions.Regex.Matches(text, "</TAB/([0-9.]*)/>")
            ' Tab markers are replaced by this separator before splitting, so the text itself must
            ' not contain this character, or the segments shift against the matches.
            Dim tabChar As Char = ChrW(&HFF)

            For Each m As Match In mc
                text = text.Replace(m.Value, tabChar)
            Next m

            Dim elements As String() = text.Split(New Char() {tabChar})
            Dim cnt As Integer = 0

            ' The nth match pairs with segment n, the one after it, and segments are measured as
            ' they stand, including any other markup. Positions parse with the invariant culture,
            ' so 12.5 means twelve and a half, and an empty position throws a FormatException.
            For Each m As Match In mc
                Dim match As String = m.Groups(1).Value
                Dim pos As Double = Convert.ToDouble(match, _neutralCultur)
                cnt += 1
                maxWidth = Math.Max(maxWidth, pos + g.MeasureString(elements(cnt), font, _ptf, _strfmt).Width)
            Next m
            If cnt > 0 Then
                sz.Width = CSng(maxWidth)
            End If
        End If
        Return sz
    End Function

#End Region
End Class
