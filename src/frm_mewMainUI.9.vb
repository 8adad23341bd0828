Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar

Partial Public Class frm_mewMainUI
    Inherits System.Windows.Forms.Form

    Private Sub buildProjectTree(ByVal projects As List(Of List(Of String)), ByVal isSearch As Boolean)
        Throw New NotImplementedException()
    End Sub

    Private Sub KN_Tree_BeforeExpand(ByVal sender As Object, ByVal e As AdvTreeNodeCancelEventArgs)
        Throw New NotImplementedException()
    End Sub

    Private Function dummyTag() As Node
        Throw New NotImplementedException()
    End Function

    Private Sub orderSubNodes(ByVal parent As Node)
        Throw New NotImplementedException()
    End Sub

    Private Sub clauseNodeMouseDown(ByVal sender As Object, ByVal e As EventArgs)
        Throw New NotImplementedException()
    End Sub

    Private Sub clauseUserNodeMouseDown(ByVal sender As Object, ByVal e As EventArgs)
        Throw New NotImplementedException()
    End Sub

    Private Sub KNTagNodeClick(ByVal sender As Object, ByVal e As EventArgs)
        Throw New NotImplementedException()
    End Sub

End Class
