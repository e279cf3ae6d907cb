Imports System.Xml

Public Class XmlTests

    <Flags()> Public Enum Sides
        Left = 1
        Right = 2
        Top = 4
    End Enum

    Private Shared Function Node(ByVal xmlText As String) As XmlNode
        Dim doc As New XmlDocument()
        doc.LoadXml(xmlText)
        Return doc.DocumentElement
    End Function

    <Fact()> Public Sub ValueStringEscapesValuesAndWantsPairs()
        ' One value goes into a "value" attribute, with &, ', <, > and " escaped.
        Assert.Equal("<k value=""a&amp;b &apos;&lt;&gt;&quot;"" />", XML.ValueString("k", "a&b '<>"""))
        Assert.Equal("<k x=""1"" y=""&lt;"" />", XML.ValueString("k", "x", "1", "y", "<"))
        ' Assert.Throws needs exactly Exception, not a derived type, for a name without a value.
        Assert.Throws(Of Exception)(Function() XML.ValueString("k", "x", "1", "y"))
    End Sub

    <Fact()> Public Sub ValueStringGivesEachThreadItsOwnText()
        Dim wrong As Integer = 0
        ' Two threads with texts of different lengths would show mixed output if one buffer were
        ' shared. Interlocked keeps the shared count exact.
        Dim work = Sub(text As String)
                       For i As Integer = 1 To 20000
                           If XML.ValueString("k", text) <> "<k value=""" & text & """ />" Then Threading.Interlocked.Increment(wrong)
                       Next
                   End Sub
        Dim other As New Threading.Thread(Sub() work("bbbbbbbbbbbbbbbb"))
        other.Start()
        work("aaaaaaaa")
        other.Join()
        Assert.Equal(0, wrong)
    End Sub

    <Fact()> Public Sub GetAttributesConvertsOrFallsBack()
        Dim n As XmlNode = Node("<n a=""12"" b=""abc"" />")
        Assert.Equal(12, XML.GetAttributes(Of Integer)(n, "a", 5))
        ' A value that does not convert, a missing attribute and a Nothing node all return the
        ' default.
        Assert.Equal(5, XML.GetAttributes(Of Integer)(n, "b", 5))
        Assert.Equal(5, XML.GetAttributes(Of Integer)(n, "c", 5))
        Assert.Equal(5, XML.GetAttributes(Of Integer)(Nothing, "a", 5))
    End Sub

    <Fact()> Public Sub ParseEnumReadsFlagListsAndRejectsUnknownNames()
        Dim root As XmlNode = Node("<r><s v=""Left, Top"" /><u v=""Bottom"" /><d v=""2"" /></r>")
        ' A comma list combines the flags. An unknown name, and even the numeric "2" that would
        ' mean Right, fall back to the default.
        Assert.Equal(Sides.Left Or Sides.Top, XML.ParseEnum(root, "s", "v", Sides.Right))
        Assert.Equal(Sides.Right, XML.ParseEnum(root.SelectSingleNode("u"), "v", Sides.Right))
        Assert.Equal(Sides.Top, XML.ParseEnum(root, "d", "v", Sides.Top))
        Assert.Equal(Sides.Top, XML.ParseEnum(root, "missing", "v", Sides.Top))
    End Sub

    <Fact()> Public Sub RemoveNotAllowXMLCharsReplacesLiterally()
        ' By default each disallowed character, here ChrW(1) and '<', becomes '_'. A given
        ' replacement such as "$1" is inserted literally, not as a pattern group.
        Assert.Equal("a_b_c", XML.RemoveNotAllowXMLChars("a" & ChrW(1) & "b<c"))
        Assert.Equal("a$1b", XML.RemoveNotAllowXMLChars("a&b", "$1"))
    End Sub
End Class

Public Class ParameterStringTests
    <Fact()> Public Sub FormatsOnlyWhenPlaceholdersMatchArguments()
        Assert.Equal("a b a", ParameterString.Format("{0} {1} {0}", "a", "b"))
        ' With fewer arguments than placeholders, or with a format such as :N2, the text is
        ' returned unchanged.
        Assert.Equal("{0} {1}", ParameterString.Format("{0} {1}", "a"))
        Assert.Equal("{0:N2} {0}", ParameterString.Format("{0:N2} {0}", 1))
    End Sub
End Class

Public Class HelpFunctionTests
    <Fact()> Public Sub ParseEnumIgnoresCase()
        Assert.Equal(DockStyle.Fill, HelpFunction.ParseEnum(Of DockStyle)("fILL"))
    End Sub

    <Fact()> Public Sub InterpolationIsLinearAndZeroForEqualX()
        ' The arguments are x1, y1, x2, y2 and x: the line through (0, 10) and (10, 20) gives 15
        ' at x = 5. Equal x values give 0 instead of dividing by zero.
        Assert.Equal(15.0, HelpFunction.Interpolation(0, 10, 10, 20, 5))
        Assert.Equal(0.0, HelpFunction.Interpolation(3, 10, 3, 20, 5))
    End Sub

    <Fact()> Public Sub DockWinInAndOutOfControl()
        ' The Using block disposes child, panel and host in reverse order.
        Using host As New Form(), panel As New Panel(), child As New Form()
            host.Controls.Add(panel)
            HelpFunction.DockWinInControl(child, panel)
            Assert.Same(panel, child.Parent)
            Assert.False(child.TopLevel)
            Assert.Equal(DockStyle.Fill, child.Dock)
            Assert.Equal(FormBorderStyle.None, child.FormBorderStyle)

            ' Moving the child out must restore it as a top-level form and empty the panel.
            HelpFunction.DockWinOutControl(child, panel)
            Assert.Null(child.Parent)
            Assert.True(child.TopLevel)
            Assert.Equal(0, panel.Controls.Count)
        End Using
    End Sub
End Class

Public Class RTFTextTests
    <Fact()> Public Sub WritesAtTheCaretWithTabsAndTags()
        Using box As New RichTextBox()
            Dim rtf As New RTFText With {.RTFBox = box}
            rtf.OutText("ab", False)
            box.SelectionStart = 1
            ' The caret sits between "a" and "b". "\t[3]" expands to three tabs and the tag writes
            ' "x", so the caret ends at 1 + 3 + 2 = 6.
            rtf.fOutText("\t[3]</BOLD/x/>y", False)
            Assert.Equal("a" & New String(ControlChars.Tab, 3) & "xyb", box.Text)
            Assert.Equal(6, box.SelectionStart)
        End Using
    End Sub
End Class
