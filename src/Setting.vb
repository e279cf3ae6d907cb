''' <summary>
''' Stores values per user between runs, under the program's name (the registry on Windows).
''' </summary>
Public Class Setting

    ''' <summary>
    ''' Reads a value, or DefaultValue for a key that was never written.
    ''' </summary>
    Public Shared Function GetValue(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Object) As Object
        Return GetSetting(Application.ProductName, Section, Key, Convert.ToString(DefaultValue))
    End Function

    ''' <summary>
    ''' Writes a value. Nothing is stored as an empty value.
    ''' </summary>
    Public Shared Sub SetValue(ByVal Section As String, ByVal Key As String, ByVal Value As Object)
        SaveSetting(Application.ProductName, Section, Key, Convert.ToString(Value))
    End Sub

End Class
