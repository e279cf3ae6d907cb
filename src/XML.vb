Imports System.Xml
Imports System.Text
Imports System.Text.RegularExpressions

Public Class XML
    ''' <summary>Einige Sonderzeichen dürfen innerhalb von XML-Knoten nicht vorkommen. Dieser Text enthält eine Aufzählung dieser.</summary>
    Private Shared m_notAllowXMLChars As String = notAllowXMLChars()
    Private Shared sb As New StringBuilder()
    ''' <summary>
    '''     Ersetzt problematische Zeichen in Attributwerten durch Ersatzzeichen oder Umschreibungen.
    ''' </summary>
    ''' <param name="value">Attributwert, in dem problematische Zeichen vorhanden sein können.</param>
    ''' <returns>Attributwert ohne problematische Zeichen</returns>
    Private Shared Function ReplaceSpecialCharacters(ByVal value As String) As String


        If value Is Nothing Then
            Return String.Empty

        End If

        ' The builder is shared across calls and threads, so it is locked and emptied before
        ' each use.
        SyncLock sb
            sb.Length = 0
            sb.Append(value)
            ' Ampersands must be replaced first, or the ampersands in the entities added below
            ' would be escaped a second time.
            sb.Replace("&", "&amp;")
            sb.Replace("'", "&apos;")
            sb.Replace("<", "&lt;")
            sb.Replace(">", "&gt;")
            sb.Replace("""", "&quot;")
            Return sb.ToString()
        End SyncLock
    End Function

    ''' <summary>
    '''     generates a XML string consisting of a tag and a value attribut.
    ''' </summary>
    ''' <param name="key">name of the tag</param>
    ''' <param name="value">text of the value attribut</param>
    ''' <returns>XML string</returns>
    Public Overloads Shared Function ValueString(ByVal key As String, ByVal value As String) As String
        Return String.Format("<{0} value=""{1}"" />", key, ReplaceSpecialCharacters(value))
    End Function

    ''' <summary>
    '''     generates a XML string consisting of a tag and a number of attributes and values
    ''' </summary>
    ''' <param name="key">name of the tag</param>
    ''' <param name="Param">array with attribute name and value pairs</param>
    ''' <returns>XML string</returns>
    Public Overloads Shared Function ValueString(ByVal key As String, ByVal ParamArray Param() As String) As String

        ' Attribute names and values come in pairs, so the count must be even. With three
        ' items, 3 / 2 = 1.5 and CInt rounds it to 2, leaving a gap of 0.5, so this throws.
        ' With no items the count is 0 and the tag is just "<key />".
        If Math.Abs((Param.GetUpperBound(0) + 1) / 2 - CInt((Param.GetUpperBound(0) + 1) / 2)) >= 0.001 Then Throw New Exception("The count of the parameters must be even number!")

        Dim ReturnString As String = String.Format("<{0} ", key)
        For i As Integer = 0 To Param.GetUpperBound(0) Step 2
            ReturnString += String.Format("{0}=""{1}"" ", Param(i), ReplaceSpecialCharacters(Param(i + 1)))
        Next
        ReturnString += "/>"

        Return ReturnString
    End Function

    ''' <summary>
    '''     Low level Function to retrieve the value of an attribut
    ''' </summary>
    ''' <param name="Node">XmlNode to search</param>
    ''' <param name="Attribute">name of the attribut</param>
    ''' <param name="DefaultValue">value if the attribut was not found or value is not convertable into the requested type</param>
    Public Overloads Shared Function GetAttributes(Of T)(ByVal Node As XmlNode, ByVal Attribute As String, ByVal DefaultValue As T) As T
        If Node Is Nothing Then Return DefaultValue

        If Not Node.Attributes Is Nothing AndAlso Not Node.Attributes(Attribute) Is Nothing Then
            Try
                ' Any exception while converting the attribute text to T returns DefaultValue
                ' instead of propagating.
                Return CType(CObj(Node.Attributes(Attribute).Value), T)
            Catch ex As Exception
                Return DefaultValue
            End Try
        Else
            Return DefaultValue
        End If
    End Function

    Public Overloads Shared Function ParseEnum(Of T)(ByVal XmlRoot As XmlNode, ByVal nodeName As String, ByVal attributeName As String, ByVal defaultValue As T) As T
        ' A missing node gives Nothing here, so defaultValue is used. A Nothing XmlRoot throws
        ' before that.
        Dim attribut As String = XML.GetAttributes(Of String)(XmlRoot.SelectSingleNode(nodeName), attributeName, defaultValue.ToString())
        Dim isOK As Boolean = True

        ' Flag values are stored comma-separated, as in "A, B", so each part is checked on its
        ' own. IsDefined compares names case-sensitively and rejects numeric text and an empty
        ' attribute, so those return defaultValue.
        For Each s As String In attribut.Split(","c)
            If Not [Enum].IsDefined(GetType(T), s.Trim()) Then
                isOK = False
            End If
        Next

        If isOK Then
            Return CType([Enum].Parse(GetType(T), attribut, True), T)
        End If

        Return defaultValue
    End Function

    Public Overloads Shared Function ParseEnum(Of T)(ByVal xmlNode As XmlNode, ByVal attributeName As String, ByVal defaultValue As T) As T
        Dim attribut As String = XML.GetAttributes(Of String)(xmlNode, attributeName, defaultValue.ToString())
        Dim isOK As Boolean = True

        ' Each comma-separated part must be a defined name, or defaultValue is returned.
        For Each s As String In attribut.Split(","c)
            If Not [Enum].IsDefined(GetType(T), s.Trim()) Then
                isOK = False
            End If
        Next

        If isOK Then
            Return CType([Enum].Parse(GetType(T), attribut, True), T)
        End If

        Return defaultValue
    End Function


    ''' <summary>Einige Sonderzeichen dürfen innerhalb von XML-Knoten nicht vorkommen. Diese Funktion gibt eine Aufzählung dieser zurück.</summary>
    Public Shared Function notAllowXMLChars() As String
        Dim cStrCtrlChars As Integer() = New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8, 11, 12, 14, _
                                                        15, 16, 17, 18, 19, 20, 21, 22, 23, 24, _
                                                        25, 26, 27, 28, 29, 30, 31, 34, &H26, 39, &H3C}

        Dim tmpStr As String = String.Empty

        For i As Integer = 0 To cStrCtrlChars.Length - 1
            tmpStr &= Convert.ToChar(cStrCtrlChars(i)).ToString()
        Next

        Return tmpStr
    End Function

    ''' <summary>Einige Sonderzeichen dürfen innerhalb von XML-Knoten nicht vorkommen. Diese Funktion entfernt diese aus dem übergebenen String.</summary>
    ''' <returns>String ohne die problematischen Zeichen</returns>
    ''' <param name="valueText">XML-Knoten-Inhalt, der gefiltert werden soll.</param>
    Public Shared Function RemoveNotAllowXMLChars(ByVal valueText As String) As String
        Return RemoveNotAllowXMLChars(valueText, "_")
    End Function

    ''' <summary>Einige Sonderzeichen dürfen innerhalb von XML-Knoten nicht vorkommen. Diese Funktion entfernt diese aus dem übergebenen String und ersetzt sie durch das angegebene Zeichen.</summary>
    ''' <returns>String ohne die problematischen Zeichen</returns>
    ''' <param name="valueText">XML-Knoten-Inhalt, der gefiltert werden soll.</param>
    ''' <param name="replacement">Zeichen, durch das die gefundenen Sonderzeichen ersetzt werden sollen.</param>
    Public Shared Function RemoveNotAllowXMLChars(ByVal valueText As String, ByVal replacement As String) As String
        ' The characters are wrapped into one regex character class, so each occurrence is
        ' replaced individually.
        Dim searchPattern As String = String.Format("[{0}]", m_notAllowXMLChars)
        ' Dollar signs are doubled so Regex.Replace inserts the replacement literally instead
        ' of reading it as a group reference. A Nothing replacement falls back to "_".
        Return Regex.Replace(valueText, searchPattern, If(replacement, "_").Replace("$", "$$"))
    End Function
End Class
