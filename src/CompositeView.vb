''' <summary>
''' Shows any composite structure as an expandable tree beside a property grid, in a window opened
''' without blocking the caller. Display rebuilds the tree from the composite, recursing through
''' each element's List, and each node keeps the element it was built from. Selecting a node reads
''' that element back through reflection and hands it to the grid for inspection. Rebuilding
''' replaces whatever tree was shown before, so one window can be filled again for another
''' composite.
''' </summary>
Public Class CompositeView

    Public Sub Display(Of T As SellaVia.Common.IComposite(Of T))(ByVal Composite As SellaVia.Common.IComposite(Of T))
        Me.NewTreeView(Composite)

        Me.Show()
    End Sub

#Region "DataTreeNode Class"
    ''' <summary>
    ''' User Controlled Treenode. Nodes can only be added to this control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class DataTreeNode(Of T)
        Inherits System.Windows.Forms.TreeNode

        Private _NodeDataElement As T

        Public Property NodeDataElement() As T
            Get
                Return _NodeDataElement
            End Get

            Set(ByVal value As T)
                _NodeDataElement = value
            End Set
        End Property

        ''' <summary>
        ''' Every constructor mirrors a TreeNode constructor and starts with no element; callers set
        ''' NodeDataElement after the node is added.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Me._NodeDataElement = Nothing
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New(text)

            Me._NodeDataElement = Nothing
        End Sub
        Public Sub New(ByVal text As String, ByVal children() As System.Windows.Forms.TreeNode)
            MyBase.New(text, children)

            Me._NodeDataElement = Nothing
        End Sub
        Public Sub New(ByVal text As String, ByVal ImageIndex As Integer, ByVal SelectedImageIndex As Integer)
            MyBase.New(text, ImageIndex, SelectedImageIndex)

            Me._NodeDataElement = Nothing
        End Sub
        Public Sub New(ByVal text As String, ByVal ImageIndex As Integer, ByVal SelectedImageIndex As Integer, ByVal children() As System.Windows.Forms.TreeNode)
            MyBase.New(text, ImageIndex, SelectedImageIndex, children)

            Me._NodeDataElement = Nothing
        End Sub

        ''' <summary>
        ''' Returns the node's caption, which NewTreeView and AddDataTreeNode set from the element's
        ''' own ToString.
        ''' </summary>
        Public Overrides Function ToString() As String
            ToString = Text
        End Function
    End Class
#End Region

#Region "TreeView Handling"
    ''' <summary>
    ''' Erzeugt eine neue TreeView
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub NewTreeView(Of T As SellaVia.Common.IComposite(Of T))(ByVal Composite As SellaVia.Common.IComposite(Of T))
        ' BeginUpdate holds back repainting until EndUpdate, so a deep structure is drawn once and
        ' not per added node.
        Me.ObjectTreeView.BeginUpdate()
        Me.ObjectTreeView.Nodes.Clear()

        Dim NewNodeIndex As Integer = Me.ObjectTreeView.Nodes.Add(New DataTreeNode(Of T)(Composite.ToString))
        ' Nodes.Item gives back a plain TreeNode; the narrowing conversion succeeds because the
        ' node at that index was just created as a DataTreeNode.
        Dim DataNode As DataTreeNode(Of T) = Me.ObjectTreeView.Nodes.Item(NewNodeIndex)
        DataNode.NodeDataElement = Composite

        ' For a composite with children A (holding A1) and B, the nodes come out root, A, A1, B,
        ' because each child's subtree is finished before its next sibling.
        For i As Integer = 0 To Composite.List.Count - 1
            Me.AddDataTreeNode(DataNode, Composite.List.Item(i))
        Next

        Me.ObjectTreeView.ExpandAll()
        Me.ObjectTreeView.EndUpdate()
    End Sub

    Private Function AddDataTreeNode(Of T As SellaVia.Common.IComposite(Of T))(ByVal ParentNode As DataTreeNode(Of T), _
                                                                  ByVal NewElement As T _
                                                                  ) As DataTreeNode(Of T)
        ' An empty slot in a child list adds no node and returns Nothing, so its siblings are
        ' still shown.
        If NewElement Is Nothing Then Return Nothing
        Dim DataNode As DataTreeNode(Of T) = Nothing

        Dim NewNodeIndex As Integer = ParentNode.Nodes.Add(New DataTreeNode(Of T)(NewElement.ToString))
        DataNode = ParentNode.Nodes.Item(NewNodeIndex)
        DataNode.NodeDataElement = NewElement

        ' Recursing here takes the tree as deep as the element's children go.
        If NewElement.List IsNot Nothing Then
            ' Alle Kinder des Elements abhandeln
            For i As Integer = 0 To NewElement.List.Count - 1
                Me.AddDataTreeNode(DataNode, NewElement.List(i))
            Next
        End If

        Return DataNode
    End Function

#End Region

	Private Sub ObjectTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ObjectTreeView.AfterSelect
		' The selected node's type is generic in T, so its element is found by property name at
		' run time; if no property matches, the grid keeps its previous object.
		Dim PropertyList() As System.Reflection.PropertyInfo = Me.ObjectTreeView.SelectedNode.GetType.GetProperties

		For Each pi As System.Reflection.PropertyInfo In PropertyList
			If pi.Name = "NodeDataElement" Then
				Me.PropertyGrid1.SelectedObject = pi.GetValue(Me.ObjectTreeView.SelectedNode, Nothing)
				Exit Sub
			End If
		Next
	End Sub
End Class
