Imports SellaVia.Common

''' <summary>A caller's composite: a named part with its children.</summary>
Public Class Part
    Implements IComposite(Of Part)

    ''' <summary>
    ''' A leaf keeps _List as Nothing, which IComposite uses to mark a leaf.
    ''' </summary>
    Public Property Name As String
    Private ReadOnly _List As IList(Of Part)

    Public Sub New(ByVal name As String, ByVal ParamArray children() As Part)
        Me.Name = name
        ' With no children the list stays Nothing. The array itself may still hold Nothing
        ' entries.
        If children.Length > 0 Then _List = children
    End Sub

    Public ReadOnly Property List() As IList(Of Part) Implements IComposite(Of Part).List
        Get
            Return _List
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class

Public Class FormTests

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' Searches nested controls too; a missing name fails on index 0.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Closes the dialog each time it is shown.</summary>
    Private Shared Sub CloseWhenShown(ByVal form As Form)
        ' Closing is posted with BeginInvoke, so it runs once the modal loop of Display is
        ' pumping, and Display then returns to the test.
        AddHandler form.VisibleChanged, Sub()
                                            If form.Visible Then form.BeginInvoke(New MethodInvoker(AddressOf form.Close))
                                        End Sub
    End Sub

    <Fact()> Public Sub CompositeViewShowsTheWholeComposite()
        Using view As New CompositeView()
            Dim leaf As New Part("leaf")
            ' The Nothing child under "a" must be skipped, leaving "a" with one node.
            view.Display(New Part("root", New Part("a", leaf, Nothing), New Part("b")))
            Dim tree As TreeView = Find(Of TreeView)(view, "ObjectTreeView")

            Assert.Equal(1, tree.Nodes.Count)
            Dim root As TreeNode = tree.Nodes(0)
            Assert.Equal("root", root.Text)
            Assert.Equal({"a", "b"}, {root.Nodes(0).Text, root.Nodes(1).Text})
            Assert.Equal(1, root.Nodes(0).Nodes.Count)
            Assert.Equal("leaf", root.Nodes(0).Nodes(0).Text)
            Assert.True(root.IsExpanded And root.Nodes(0).IsExpanded)

            tree.SelectedNode = root.Nodes(0).Nodes(0)
            ' The node must carry the Part object itself, not a copy or its text.
            Assert.Same(leaf, Find(Of PropertyGrid)(view, "PropertyGrid1").SelectedObject)

            view.Display(New Part("other", New Part("x")))
            ' A second Display replaces the tree rather than adding to it.
            Assert.Equal(1, tree.Nodes.Count)
            Assert.Equal("other", tree.Nodes(0).Text)
            view.Close()
        End Using
    End Sub

    <Fact()> Public Sub LinkedAssembliesListsWindowsForms()
        Using f As New frmLinkedAssemblies()
            f.Show()
            ' Single fails if Windows Forms is missing or listed twice.
            Dim item As ListViewItem = Find(Of ListView)(f, "ListView1").Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "System.Windows.Forms")
            Assert.Equal(GetType(Form).Assembly.GetName().Version.ToString(), item.SubItems(1).Text)
            f.Close()
        End Using
    End Sub

    <Fact()> Public Sub LogShowsAFileAndClearsForAMissingOne()
        ' GetTempFileName creates an empty file; SaveFile then writes RTF into it.
        Dim file As String = IO.Path.GetTempFileName()
        Using box As New RichTextBox()
            box.Text = "logged line"
            box.SaveFile(file)
        End Using
        Using f As New frmLog()
            CloseWhenShown(f)
            Dim box As RichTextBox = Find(Of RichTextBox)(f, "RichTextBox1")
            f.Display(file)
            ' TrimEnd allows for a line end added when the RTF is loaded.
            Assert.Equal("logged line", box.Text.TrimEnd())
            Assert.True(box.ReadOnly)
            f.Display(file & ".missing")
            Assert.Equal("", box.Text)
        End Using
        ' The file is deleted only after the log form is disposed.
        IO.File.Delete(file)
    End Sub

    <Fact()> Public Sub LogClosesOnEscape()
        Dim f As New frmLog()
        f.Show()
        ' OnKeyDown is protected, so it is called by reflection. A form opened with Show is
        ' disposed when it closes, which the assertion relies on.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyEventArgs(Keys.Escape)})
        Assert.True(f.IsDisposed)
    End Sub
End Class
