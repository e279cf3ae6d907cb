''' <summary>
''' Draws one line of text with the inline tags that RTFText.fOutText writes, </NAME/content/>:
''' BOLD, UNL, ITA and STO add their style to the font, any other name draws its content plain,
''' and </TAB/pos/> moves the pen to X + pos.
''' </summary>
Public Class FString
    Private _HorizontalAlignment As HorizontalAlignment = HorizontalAlignment.Left
    Private _VerticalAlignment As StringAlignment = StringAlignment.Near
    Private _TextWidth As Single
    ''' <summary>
    ''' Measures and draws without the padding of a plain StringFormat, so the pieces join up.
    ''' </summary>
    Private _strfmt As StringFormat

    Public Property HorizontalAlignment() As HorizontalAlignment
        Get
            Return _HorizontalAlignment
        End Get
        Set(ByVal Value As HorizontalAlignment)
            _HorizontalAlignment = Value
        End Set
    End Property

    Public Property VerticalAlignment() As StringAlignment
        Get
            Return _VerticalAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _VerticalAlignment = Value
        End Set
    End Property

    ''' <summary>
    ''' Width of the line from the last Draw, in the units of its Graphics, tags not counted.
    ''' </summary>
    Public ReadOnly Property TextWidth() As Single
        Get
            Return _TextWidth
        End Get
    End Property

    Public Sub New()
        _strfmt = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
        _strfmt.FormatFlags = _strfmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
    End Sub

    ''' <summary>
    ''' Draws the line at X, Y; the alignments say which point of the line that is.
    ''' </summary>
    Public Sub Draw(ByVal Text As String, ByVal g As Graphics, ByVal Font As Font, ByVal Brush As Brush, ByVal X As Single, ByVal Y As Single)
        ' The first pass only measures, so the line can be placed before it is drawn.
        _TextWidth = OutText(Text, g, Font, Nothing, 0, 0)

        Select Case _HorizontalAlignment
            Case HorizontalAlignment.Center
                X -= _TextWidth / 2
            Case HorizontalAlignment.Right
                X -= _TextWidth
        End Select
        Select Case _VerticalAlignment
            Case StringAlignment.Center
                Y -= Font.GetHeight(g) / 2
            Case StringAlignment.Far
                Y -= Font.GetHeight(g)
        End Select

        OutText(Text, g, Font, Brush, X, Y)
    End Sub

    ''' <summary>
    ''' Walks the pieces of the line and draws them when Brush is set.
    ''' </summary>
    ''' <returns>The width the line reaches from X.</returns>
    Private Function OutText(ByVal Text As String, ByVal g As Graphics, ByVal Font As Font, ByVal Brush As Brush, ByVal X As Single, ByVal Y As Single) As Single
        Dim idx As Integer
        Dim idxS As Integer
        Dim idxE As Integer
        Dim Textstile As String
        Dim TextValue As String
        Dim Style As FontStyle
        Dim Pen As Single = 0
        Dim Width As Single = 0

        Do
            idxS = Text.IndexOf("</")
            If idxS = -1 Then Exit Do

            Pen += OutPiece(Text.Substring(0, idxS), g, Font, FontStyle.Regular, Brush, X + Pen, Y)
            Text = Text.Substring(idxS + 2)

            ' Name and content are split as in RTFText.fOutText.
            idx = Text.IndexOf("/"c)
            idxE = Text.Substring(idx).IndexOf("/>") + idx
            Textstile = Text.Substring(0, idx).ToUpper
            TextValue = Text.Substring(idx + 1, idxE - idx - 1)
            Text = Text.Substring(idxE + 2)

            If Textstile = "TAB" Then
                ' The pen can move back, so the width reached so far is kept. '.' is the decimal
                ' point, as PageFrame.MeasureString reads it.
                Width = Math.Max(Width, Pen)
                Pen = CSng(Convert.ToDouble(TextValue, Globalization.CultureInfo.InvariantCulture))
            Else
                Select Case Textstile
                    Case "BOLD"
                        Style = FontStyle.Bold
                    Case "UNL"
                        Style = FontStyle.Underline
                    Case "ITA"
                        Style = FontStyle.Italic
                    Case "STO"
                        Style = FontStyle.Strikeout
                    Case Else
                        Style = FontStyle.Regular
                End Select
                Pen += OutPiece(TextValue, g, Font, Style, Brush, X + Pen, Y)
            End If
        Loop

        Pen += OutPiece(Text, g, Font, FontStyle.Regular, Brush, X + Pen, Y)
        Return Math.Max(Width, Pen)
    End Function

    ''' <summary>
    ''' Draws one piece in the font with Style added, when Brush is set.
    ''' </summary>
    ''' <returns>The width of the piece.</returns>
    Private Function OutPiece(ByVal Text As String, ByVal g As Graphics, ByVal Font As Font, ByVal Style As FontStyle, ByVal Brush As Brush, ByVal X As Single, ByVal Y As Single) As Single
        If Text.Length = 0 Then Return 0

        Using fnt As New Font(Font, Font.Style Or Style)
            If Brush IsNot Nothing Then g.DrawString(Text, fnt, Brush, X, Y, _strfmt)
            Return g.MeasureString(Text, fnt, PointF.Empty, _strfmt).Width
        End Using
    End Function
End Class
