Imports System.Xml

''' <summary>
''' The favourites tree: folders (images 0 and 1) hold bookmarks (image 2) whose Tag is the
''' stream URL. It is kept as an XML file of folder and bookmark elements.
''' </summary>
Public Class CFavTree
    Inherits TreeView

    Private Const FOLDER_IMAGE As Integer = 0
    Private Const OPEN_FOLDER_IMAGE As Integer = 1
    Private Const BOOKMARK_IMAGE As Integer = 2

    Private Shared Function is_folder(ByVal node_obj As TreeNode) As Boolean
        Return node_obj.ImageIndex <> BOOKMARK_IMAGE
    End Function

    ''' <summary>
    ''' Puts the node into a target folder, or after a target bookmark in the bookmark's folder, or
    ''' at the end of the top level when there is no target.
    ''' </summary>
    Public Sub InsertNode(ByVal node_obj As TreeNode, ByVal target_obj As TreeNode)
        If target_obj Is Nothing Then
            Nodes.Add(node_obj)
        ElseIf is_folder(target_obj) Then
            target_obj.Nodes.Add(node_obj)
            target_obj.Expand()
        ElseIf target_obj.Parent Is Nothing Then
            Nodes.Insert(target_obj.Index + 1, node_obj)
        Else
            target_obj.Parent.Nodes.Insert(target_obj.Index + 1, node_obj)
        End If
    End Sub

    ''' <summary>Replaces the tree with the file's; throws when the file cannot be read.</summary>
    Public Sub LoadFromXml(ByVal path_str As String)
        Dim doc_obj As New XmlDocument

        doc_obj.Load(path_str)
        BeginUpdate()
        Try
            Nodes.Clear()
            load_nodes(doc_obj.DocumentElement, Nodes)
        Finally
            EndUpdate()
        End Try
    End Sub

    Private Shared Sub load_nodes(ByVal parent_elm As XmlElement, ByVal nodes_col As TreeNodeCollection)
        For Each child_elm As XmlElement In parent_elm.SelectNodes("folder|bookmark")
            Dim node_obj As TreeNode
            If child_elm.Name = "folder" Then
                node_obj = New TreeNode(child_elm.GetAttribute("name"), FOLDER_IMAGE, OPEN_FOLDER_IMAGE)
                load_nodes(child_elm, node_obj.Nodes)
            Else
                node_obj = New TreeNode(child_elm.GetAttribute("name"), BOOKMARK_IMAGE, BOOKMARK_IMAGE)
                node_obj.Tag = child_elm.GetAttribute("url")
            End If
            nodes_col.Add(node_obj)
        Next
    End Sub

    ''' <summary>Writes the tree to the file; throws when the file cannot be written.</summary>
    Public Sub SaveToXml(ByVal path_str As String)
        Dim doc_obj As New XmlDocument

        doc_obj.AppendChild(doc_obj.CreateElement("favorites"))
        save_nodes(Nodes, doc_obj.DocumentElement)
        doc_obj.Save(path_str)
    End Sub

    Private Shared Sub save_nodes(ByVal nodes_col As TreeNodeCollection, ByVal parent_elm As XmlElement)
        For Each node_obj As TreeNode In nodes_col
            Dim child_elm As XmlElement = parent_elm.OwnerDocument.CreateElement(IIf(is_folder(node_obj), "folder", "bookmark"))
            child_elm.SetAttribute("name", node_obj.Text)
            If is_folder(node_obj) Then
                save_nodes(node_obj.Nodes, child_elm)
            Else
                child_elm.SetAttribute("url", CStr(node_obj.Tag))
            End If
            parent_elm.AppendChild(child_elm)
        Next
    End Sub

End Class
