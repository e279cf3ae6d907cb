''' <summary>
''' Inserts plain and lightly marked-up text into a RichTextBox at its current selection, so each
''' call appends where the caret stands. RTFBox must be assigned before OutText or fOutText is
''' called. fOutText runs in two passes: it first expands "\t[n]" into n tab escapes and turns every
''' "\t" into a real tab, then writes "&lt;/STYLE/value/&gt;" spans as bold, underline, italic or
''' strikeout runs, restoring the box font after each one.
''' </summary>
Public Class RTFText

    Private _RTFBox As RichTextBox
    ''' <summary>
    ''' Shared, so changing the line break affects every instance.
    ''' </summary>
    Public Shared cCrLf As String = vbCrLf

    Public Sub New()
        _RTFBox = Nothing
    End Sub

    Public Property RTFBox() As RichTextBox
        Get
            Return _RTFBox
        End Get
        Set(ByVal Value As RichTextBox)
            _RTFBox = Value
        End Set
    End Property

    Public Sub Clear()

        If Not _RTFBox Is Nothing Then _RTFBox.Clear()

    End Sub

    Public Sub OutText(Optional ByVal Text As String = "", Optional ByVal CrLf As Boolean = True)

        With _RTFBox

            If Text.Length > 0 Then .SelectedText = Text

            If CrLf Then .SelectedText = cCrLf

        End With

    End Sub

    Public Sub fOutText(Optional ByVal FText As String = "", Optional ByVal CrLf As Boolean = True)

        Dim idx As Integer
        Dim idxS As Integer
        Dim idxE As Integer
        Dim Textstile As String
        Dim TextValue As String
        Dim strTemp As String
        Dim I As Integer

        Do

            'Markierten Text TAB Formatierung einsetzen
            idx = FText.IndexOf("\t[")
            If idx >= 0 Then

                'Position worden Zahlenanfang steht
                idxS = idx + 3

                'Position an der Zahl zuendeist
                idxE = FText.Substring(idxS + 1).IndexOf("]"c) + idxS
                If idxE < idxS Then idxE = idxS

                'TAB-Stops umformatieren
                I = Convert.ToInt32(FText.Substring(idxS, idxE - idxS + 1))
                strTemp = ""
                For idx = 1 To I
                    strTemp = strTemp & "\t"
                Next
                ' Keeps the text before "\t[" and the text after "]", so "a\t[3]b" becomes
                ' "a\t\t\tb".
                FText = FText.Substring(0, idxS - 3) & strTemp & FText.Substring(idxE + 2)

            End If

        Loop While Not FText.IndexOf("\t[") = -1

        ' Converts the two-character escape into a real tab character.
        FText = FText.Replace("\t", vbTab)

        'Beginn der Formatierung suchen
        Do

            'Anfangsposition suchen
            idxS = FText.IndexOf("</")

            If idxS = -1 Then Exit Do

            'Gefundenen Bereich einfach reinschreiben
            If idxS > 0 Then _RTFBox.SelectedText = FText.Substring(0, idxS)
            FText = FText.Substring(idxS + 2)

            'Textstil ermitteln
            idx = FText.IndexOf("/"c)
            ' For "BOLD/Hi/>rest", idx=4 and idxE=7, which gives style "BOLD", value "Hi" and
            ' remaining text "rest".
            idxE = FText.Substring(idx).IndexOf("/>") + idx
            Textstile = FText.Substring(0, idx).ToUpper
            TextValue = FText.Substring(idx + 1, idxE - idx - 1)
            FText = FText.Substring(idxE + 2)

            'Wert einfügen
            Select Case Textstile
                Case "BOLD"
                    _RTFBox.SelectionFont = New Font(_RTFBox.Font.Name, _RTFBox.Font.Size, _RTFBox.Font.Style Or FontStyle.Bold)
                    _RTFBox.SelectedText = TextValue
                    _RTFBox.SelectionFont = _RTFBox.Font
                Case "UNL"
                    _RTFBox.SelectionFont = New Font(_RTFBox.Font.Name, _RTFBox.Font.Size, _RTFBox.Font.Style Or FontStyle.Underline)
                    _RTFBox.SelectedText = TextValue
                    _RTFBox.SelectionFont = _RTFBox.Font
                Case "ITA"
                    _RTFBox.SelectionFont = New Font(_RTFBox.Font.Name, _RTFBox.Font.Size, _RTFBox.Font.Style Or FontStyle.Italic)
                    _RTFBox.SelectedText = TextValue
                    _RTFBox.SelectionFont = _RTFBox.Font
                Case "STO"
                    _RTFBox.SelectionFont = New Font(_RTFBox.Font.Name, _RTFBox.Font.Size, _RTFBox.Font.Style Or FontStyle.Strikeout)
                    _RTFBox.SelectedText = TextValue
                    _RTFBox.SelectionFont = _RTFBox.Font

                ' Unknown style names still insert their value, but unformatted.
                Case Else
                    _RTFBox.SelectedText = TextValue

            End Select
        Loop

        If Not FText = "" Then _RTFBox.SelectedText = FText

        If CrLf Then _RTFBox.SelectedText = cCrLf

    End Sub
End Class
