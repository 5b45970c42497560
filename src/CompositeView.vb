''' <summary>
''' Shows an IComposite object graph as a fully expanded tree and, when a node is picked, puts that
''' node's object in the property grid. Display rebuilds the tree from scratch and then shows the
''' window. The root node holds the passed object, and AddDataTreeNode walks each List recursively,
''' so every node carries its element in NodeDataElement. The selection handler reads that property
''' back by reflection, since it cannot name the node's generic type.
''' </summary>
Public Class CompositeView

    ''' <summary>
    ''' Tree node that also carries the element it was built from; each constructor starts it with
    ''' no element.
    ''' </summary>
    Private Class DataTreeNode(Of T)
        Inherits TreeNode

        Private _NodeDataElement As T
        Public Property NodeDataElement() As T
            Get
                Return _NodeDataElement
            End Get
            Set(ByVal value As T)
                _NodeDataElement = value
            End Set
        End Property

        Public Sub New()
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
        ''' Returns the bare label, so the node reads as its text wherever it is turned into a
        ''' string.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Text
        End Function
    End Class

    Public Sub Display(Of T As SellaVia.Common.IComposite(Of T))(ByVal Composite As SellaVia.Common.IComposite(Of T))

        Me.NewTreeView(Composite)
        Me.Show()

    End Sub
    Private Sub NewTreeView(Of T As SellaVia.Common.IComposite(Of T))(ByVal Composite As SellaVia.Common.IComposite(Of T))
        Dim RootNodeIndex As Integer
        Dim RootNode As DataTreeNode(Of T)

        ' BeginUpdate holds back repainting while the whole tree is rebuilt; EndUpdate below lets
        ' it draw once.
        ObjectTreeView.BeginUpdate()
        ObjectTreeView.Nodes.Clear()
        RootNodeIndex = ObjectTreeView.Nodes.Add(New DataTreeNode(Of T)(Composite.ToString()))
        ' Nodes.Add returned the index of the node just added, so this cast gets that same
        ' DataTreeNode back.
        RootNode = DirectCast(ObjectTreeView.Nodes(RootNodeIndex), DataTreeNode(Of T))
        RootNode.NodeDataElement = Composite

        If Composite.List IsNot Nothing Then
            For i As Integer = 0 To Composite.List.Count - 1
                Me.AddDataTreeNode(RootNode, Composite.List(i))
            Next
        End If
        ObjectTreeView.ExpandAll()
        ObjectTreeView.EndUpdate()

    End Sub
    Private Function AddDataTreeNode(Of T As SellaVia.Common.IComposite(Of T))(ByVal ParentNode As DataTreeNode(Of T), ByVal NewElement As T) As DataTreeNode(Of T)
        Dim NodeIndex As Integer
        Dim Node As DataTreeNode(Of T) = Nothing

        ' Nothing entries in a List are skipped without a node; callers ignore the returned value.
        If NewElement Is Nothing Then
            Return Nothing
        End If

        NodeIndex = ParentNode.Nodes.Add(New DataTreeNode(Of T)(NewElement.ToString()))
        Node = DirectCast(ParentNode.Nodes(NodeIndex), DataTreeNode(Of T))
        Node.NodeDataElement = NewElement
        'This method have to be called by COMPOSITE PATTERN MODEL classes
        'or iterate on list
        If NewElement.List IsNot Nothing Then
            For i As Integer = 0 To NewElement.List.Count - 1
                Me.AddDataTreeNode(Node, NewElement.List(i))
            Next
        End If

        Return Node
    End Function
    Private Sub ObjectTreeView_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ObjectTreeView.AfterSelect
        ' Selected nodes are DataTreeNode(Of T) for some T not known here, so the property is
        ' found by name; a node without it leaves the grid unchanged.
        Dim Props() As System.Reflection.PropertyInfo = ObjectTreeView.SelectedNode.GetType().GetProperties()

        For Each Prop As System.Reflection.PropertyInfo In Props
            If Prop.Name = "NodeDataElement" Then
                PropertyGrid1.SelectedObject = Prop.GetValue(ObjectTreeView.SelectedNode, Nothing)
                Exit For
            End If
        Next

    End Sub

End Class
