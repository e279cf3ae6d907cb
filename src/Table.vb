' Lays out and paints a grid table with GDI+ on a caller's Graphics. Init sets the position,
' overall size and row and column counts, and splits the size evenly into per-row heights and
' per-column widths, which the indexed properties can then adjust. Draw paints an optional band of
' merged header captions above the grid, then every cell outline, shading the leading fixed rows
' and columns. TextMatrix and fTextMatrix put text into one cell and SelectRow outlines one row;
' each finds its position by summing the stored sizes from Left and Top. Init must run before
' these, and any caption added through AddHeadColCombine moves later positions down by the band
' height.
Imports System.Drawing

Public Class Table
#Region "Enums"
    Public Enum eAlignText
        LeftToRight
        TopToBottom
        BottomToTop
    End Enum
#End Region
#Region "Members"
    Private _Font As Font = New Font("Arial", 10.0F)
    Private _Left As Single
    Private _Top As Single
    Private _Rows As Integer = 2
    Private _Cols As Integer = 2
    Private _FixedRows As Integer = 1
    Private _FixedCols As Integer = 1
    Private _LineWidth As Single = 1.0F
    ''' <summary>
    ''' Per-row heights and per-column widths stored as boxed Single values and filled by Init. The
    ''' indexed properties check an index against each list's Capacity, not its Count.
    ''' </summary>
    Private _RowHeight As New ArrayList
    Private _ColWidth As New ArrayList
    Private _HeadColCombineHeight As Single = 5.0F
    ''' <summary>
    ''' Totals that the RowHeight and ColWidth setters keep in step with the lists. SelectRow uses
    ''' _Width as the width of its highlight.
    ''' </summary>
    Private _Height, _Width As Single
    Private _ColorFixed As Color = Color.LightGray
    Private _ColorHeadColCombine As Color = Color.White
    Private _AlignText As eAlignText = eAlignText.LeftToRight
    Private _StringFormat As StringFormat = New StringFormat()
    Private _HeadColCombineList As New ArrayList
    Private _OptimizedForFax As Boolean = False
    ''' <summary>
    ''' Set once Draw has taken the header band's height out of row 0, so later Draw calls don't
    ''' shrink that row again. Init clears it.
    ''' </summary>
    Private _RowHeightBandTaken As Boolean = False
    Private _ColorBlackWhite As Boolean = False
#End Region

#Region "Properties"
    Public Property ColorBlackWhite() As Boolean
        Get
            Return _ColorBlackWhite
        End Get
        Set(ByVal Value As Boolean)
            _ColorBlackWhite = Value
        End Set
    End Property
    Public Property OptimizedForFax() As Boolean
        Get
            Return _OptimizedForFax
        End Get
        Set(ByVal Value As Boolean)
            _OptimizedForFax = Value
        End Set
    End Property

    Public Property Left() As Single
        Get
            Return _Left
        End Get
        Set(ByVal Value As Single)
            _Left = Value
        End Set
    End Property

	Public Property Top() As Single
		Get
			Return _Top
		End Get
		Set(ByVal Value As Single)
			_Top = Value
		End Set
	End Property

	Public Property Rows() As Integer
		Get
			Return _Rows
		End Get
		Set(ByVal Value As Integer)
			_RowHeight.Clear()
			' The row count never drops below 1. The height list is emptied here, and Init refills
			' it with one entry per row.
			_Rows = Math.Max(Value, 1)
			_RowHeight.Capacity = Value
		End Set
	End Property

	Public Property Cols() As Integer
		Get
			Return _Cols
		End Get
		Set(ByVal Value As Integer)
			' The column count never drops below 1. Unlike Rows, the existing widths stay in the
			' list.
			_Cols = Math.Max(Value, 1)
            _ColWidth.Capacity = Value
        End Set
	End Property

    Public Property FixedRows() As Integer
        Get
            Return _FixedRows
        End Get
        Set(ByVal Value As Integer)
            _FixedRows = Math.Max(Value, 0)
        End Set
    End Property

    Public Property FixedCols() As Integer
        Get
            Return _FixedCols
        End Get
        Set(ByVal Value As Integer)
            _FixedCols = Math.Max(Value, 0)
        End Set
    End Property

    Public Property Height() As Single
        Get
            Return _Height
        End Get
        Set(ByVal Value As Single)
            _Height = Value
        End Set
    End Property

    Public Property Width() As Single
        Get
            Return _Width
        End Get
        Set(ByVal Value As Single)
            _Width = Value
        End Set
    End Property

    Public Property ColorFixed() As Color
        Get
            Return _ColorFixed
        End Get
        Set(ByVal Value As Color)
            _ColorFixed = Value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal Value As Font)
            _Font = Value
        End Set
	End Property

	''' <summary>
	''' Default indexed property. Reads give 0 for an index at or past the list capacity.
	''' </summary>
	Default Public Property RowHeight(ByVal Index As Integer) As Single
		Get
			If (Index < _RowHeight.Capacity) Then
                Return CType(_RowHeight(Index), Single)
			Else
				Return 0.0F
			End If

        End Get
		Set(ByVal Value As Single)
			If (Index < _RowHeight.Capacity) Then
                _RowHeight(Index) = Value
                'Zum schnelleren Abfragen
                _Height = 0F
                ' Summing all entries keeps Height equal to the grid total; heights of 10, 20 and
                ' 30 give 60.
                For i As Integer = 0 To _RowHeight.Count - 1
                    _Height += CType(_RowHeight(i), Single)
                Next
            End If
		End Set
    End Property

    Public Property ColWidth(ByVal Index As Integer) As Single
        Get
            If (Index < _ColWidth.Capacity) Then
                Return CType(_ColWidth(Index), Single)
            Else
                Return 0.0F
            End If

        End Get
        Set(ByVal Value As Single)
            If (Index < _ColWidth.Capacity) Then
                _ColWidth(Index) = Value
                'Zum schnelleren Abfragen
                _Width = 0.0F
                ' The same recomputation for Width; widths of 25, 25 and 50 give 100.
                For i As Integer = 0 To _ColWidth.Count - 1
                    _Width += CType(_ColWidth(i), Single)
                Next
            End If
        End Set
    End Property

    Public Property AlignText() As eAlignText
		Get
			Return _AlignText
		End Get
		Set(ByVal Value As eAlignText)
			_AlignText = Value
		End Set
	End Property

	Public Property StrFormat() As StringFormat
		Get
			Return _StringFormat
		End Get
		Set(ByVal Value As StringFormat)
			_StringFormat = Value
		End Set
	End Property

	Public Property LineWidth() As Single
		Get
			Return _LineWidth
		End Get
		Set(ByVal Value As Single)
			_LineWidth = Value
		End Set
	End Property

	Public Property HeadColCombineHeight() As Single
		Get
			Return _HeadColCombineHeight
		End Get
		Set(ByVal Value As Single)
			_HeadColCombineHeight = Value
		End Set
	End Property

	Public Property ColorHeadColCombine() As Color
		Get
			Return _ColorHeadColCombine
		End Get
		Set(ByVal Value As Color)
			_ColorHeadColCombine = Value
		End Set
	End Property
#End Region

#Region "Methods"
	''' <summary>
	''' Resets all layout state, including the header captions, and splits the given size evenly.
	''' Width 100 with Cols 4 gives four widths of 25, and Height 60 with Rows 3 gives three heights
	''' of 20. The counts go through the properties first, so they are clamped to at least 1 before
	''' dividing.
	''' </summary>
	Public Sub Init(ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single, _
		ByVal Cols As Integer, ByVal Rows As Integer)
		_RowHeight.Clear()
		_ColWidth.Clear()
        _HeadColCombineList.Clear()
        _RowHeightBandTaken = False

		_Left = Left
		_Top = Top
		_Width = Width
        _Height = Height

        Me.Rows = Rows
        Me.Cols = Cols

		_RowHeight.Add(_Height / _Rows)
		_ColWidth.Add(_Width / _Cols)

		For i As Integer = 1 To _Rows - 1
			_RowHeight.Add(_RowHeight(0))
		Next
		For i As Integer = 1 To _Cols - 1
			_ColWidth.Add(_ColWidth(0))
		Next

		'Eine Tabelle wird immer Zentriert gezeichnet
        _StringFormat.Alignment = StringAlignment.Center
		_StringFormat.LineAlignment = StringAlignment.Center

	End Sub
    ''' <summary>
    ''' Maps a color to gray using luminance weights 0.3, 0.59 and 0.11. CType rounds halves to
    ''' even, so pure red (255,0,0) gives 76.5 and becomes gray 76, while LightGray stays 211.
    ''' </summary>
    Private Function ConvertColorToBlackWhite(ByVal CurrentColor As Color) As Color
        Dim c As Integer = CType(CurrentColor.R * 0.3 + CurrentColor.G * 0.59 + CurrentColor.B * 0.11, Integer)
        Return Color.FromArgb(255, c, c, c)
    End Function
    ''' <summary>
    ''' Paints the optional header band first, then every cell row by row. Fax mode takes precedence
    ''' over black-and-white mode and turns both fill colors white, leaving only the black outlines.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics)
        Dim CurXPos As Single = _Left
        Dim CurYPos As Single = _Top
        Dim FixedRectColor As Color = _ColorFixed
        Dim ColCombineRectColor As Color = _ColorHeadColCombine
        Dim RectPen As New Pen(Color.Black, _LineWidth)

        'Falls das Dokument per Fax verschickt werden soll, werden nicht benötigte Färbungen entfernt.
        If (_OptimizedForFax) Then
            FixedRectColor = Color.White
            ColCombineRectColor = Color.White
        ElseIf (_ColorBlackWhite) Then
            FixedRectColor = ConvertColorToBlackWhite(_ColorFixed)
            ColCombineRectColor = ConvertColorToBlackWhite(_ColorHeadColCombine)
        End If

        'Oberstes Element der Tabelle übergross erstellen
        If (_HeadColCombineList.Count > 0) Then
            ' The band takes its height from row 0 once after Init, and the reduced height is
            ' written back into the list. TextMatrix and SelectRow add the band height and then
            ' use this shorter row 0, so their positions match the grid only after Draw has run.
            ' Height is not recomputed here.
            If Not _RowHeightBandTaken Then _RowHeight(0) = CType(_RowHeight(0), Single) - _HeadColCombineHeight
            _RowHeightBandTaken = True
            Dim currentCol As Integer
            Dim HeadColCombineWidth As Single
            For i As Integer = 0 To _HeadColCombineList.Count - 1
                Dim hcc As TableHeaderColCombine = CType(_HeadColCombineList(i), TableHeaderColCombine)

                ' Each band restarts at Left and moves right past the widths of all columns before
                ' StartCol.
                CurXPos = _Left
                'X-Position auf den Start des HCC setzen. So ist das HCC zentriert
                For currentCol = 0 To (hcc.StartCol - 1)
                    CurXPos += CType(_ColWidth(currentCol), Single)
                Next

                'Bildet die Breite des Hintergrund-Rechtecks
                HeadColCombineWidth = 0
                ' A band spans StartCol through EndCol inclusive. With widths of 25, StartCol 1
                ' and EndCol 2, the band starts at Left plus 25 and is 50 wide.
                For currentCol = hcc.StartCol To hcc.EndCol
                    HeadColCombineWidth += CType(_ColWidth(currentCol), Single)
                Next

                ' The caption uses a bold copy of the table font, and its layout box is LineWidth
                ' taller than the band rectangle.
                Using ColCombineBrush As New SolidBrush(ColCombineRectColor), BoldFont As New Font(_Font.Name, _Font.Size, FontStyle.Bold)
                    g.FillRectangle(ColCombineBrush, CurXPos, CurYPos, HeadColCombineWidth, _HeadColCombineHeight)
                    g.DrawRectangle(RectPen, CurXPos, CurYPos, HeadColCombineWidth, _HeadColCombineHeight)
                    g.DrawString(hcc.Text, BoldFont, _
                        Brushes.Black, New RectangleF(CurXPos, CurYPos, HeadColCombineWidth, _HeadColCombineHeight + _LineWidth), _StringFormat)
                End Using

            Next

            ' All bands share the same top, so the grid starts exactly one band height lower.
            CurYPos += _HeadColCombineHeight
        End If

        For currentRow As Integer = 0 To _Rows - 1
            ' Y advances by the previous row's height and X restarts at Left for each row, so a
            ' cell's origin is the sum of the sizes before it.
            If (currentRow > 0) Then CurYPos += CType(_RowHeight(currentRow - 1), Single)

            For currentCol As Integer = 0 To _Cols - 1
                If (currentCol = 0) Then
                    CurXPos = _Left
                Else
                    CurXPos += CType(_ColWidth(currentCol - 1), Single)
                End If

                ' A cell is shaded when it lies in the first FixedCols columns or the first
                ' FixedRows rows. With both set to 1, the whole top row and the left column are
                ' shaded.
                If (currentCol < _FixedCols Or currentRow < _FixedRows) Then
                    Using FixedBrush As New SolidBrush(FixedRectColor)
                        g.FillRectangle(FixedBrush, CurXPos, CurYPos, _
                            CType(_ColWidth(currentCol), Single), CType(_RowHeight(currentRow), Single))
                    End Using
                End If
                ' The outline is drawn after the fill, so the shading never covers the border.
                g.DrawRectangle(RectPen, CurXPos, CurYPos, CType(_ColWidth(currentCol), Single), CType(_RowHeight(currentRow), Single))
            Next
        Next
        RectPen.Dispose()
    End Sub

#End Region

    Public Sub TextMatrix(ByRef g As Graphics, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String)
        TextMatrix(g, Row, Col, Text, FontStyle.Regular)
    End Sub
    ''' <summary>
    ''' Finds the cell the same way Draw does, then draws the text with StrFormat, rotated for the
    ''' vertical modes. The transform on g is saved and restored, so the caller's Graphics is left
    ''' as it was.
    ''' </summary>
    Public Sub TextMatrix(ByRef g As Graphics, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String, ByVal FontStyle As FontStyle)
        Dim fnt As Font = New Font(_Font.Name, _Font.Size, FontStyle)
        Dim CurXPos As Single = _Left
        Dim CurYPos As Single = _Top
        Dim g_State As System.Drawing.Drawing2D.GraphicsState
        g_State = g.Save()

        If (_HeadColCombineList.Count > 0) Then
            CurYPos += _HeadColCombineHeight
        End If

        For i As Integer = 1 To Col
            CurXPos += CType(_ColWidth(i - 1), Single)
        Next

        For i As Integer = 1 To Row
            CurYPos += CType(_RowHeight(i - 1), Single)
        Next

        'Die Vorgabe im RAP ist "\n" d.h. Funktioniert, wenn Literale Strings verwendet werden. Bei als Variablen
        'übergebenen Strings funktioniert das nicht und Freeport produziert eine Exception (An exception occured...).
        'Die einfachste Lösung ist deshalb die Übergebenen Pfad-Strings VOR dem Aufruf zu konvertieren. Desshalb
        'werden hier alle Strings nur auf Zeilenumbruch ("\n", also einen numerischen String und nicht durch CHR(13)
        'codiert) geprüft, und gegebenfals einen echten Zeilenumbruch (VB/.NET: vbNewLine) ersetzt.
        Text = Text.Replace("\n", vbNewLine)
        g.TranslateTransform(CurXPos, CurYPos)

        Select Case _AlignText
            Case eAlignText.BottomToTop
                g.RotateTransform(-90)
                ' After a -90 degree rotation, local X points up and local Y points right.
                ' Shifting by minus the row height makes the box, which is row height long and
                ' column width wide, cover the cell, with the text reading upward.
                g.TranslateTransform(-CType(_RowHeight(Row), Single), 0)

                g.DrawString(Text, fnt, Brushes.Black, New RectangleF(0, 0, CType(_RowHeight(Row), Single), _
                    CType(_ColWidth(Col), Single)), _StringFormat)

            Case eAlignText.TopToBottom
                g.RotateTransform(90)
                ' A 90 degree rotation turns local X down and local Y left. Shifting Y by minus
                ' the column width puts the same box back over the cell, with the text reading
                ' downward.
                g.TranslateTransform(0, -CType(_ColWidth(Col), Single))

                g.DrawString(Text, fnt, Brushes.Black, New RectangleF(0, 0, CType(_RowHeight(Row), Single), _
                    CType(_ColWidth(Col), Single)), _StringFormat)

            Case eAlignText.LeftToRight
                g.DrawString(Text, fnt, Brushes.Black, New RectangleF(0, 0, CType(_ColWidth(Col), Single), _
                    CType(_RowHeight(Row), Single)), _StringFormat)

        End Select

        g.Restore(g_State)
        fnt.Dispose()
    End Sub
    ''' <summary>
    ''' Draws text through FString, one call per line, splitting at a literal backslash-n sequence
    ''' or at any '|' character. Sizes are measured with the table font, while the lines are drawn
    ''' in the requested style.
    ''' </summary>
    Public Sub fTextMatrix(ByRef g As Graphics, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String, Optional ByVal FontStyle As FontStyle = FontStyle.Regular)
        Dim newFont As Font = New Font(_Font.Name, _Font.Size, FontStyle)
        Dim CurXPos As Single = _Left
        Dim CurYPos As Single = _Top
        Dim textSizeF As SizeF = g.MeasureString(Text, _Font)

        If (_HeadColCombineList.Count > 0) Then
            CurYPos += _HeadColCombineHeight
        End If

        For i As Integer = 1 To Col
            CurXPos += CType(_ColWidth(i - 1), Single)
        Next

        For i As Integer = 1 To Row
            CurYPos += CType(_RowHeight(i - 1), Single)
        Next

        Text = Text.Replace("\n", "|")

        Dim parts() As String = Text.Split(New [Char]() {"|"c})

        ' The start offset from the cell's vertical middle grows with the line count. Row height
        ' 30, two lines and a measured height of 12 give 15 - 2*12/1.5 = -1, so the first line is
        ' placed at -1 + 12 = 11 below the cell top.
        CurYPos += CSng(CType(_RowHeight(Row), Single) / 2 - (parts.GetUpperBound(0) + 1) * textSizeF.Height / 1.5)

        Dim myFString As New FString

        ' StrFormat's horizontal alignment maps to left, center or right for FString, and the X
        ' passed is always the cell's horizontal middle.
        Select Case _StringFormat.Alignment
            Case StringAlignment.Near
                myFString.HorizontalAlignment = HorizontalAlignment.Left
            Case StringAlignment.Center
                myFString.HorizontalAlignment = HorizontalAlignment.Center
            Case StringAlignment.Far
                myFString.HorizontalAlignment = HorizontalAlignment.Right
        End Select

        myFString.VerticalAlignment = StringAlignment.Far

        For i As Integer = 0 To parts.GetUpperBound(0)
            textSizeF = g.MeasureString(parts(i), _Font)
            myFString.Draw(parts(i), g, newFont, Brushes.Black, CurXPos + CType(_ColWidth(Col), Single) / 2, CurYPos + (i + 1) * textSizeF.Height)
        Next

        newFont.Dispose()
    End Sub
    ''' <summary>
    ''' Outlines one row with a pen twice the line width, inset by two line widths on each side.
    ''' With LineWidth 1 and Width 100, the box starts at Left+2, is 96 wide, and is four less than
    ''' the row height tall.
    ''' </summary>
    Public Sub SelectRow(ByRef g As Graphics, ByVal Row As Integer)
        Dim CurYPos As Single = _Top
        If (_HeadColCombineList.Count > 0) Then CurYPos += _HeadColCombineHeight
        'x-te Zeile identifizieren
        For i As Integer = 1 To Row
            CurYPos += CType(_RowHeight(i - 1), Single)
        Next

        ' In black-and-white mode, red becomes gray 76 through ConvertColorToBlackWhite.
        Dim RectColor As Color = Color.Red
        'Falls die Ausgabe schwarzweiss sein soll, wird die Anzahl der benötigten Färbungen auf ein Minimum beschränkt.
        If (_ColorBlackWhite) Then RectColor = ConvertColorToBlackWhite(RectColor)
        Dim RectPen As New Pen(RectColor, 2 * _LineWidth)

        g.DrawRectangle(RectPen, _Left + 2 * _LineWidth, CurYPos + 2 * _LineWidth, _Width - 4 * _LineWidth, _
            CType(_RowHeight(Row), Single) - 4 * _LineWidth)
        RectPen.Dispose()
    End Sub
    ''' <summary>
    ''' Appends a caption spanning columns startCol to endCol inclusive. Any entry makes Draw,
    ''' TextMatrix, fTextMatrix and SelectRow move the grid down by HeadColCombineHeight.
    ''' </summary>
    Public Sub AddHeadColCombine(ByVal startCol As Integer, ByVal endCol As Integer, ByVal text As String)
        _HeadColCombineList.Add(New TableHeaderColCombine(startCol, endCol, text))
    End Sub

End Class

''' <summary>
''' A value type stored boxed in the header list; Draw reads each entry back as a copy.
''' </summary>
Public Structure TableHeaderColCombine
    Private _StartCol As Integer
    Private _EndCol As Integer
    Private _Text As String

    Public Property StartCol() As Integer
        Get
            Return _StartCol
        End Get
        Set(ByVal value As Integer)
            _StartCol = value
        End Set
    End Property
    Public Property EndCol() As Integer
        Get
            Return _EndCol
        End Get
        Set(ByVal value As Integer)
            _EndCol = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

    Public Sub New(ByVal startCol As Integer, ByVal endCol As Integer, ByVal text As String)
        Me._StartCol = startCol
        Me._EndCol = endCol
        Me._Text = text
    End Sub
End Structure
