' Formats a string with String.Format only when its placeholders fit the arguments exactly, and
' otherwise returns the string unchanged. The shared regex finds placeholders with a one- or
' two-digit index, an optional alignment and an optional format. A shared list, cleared at the
' start of each call, collects the distinct placeholder texts, and the first digit run of each
' gives its index, for example 12 in {12,-5}.
Imports System
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

''' <summary>Holds a custom parameter string class which behaves like format string.</summary>
Public Class ParameterString
    Private Shared UniquePatternList As New List(Of String)
    Private Shared reg As New Regex("\{\d(\d)?(,-?\d*)?(:[^\}]*)?\}")
    Private Shared regNumeric As New Regex("\d(\d)?")

    ''' <summary>Formats the string like String.Format() if its placeholders match the given arguments, otherwise returns it unchanged.</summary>
    Public Shared Function Format(ByVal formatString As String, ByVal ParamArray arg As Object()) As String
        Dim OriginalMatchCollection As MatchCollection = reg.Matches(formatString)
        Dim i As Integer = 0
        Dim currentMatchCollection As MatchCollection
        Dim highestIndex As Integer = -1
        UniquePatternList.Clear()
        For i = 0 To OriginalMatchCollection.Count - 1
            If Not UniquePatternList.Contains(OriginalMatchCollection(i).Value) Then
                UniquePatternList.Add(OriginalMatchCollection(i).Value)
                currentMatchCollection = regNumeric.Matches(OriginalMatchCollection(i).Value)

                If CInt(currentMatchCollection(0).Value) > highestIndex Then
                    highestIndex = CInt(currentMatchCollection(0).Value)
                End If
            End If
        Next
        ' "{0} {1}" with two arguments is formatted. "{0} {0:N2}" with one argument comes back
        ' unchanged, because two distinct placeholder texts don't match one argument.
        If UniquePatternList.Count = arg.GetLength(0) And highestIndex = (arg.GetLength(0) - 1) Then
            Return String.Format(formatString, arg)
        Else
            Return formatString
        End If
    End Function

End Class
