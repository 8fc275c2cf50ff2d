Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Web.UI.WebControls
Imports TreeNode = Microsoft.Web.UI.WebControls.TreeNode
Imports System.Data
Imports System.Data.SqlDbType
Imports System.Web.HttpServerUtility
Imports System.Data.SqlClient

''' <summary>
''' Manages a menu kept in the menu table, shown as a tree. On the first request it builds TreeView1
''' under a root node with ID 0 and places each row by its dotted key. Its buttons add, hide or show
''' items under the selected node. Each row's key is the tree index of its node, so add strips the
''' key's last segment to find the parent, and add_node builds a new key from the selected index and
''' the child's position. The methods share class-level DataSet, adapter, command and connection
''' fields, and the hide and show handlers redirect back to the page so the tree is rebuilt from the
''' table.
''' </summary>
Public Class MenuAdmin
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lbmngmb As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lbadddept As System.Web.UI.WebControls.LinkButton
    Protected WithEvents folder As System.Web.UI.WebControls.TextBox
    Protected WithEvents msg2 As System.Web.UI.WebControls.Label
    Protected WithEvents TreeView2 As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Holds the parent node that add last looked up; add overwrites it on every call.
    ''' </summary>
    Dim temp As New TreeNode

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Dim xxx As Integer = 0
    Dim dr As System.IO.Directory
    Dim str1, fpath As String
    Dim sqladp As New System.Data.SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Shared by get_mains, get_subs and btadd_Click, which each fill their own named table
    ''' ("depts", "subs", "check") into it.
    ''' </summary>
    Dim ds As New System.Data.DataSet
    ''' <summary>
    ''' Class-level loop counters: get_mains and btadd_Click loop with i, and get_subs loops with k.
    ''' </summary>
    Dim i, j, k As Integer
    Dim path, key, index, parentid As String
    ''' <summary>
    ''' Reused by add_node, bth_Click and btv_Click; each one assigns dbconn, opens it before its
    ''' Try and closes it in Finally.
    ''' </summary>
    Dim sqlcmd As New SqlClient.SqlCommand
    Dim dbconn As New SqlClient.SqlConnection(conn)
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label

    Enum MessageBoxOptions
        DefaultDesktopOnly = 0
    End Enum

    ''' <summary>
    ''' The tree is built only on the first request; on postbacks the handlers rely on the TreeView
    ''' keeping its own nodes and selection.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then
            msg2.Text = ""
            Label1.Text = ""
            TreeView1.Font.Bold = True
            TreeView1.Font.Size = FontUnit.Medium
            TreeView1.ForeColor = System.Drawing.Color.Blue
            'get main category
            get_mains()
            'get sub_categories
            get_subs()
            ' Keeps the root "Menu" node expanded so the top-level items show on load.
            TreeView1.Nodes.Item(0).Expandable = ExpandableValue.Always
            TreeView1.Nodes(0).Expanded = True

        End If
    End Sub
    ''' <summary>
    ''' Must run before get_subs, because the nodes that add looks up by index must already exist.
    ''' </summary>
    Public Sub get_mains()
        Dim node As New TreeNode
        Dim child As TreeNode
        node.Text = "Menu"
        ' ID 0 marks the root; add_node stores it as parentid for items created directly under it.
        node.ID = 0
        TreeView1.Nodes.Add(node)

        str1 = "select id,name from menu where parentid is  null  order by [key] asc"
        sqladp = New SqlClient.SqlDataAdapter(str1, conn)
        sqladp.Fill(ds, "depts")
        For i = 0 To ds.Tables("depts").Rows.Count - 1
            child = New TreeNode
            child.ID = ds.Tables("depts").Rows(i)(0)
            child.Text = ds.Tables("depts").Rows(i)(1)
            node.Nodes.Add(child)
        Next
    End Sub
    ''' <summary>
    ''' Rows come sorted by parentid and then by key length, so within each parent a shorter key
    ''' such as "0.2" comes before "0.2.1". add needs the parent node to exist already when a child
    ''' is placed.
    ''' </summary>
    Public Sub get_subs()

        str1 = "select [key],name,id from menu where parentid is not null   ORDER BY parentid, len([key]),[key]"
        sqladp = New SqlClient.SqlDataAdapter(str1, conn)
        sqladp.Fill(ds, "subs")
        ' With no child rows there is nothing to place, and the root keeps only the items from
        ' get_mains.
        If ds.Tables("subs").Rows.Count = 0 Then Exit Sub
        Dim node As TreeNode
        For k = 0 To ds.Tables("subs").Rows.Count - 1
            node = New TreeNode
            node.ID = ds.Tables("subs").Rows(k)("id")
            node.Text = ds.Tables("subs").Rows(k)(1)

            Call add(ds.Tables("subs").Rows(k)(0), node)
        Next


    End Sub

    ''' <summary>
    ''' Precondition: s contains a dot. Without one, LastIndexOf returns -1 and Substring throws.
    ''' Example: "0.2.1" gives pos 3 and parent index "0.2", which is the third child of the first
    ''' child of the root. The node is then appended at the end of that parent's children.
    ''' </summary>
    Public Sub add(ByVal s As String, ByVal node As TreeNode)
        Dim pos As Integer
        pos = s.LastIndexOf(".")
        s = s.Substring(0, pos)
        temp = TreeView1.GetNodeFromIndex(s)

        temp.Nodes.Add(node)
    End Sub

#Region " ADDITION OF MENU (folder)"

    Public Sub add_node()
        'this code will add new folder to selected node
        'test for key and add value for it.
        Dim value As String
        Dim parentid As Integer

        Dim node As New TreeNode
        node.Text = txtname.Text
        ' Dotted index of the selected node, for example "0.2". It becomes the prefix of the new
        ' key.
        Dim index As String = TreeView1.SelectedNodeIndex
        Dim parentnode As TreeNode
        parentnode = TreeView1.GetNodeFromIndex(index)
        parentnode.Nodes.Add(node)

        parentnode.Expanded = True
        'set NODE to PARENTID
        value = parentnode.Nodes.Count
        Dim keyvalue As String
        ' In VB, - binds tighter than &, so the subtraction runs first. With index "0.2" and value
        ' "3" this gives "0.2.2", the index the node now has.
        keyvalue = index & "." & value - 1
        parentid = parentnode.ID    'check it whether or not it is id
        sqlcmd.Connection = dbconn
        sqlcmd.Connection.Open()
        Try
            ' The fifth column is inserted as null. The hide and show handlers later change a
            ' visible column.
            sqlcmd.CommandText = "insert into menu values(@key,@name,@parentid,@url,null)"
            sqlcmd.Parameters.Clear()
            sqlcmd.Parameters.Add(New SqlParameter("@key", keyvalue))
            sqlcmd.Parameters.Add(New SqlParameter("@name", txtname.Text))
            sqlcmd.Parameters.Add(New SqlParameter("@parentid", parentid))
            sqlcmd.Parameters.Add(New SqlParameter("@url", txturl.Text))
            sqlcmd.ExecuteNonQuery()
            sqlcmd.Parameters.Clear()
            'the id of this connection's insert, not of one that another request made since
            sqlcmd.CommandText = "select @@identity"
            ' Gives the new node its database ID right away, so items added under it in the same
            ' session get the correct parentid.
            node.ID = sqlcmd.ExecuteScalar()
        Finally
            sqlcmd.Connection.Close()
        End Try
        txtname.Text = ""

    End Sub


    Private Sub btadd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btadd.Click
        'add new folder in selected folder
        msg2.Text = ""

        ' Thirteen single-character strings (indexes 0 to 12), each tested against the name below.
        Dim s(12) As String

        s(0) = "'"
        s(1) = """"
        s(2) = "|"
        s(3) = "/"
        s(4) = "\"
        s(5) = ">"
        s(6) = "<"
        s(7) = ":"
        s(8) = "?"
        s(9) = "*"
        s(10) = "&"
        s(11) = "%"
        s(12) = "+"

        For i = 0 To 12

            ' CType turns the one-character string into a Char array, so IndexOfAny finds any
            ' occurrence of that character.
            If txtname.Text.IndexOfAny(CType(s(i), Char())) <> -1 Then
                msg2.Text = "menu name canot contain |,<,>,:,?,*,%,&,+,',/,\,"""
                Exit Sub

            Else : msg2.Text = ""
            End If


        Next
        msg2.Text = ""

        ' Runs after the character check, so an empty name reaches this point and is rejected
        ' here.
        If txtname.Text = "" Then
            msg2.Text = " Please specify menu item name"
            Exit Sub
        End If


        Label1.Text = ""
        str1 = "select * from menu where name=@name and parentid=@parentid"
        sqladp = New SqlClient.SqlDataAdapter(str1, conn)
        sqladp.SelectCommand.Parameters.Add(New SqlParameter("@name", txtname.Text))
        ' Uses the selected node's ID as the parent: 0 for the root, otherwise the row's id.
        sqladp.SelectCommand.Parameters.Add(New SqlParameter("@parentid", TreeView1.GetNodeFromIndex(TreeView1.SelectedNodeIndex).ID))
        sqladp.Fill(ds, "check")
        If ds.Tables("check").Rows.Count > 0 Then
            msg2.Text = "this subitem already exist, please type another name"
            ' Dropping the table lets a later Fill of "check" on the same DataSet start empty.
            ds.Tables.Remove("check")
            Exit Sub
        Else : add_node()
        End If
    End Sub

#End Region

    Private Sub bth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bth.Click
        'hise selected item and its subitmas

        Dim id As Integer
        Dim node As New TreeNode

        node = TreeView1.GetNodeFromIndex(TreeView1.SelectedNodeIndex)

        ' "0" is the root index. The root has no row in the table, so there is nothing to update.
        If TreeView1.SelectedNodeIndex = "0" Then
            msg2.Text = "You can set subitems only"
            Exit Sub
        End If
        sqlcmd.Connection = dbconn
        sqlcmd.Connection.Open()
        Try
            id = CType(TreeView1.GetNodeFromIndex(TreeView1.SelectedNodeIndex).ID, Integer)
            ' Touches only direct children, meaning rows whose parentid is this id. Deeper
            ' descendants keep their current value.
            sqlcmd.CommandText = "update  menu  set visible='false' where parentid =" & id & ""
            sqlcmd.ExecuteNonQuery()

            sqlcmd.CommandText = "update  menu  set visible='false'   where id =" & id & ""
            sqlcmd.ExecuteNonQuery()
        Finally
            sqlcmd.Connection.Close()
        End Try
        msg2.Text = "Done Successfully..."
        ' Redirecting starts a fresh request, so Page_Load rebuilds the tree from the updated
        ' table.
        Response.Redirect("menuadmin.aspx")
    End Sub

    Private Sub btv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btv.Click
        'show selected item and its subitmas

        Dim id As Integer
        Dim node As New TreeNode

        node = TreeView1.GetNodeFromIndex(TreeView1.SelectedNodeIndex)

        If TreeView1.SelectedNodeIndex = "0" Then
            msg2.Text = "You can set subitems only"
            Exit Sub
        End If
        sqlcmd.Connection = dbconn
        sqlcmd.Connection.Open()
        Try
            id = CType(TreeView1.GetNodeFromIndex(TreeView1.SelectedNodeIndex).ID, Integer)
            ' Reverses bth_Click: the same two updates, but visible is set to null for the direct
            ' children and the item itself.
            sqlcmd.CommandText = "update  menu  set visible=null where parentid =" & id & ""
            sqlcmd.ExecuteNonQuery()

            sqlcmd.CommandText = "update  menu  set visible=null   where id =" & id & ""
            sqlcmd.ExecuteNonQuery()
        Finally
            sqlcmd.Connection.Close()
        End Try
        msg2.Text = "Done Successfully..."
        Response.Redirect("menuadmin.aspx")
    End Sub


    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents btadd As System.Web.UI.WebControls.Button
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents txturl As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtname As System.Web.UI.WebControls.TextBox
    Protected WithEvents bth As System.Web.UI.WebControls.Button
    Protected WithEvents btv As System.Web.UI.WebControls.Button
    Protected WithEvents TreeView1 As Microsoft.Web.UI.WebControls.TreeView

End Class
