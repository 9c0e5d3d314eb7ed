''' <summary>
''' The parts tree: choosing parts, naming their files, and finding the nodes that Create builds.
''' </summary>
Public Class TreeTests
    Private Shared Function Node(ByVal title As String, ByVal name As String, ParamArray children() As CTreeNode) As CTreeNode
        Dim n As New CTreeNode With {.Title = title, .Text = title, .Name = name}
        n.Children.AddRange(children)
        Return n
    End Function

    ''' <summary>
    ''' The bundle part of the tree as BuildTreeView makes it.
    ''' </summary>
    Private Shared Function BuildTree() As CTreeNode
        Return Node("Exchanger assembly, exchanger.iam", "EXASM",
                    Node("Bundle details assembly, bundle details.iam", "BDASM",
                         Node("Front tubesheet, front tubesheet.ipt", "FRONTTS",
                              Node("Create tube holes", "FRONTTSOPT")),
                         Node("Bundle, bundle.iam", "BUNDLE"),
                         Node("Baffles, baffles.iam", "BAFFLES",
                              Node("Create tube holes", "BAFFLESOPT"))))
    End Function

    <Fact>
    Public Sub SelectAllButTubesLeavesTubeHolesAndBundleOut()
        Dim root As CTreeNode = BuildTree()
        root.SelectAllButTubes(True)
        For Each name As String In {"EXASM", "BDASM", "FRONTTS", "BAFFLES"}
            Assert.True(root.GetTreeNodeByName(name).IsSelected, name)
        Next
        For Each name As String In {"FRONTTSOPT", "BUNDLE", "BAFFLESOPT"}
            Assert.False(root.GetTreeNodeByName(name).IsSelected, name)
        Next
        Assert.True(root.IsExistedSelected())

        root.SelectAll(False)
        For Each name As String In {"EXASM", "BDASM", "FRONTTS", "FRONTTSOPT", "BUNDLE", "BAFFLES", "BAFFLESOPT"}
            Assert.False(root.GetTreeNodeByName(name).IsSelected, name)
        Next
        Assert.False(root.IsExistedSelected())

        ' A selection deep in the tree is seen from the root.
        root.GetTreeNodeByName("BAFFLESOPT").IsSelected = True
        Assert.True(root.IsExistedSelected())

        ' A node with no text, above the tree, is selected like any other and the pass goes on.
        Dim bare As New CTreeNode With {.Name = "TOP"}
        bare.Children.Add(BuildTree())
        bare.SelectAllButTubes(True)
        Assert.True(bare.IsSelected)
        Assert.True(bare.GetTreeNodeByName("FRONTTS").IsSelected)
        Assert.False(bare.GetTreeNodeByName("BUNDLE").IsSelected)
    End Sub

    <Fact>
    Public Sub UpdateTextLabelsEveryDescendantWithItsFile()
        Dim root As CTreeNode = BuildTree()
        root.UpdateText("E101")
        Assert.Equal("Exchanger assembly, exchanger.iam", root.Text)
        Assert.Equal("Bundle details assembly (file: E101 bundle details.iam)", root.GetTreeNodeByName("BDASM").Text)
        Assert.Equal("Front tubesheet (file: E101 front tubesheet.ipt)", root.GetTreeNodeByName("FRONTTS").Text)
        Assert.Equal("Create tube holes", root.GetTreeNodeByName("FRONTTSOPT").Text)
        ' A bundle relabelled this way is still left out by "Select all but tubes".
        root.SelectAllButTubes(True)
        Assert.False(root.GetTreeNodeByName("BUNDLE").IsSelected)

        ' A view told of a new title reads the new one.
        Dim node As CTreeNode = root.GetTreeNodeByName("FRONTTS")
        Dim seen As String = Nothing
        AddHandler node.PropertyChanged, Sub(sender, e) seen = node.Title
        node.Title = "Rear tubesheet, rear tubesheet.ipt"
        Assert.Equal("Rear tubesheet, rear tubesheet.ipt", seen)
    End Sub

    <Fact>
    Public Sub GetTreeNodeByNameSearchesDepthFirstIgnoringCase()
        Dim root As CTreeNode = BuildTree()
        Assert.Same(root, root.GetTreeNodeByName("exasm"))
        Assert.Equal("FRONTTSOPT", root.GetTreeNodeByName("FrontTsOpt").Name)
        Assert.Null(root.GetTreeNodeByName("SHASM"))

        ' Depth first: a match deep in an earlier branch comes before one in a later branch.
        Dim deep As CTreeNode = Node("Deep", "TWIN")
        Dim shallow As CTreeNode = Node("Shallow", "TWIN")
        Dim tree As CTreeNode = Node("Root", "ROOT", Node("A", "A", Node("B", "B", deep)), shallow)
        Assert.Same(deep, tree.GetTreeNodeByName("twin"))

        ' A node with no name ends the search, so what lies below it is not found.
        Dim hidden As CTreeNode = Node("Root", "ROOT", Node("Unnamed", Nothing, Node("Inner", "INNER")))
        Assert.Null(hidden.GetTreeNodeByName("INNER"))
    End Sub
End Class
