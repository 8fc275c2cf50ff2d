' Stand-in for the TreeView of Microsoft's IE Web Controls, which no registry serves. It holds only
' the members that menuadmin.aspx.vb calls. A node's index is its path of positions from the top
' ("0", "0.2", "0.2.1"); every node is drawn nested, its text a postback link that selects it.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Enum ExpandableValue
    Always
End Enum

Public Class TreeNode
    Public Property Text As String
    Public Property ID As String
    Public Property Expanded As Boolean
    Public Property Expandable As ExpandableValue
    Public ReadOnly Property Nodes As New List(Of TreeNode)
End Class

Public Class TreeView
    Inherits WebControl
    Implements IPostBackEventHandler

    Public ReadOnly Property Nodes As New List(Of TreeNode)

    Public Property SelectedNodeIndex As String
        Get
            Return If(CStr(ViewState("selected")), "0")
        End Get
        Set(value As String)
            ViewState("selected") = value
        End Set
    End Property

    Public Function GetNodeFromIndex(index As String) As TreeNode
        Dim list As List(Of TreeNode) = Nodes
        Dim node As TreeNode = Nothing
        For Each position As String In index.Split("."c)
            node = list(CInt(position))
            list = node.Nodes
        Next
        Return node
    End Function

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        SelectedNodeIndex = eventArgument
    End Sub

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        RenderNodes(writer, Nodes, "")
    End Sub

    Private Sub RenderNodes(writer As HtmlTextWriter, list As List(Of TreeNode), prefix As String)
        writer.Write("<ul>")
        For i As Integer = 0 To list.Count - 1
            Dim index As String = prefix & i
            writer.Write("<li><a href=""" & HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(Me, index)) & """")
            If index = SelectedNodeIndex Then writer.Write(" class=""selected"" style=""background-color:yellow""")
            writer.Write(">" & HttpUtility.HtmlEncode(list(i).Text) & "</a>")
            If list(i).Nodes.Count > 0 Then RenderNodes(writer, list(i).Nodes, index & ".")
            writer.Write("</li>")
        Next
        writer.Write("</ul>")
    End Sub

    ' The nodes are kept in view state as arrays of {ID, Text, children}.
    Protected Overrides Function SaveViewState() As Object
        Return New Pair(MyBase.SaveViewState(), SaveNodes(Nodes))
    End Function

    Private Shared Function SaveNodes(list As List(Of TreeNode)) As Object()
        Return list.ConvertAll(Function(n) CObj(New Object() {n.ID, n.Text, SaveNodes(n.Nodes)})).ToArray()
    End Function

    Protected Overrides Sub LoadViewState(savedState As Object)
        Dim state As Pair = CType(savedState, Pair)
        MyBase.LoadViewState(state.First)
        LoadNodes(Nodes, CType(state.Second, Object()))
    End Sub

    Private Shared Sub LoadNodes(list As List(Of TreeNode), saved As Object())
        For Each item As Object() In saved
            Dim node As New TreeNode With {.ID = CStr(item(0)), .Text = CStr(item(1))}
            LoadNodes(node.Nodes, CType(item(2), Object()))
            list.Add(node)
        Next
    End Sub
End Class
