Imports System.Windows.Forms
Imports System.ComponentModel.Design

''' <summary>Useful helper functions.</summary>
Public Class HelpFunction
    ''' <summary>
    ''' Not public, so the class is used through its Shared members only.
    ''' </summary>
    Protected Sub New()

    End Sub


    ''' <summary>Parses an enum.</summary>
    ''' <typeparam name="T">Enumtype.</typeparam>
    ''' <param name="value">Value as string.</param>
    ''' <returns>Enum value as T. Value with T parameter returns the value.</returns>
    Public Shared Function ParseEnum(Of T)(ByVal value As String) As T
        ' Matching ignores case. Unknown names throw ArgumentException, and numeric strings parse
        ' even when no member has that value.
        ParseEnum = CType(System.Enum.Parse(GetType(T), value, True), T)
    End Function


    ''' <summary>Interpolation of two coordinate pairs.</summary>
    ''' <param name="X1">X-start value.</param>
    ''' <param name="Y1">Y-start value.</param>
    ''' <param name="X2">X-end value.</param>
    ''' <param name="Y2">Y-end value.</param>
    ''' <param name="X">X-value to calculate the Y-value.</param>
    ''' <returns>Interpolated Y-value at X-position</returns>
    Public Shared Function Interpolation(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X As Double) As Double
        Dim dx As Double = X2 - X1
        ' Equal X values return 0, not Y1.
        If (dx = 0) Then Return 0.0
        Dim dy As Double = Y2 - Y1
        ' For (0, 10) to (10, 20) at X = 5 this gives 15. X outside the range extrapolates.
        Return ((dy * (X - X1)) / dx) + Y1
    End Function

    ''' <summary>Puts the given form into the given control.</summary>
    ''' <param name="wForm">Form that should be put into the control.</param>
    ''' <param name="Cont">Control where to put the form in.</param>
    Public Shared Sub DockWinInControl(ByVal wForm As Form, ByVal Cont As Control)
        With wForm
            .FormBorderStyle = FormBorderStyle.None
            ' A Form added to another control's Controls must not be top level, or WinForms
            ' throws.
            .TopLevel = False
            .Dock = DockStyle.Fill
        End With
        Cont.Controls.Add(wForm)
    End Sub

    ''' <summary>Clears the form from the given control.</summary>
    ''' <param name="wForm">Form in the given control.</param>
    ''' <param name="Cont">Control where the form is in.</param>
    Public Shared Sub DockWinOutControl(ByVal wForm As Form, ByVal Cont As Control)
        ' Removing it first matters, because a form that still has a parent cannot be made top
        ' level. Dock stays Fill.
        Cont.Controls.Remove(wForm)
        With wForm
            .FormBorderStyle = FormBorderStyle.Sizable
            .TopLevel = True
        End With
    End Sub

End Class
