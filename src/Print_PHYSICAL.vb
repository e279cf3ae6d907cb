Imports System.Drawing

''' <summary>
''' Works out the printable area in millimetres for the chosen margins. Errors are not thrown; they
''' set InvalidPrinterException and ExceptionMessage, and the flag is only ever set to True.
''' </summary>
Public Class Print_PHYSICAL

    'Get PhysicalOffset on different Dev's
    Private Declare Function GetDeviceCaps Lib "gdi32" Alias "GetDeviceCaps" _
                                           (ByVal hdc As IntPtr, ByVal nIndex As Int32) As Int32


    'Get the Offset of the "Printing Area - Rectangle" on physical Device
    Const PHYSICALOFFSETX = 112
    Const PHYSICALOFFSETY = 113
    ''' <summary>
    ''' HORZSIZE and VERTSIZE already return millimetres. The PHYSICAL* and offset values are device
    ''' pixels and are converted with LOGPIXELS.
    ''' </summary>
    Const HORZSIZE = 4                   '  Horizontal size in millimeters
    Const VERTSIZE = 6                   '  Vertical size in millimeters
    Const LOGPIXELSX = 88                '  Logical pixels/inch in X
    Const LOGPIXELSY = 90                '  Logical pixels/inch in Y

    'Get the with of the Printing Area
    Const PHYSICALWIDTH = 110            '  Physical Width in device units
    Const PHYSICALHEIGHT = 111           '  Physical Height in device units

    'Conversion in mm
    Dim m_OffSet_X As Double
    Dim m_OffSet_Y As Double
    Dim m_PrintWidth As Double
    Dim m_PrintHeight As Double
    Dim m_PrintWidth_PHYSICAL As Double
    Dim m_PrintHeight_PHYSICAL As Double

    'Marginbounds = mm
    Dim m_MarginBounds As New Rectangle

    'Margins = mm
    Dim m_Margins As New Printing.Margins(25, 10, 10, 20)

    'Conversions
    Dim m_PrintDocument As Printing.PrintDocument

    'An Error
    Dim m_InvalidPrinterException As Boolean = False
    Dim m_ExceptionMessage As String = String.Empty

    'Properties
    Public ReadOnly Property MarginBounds() As Rectangle
        Get
            Return m_MarginBounds
        End Get
    End Property

    Public Property PrintDocument() As Printing.PrintDocument
        Get
            Return m_PrintDocument
        End Get
        Set(ByVal Value As Printing.PrintDocument)
            m_PrintDocument = Value
        End Set
    End Property

    Public ReadOnly Property Margins() As Printing.Margins
        Get
            Return m_Margins
        End Get
    End Property

    Public ReadOnly Property PrintWidth_PHYSICAL() As Double
        Get
            Return m_PrintWidth_PHYSICAL
        End Get
    End Property

    Public ReadOnly Property PrintHeight_PHYSICAL() As Double
        Get
            Return m_PrintHeight_PHYSICAL
        End Get
    End Property

    Public ReadOnly Property InvalidPrinterException() As Boolean
        Get
            Return m_InvalidPrinterException
        End Get
    End Property

    Public ReadOnly Property ExceptionMessage() As String
        Get
            Return m_ExceptionMessage
        End Get
    End Property

    'Set the with of the Marginbounds at all Device ond all Papersizes and align at the top left of the page
    Public Sub SetMarginBounds(ByRef PrintDoc As Printing.PrintDocument)
        ' Uses the stored margins, which start as Left 25, Right 10, Top 10, Bottom 20.
        SetMarginBounds(PrintDoc, m_Margins.Left, m_Margins.Right, m_Margins.Top, m_Margins.Bottom)
    End Sub

    'Set the with of the Marginbounds at all Device ond all Papersizes
    Public Sub SetMarginBounds(ByRef PrintDoc As Printing.PrintDocument, ByVal Left As Single, ByVal Right As Single, ByVal Top As Single, ByVal Bottom As Single)

        Try

            'Get a handle for Graphics
            Dim g As Graphics = PrintDoc.PrinterSettings.CreateMeasurementGraphics
            ' While the HDC is held, the Graphics object cannot be used, so ReleaseHdc must come
            ' before PageUnit is changed.
            Dim hdc As IntPtr = g.GetHdc()

            m_PrintDocument = PrintDoc
            With m_Margins
                .Left = Left
                .Right = Right
                .Top = Top
                .Bottom = Bottom
            End With

            'Get PhysicalOffSet for all Device's
            'Get the Offset of the "Printing-Area Rectangle" on physical Device
            m_OffSet_X = GetDeviceCaps(hdc, PHYSICALOFFSETX) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSX)
            ' Pixels become mm as value * 25.4 / dpi. For example, an offset of 50 at 300 dpi
            ' gives 50 * 25.4 / 300 = 4.23 mm.
            m_OffSet_Y = GetDeviceCaps(hdc, PHYSICALOFFSETY) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSY)
            m_PrintWidth = GetDeviceCaps(hdc, HORZSIZE)
            m_PrintHeight = GetDeviceCaps(hdc, VERTSIZE)
            m_PrintWidth_PHYSICAL = GetDeviceCaps(hdc, PHYSICALWIDTH) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSX)
            m_PrintHeight_PHYSICAL = GetDeviceCaps(hdc, PHYSICALHEIGHT) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSY)
            g.ReleaseHdc(hdc)

            'Change Pageuniti to MM
            g.PageUnit = GraphicsUnit.Millimeter

            'Set The Marding Rectangle we have to Print inside by mm of the Device
            If Not PrintDoc.DefaultPageSettings.Landscape Then

                ' Margins are measured from the paper edge, so the unprintable offset is
                ' subtracted. The result is clamped at 0, and Rectangle truncates to whole mm. For
                ' example, left 25 minus 4.23 gives 20.77, stored as 21.
                m_MarginBounds.X = Math.Max(Left - m_OffSet_X, 0)
                m_MarginBounds.Y = Math.Max(Top - m_OffSet_Y, 0)

                ' Paper width minus X minus the right margin, capped at the printable width. For
                ' example, 209.97 - 21 - 10 gives 178.97, stored as 179.
                m_MarginBounds.Width = Math.Min(m_PrintWidth_PHYSICAL - m_MarginBounds.X - Right, m_PrintWidth)
                m_MarginBounds.Height = Math.Min(m_PrintHeight_PHYSICAL - m_MarginBounds.Y - Bottom, m_PrintHeight)

            Else
                'Landscape
                m_MarginBounds.X = Math.Max(Top - m_OffSet_X, 0)
                ' In landscape the top margin feeds X and the left margin feeds Y. Right and
                ' Bottom are applied as in portrait.
                m_MarginBounds.Y = Math.Max(Left - m_OffSet_Y, 0)

                m_MarginBounds.Width = Math.Min(m_PrintWidth_PHYSICAL - m_MarginBounds.X - Right, m_PrintWidth)
                m_MarginBounds.Height = Math.Min(m_PrintHeight_PHYSICAL - m_MarginBounds.Y - Bottom, m_PrintHeight)

            End If
            g.Dispose()

        Catch ex As Exception
            m_InvalidPrinterException = True
            m_ExceptionMessage = ex.Message

        End Try

    End Sub

    'Rotate Printing 270 Degrees (Landscape Drive)
    Public Sub Drive270(ByRef g As Graphics)

        g.RotateTransform(270.0F)
        ' Because the translation follows the rotation, it moves along the rotated axes. It reads
        ' MarginBounds, so SetMarginBounds must run first.
        g.TranslateTransform(-m_MarginBounds.Width - m_MarginBounds.Left - m_Margins.Right, 0)

    End Sub

End Class
