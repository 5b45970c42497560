Imports SellaVia.Common

Public Class CompositeViewTests
    ''' <summary>
    ''' A minimal IComposite whose ToString gives the name that the tree is expected to show.
    ''' </summary>
    Private Class Part
        Implements IComposite(Of Part)
        Private _Name As String
        Private _List As List(Of Part)

        Public Sub New(ByVal Name As String, ByVal List As List(Of Part))
            _Name = Name
            _List = List
        End Sub
        Public ReadOnly Property List() As List(Of Part) Implements IComposite(Of Part).List
            Get
                Return _List
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return _Name
        End Function
    End Class

    <Fact>
    Public Sub DisplayShowsEveryElementAndSelectionFillsTheGrid()
        Dim leaf As New Part("a1", Nothing)
        ' a's list holds a Nothing entry, and the test expects only a1 under a, so Display must
        ' skip Nothing children.
        Dim a As New Part("a", New List(Of Part) From {leaf, Nothing})
        ' b has an empty list rather than Nothing, and it is expected to appear with no child
        ' nodes.
        Dim root As New Part("root", New List(Of Part) From {a, New Part("b", New List(Of Part))})
        Dim view As New CompositeView
        view.Display(root)
        Try
            ' The controls are looked up by name, with True searching nested child controls too.
            Dim tree As TreeView = DirectCast(view.Controls.Find("ObjectTreeView", True)(0), TreeView)
            Dim grid As PropertyGrid = DirectCast(view.Controls.Find("PropertyGrid1", True)(0), PropertyGrid)
            Assert.Equal("root", tree.Nodes(0).Text)
            Assert.Equal({"a", "b"}, tree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal("a1", tree.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode).Single.Text)

            tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
            ' Assert.Same requires the grid to show the element itself, not a copy or wrapper.
            Assert.Same(leaf, grid.SelectedObject)
            tree.SelectedNode = tree.Nodes(0)
            Assert.Same(root, grid.SelectedObject)

            Assert.Equal(DockStyle.Fill, tree.Dock)
            Assert.Equal("Composite View", view.Text)

            ' A second Display must replace the tree: only "lone" remains, and its Nothing list
            ' gives it no children.
            view.Display(New Part("lone", Nothing))
            Assert.Equal("lone", tree.Nodes.Cast(Of TreeNode).Single.Text)
            Assert.Empty(tree.Nodes(0).Nodes)
        Finally
            ' Finally closes the view even when an assertion fails.
            view.Close()
        End Try
    End Sub
End Class
