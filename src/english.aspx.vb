' Renders the menu table as nested HTML lists into divmenu, on the page's first request only.
' drawMenu walks the visible rows whose parentid is 0 and appends one list item for each. It then
' hands any row that has visible children to getchildes, which descends recursively, depth-first.
' Every tag is concatenated onto divmenu.InnerHtml, so the order of the appends is the order of
' the resulting markup. Queries use the connection string held in Module1's conn.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports dynamicmenu.Module1
Partial Public Class english
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Replaced by a new adapter at each call before filling, so getchildes overwriting it does not
    ''' affect drawMenu's next iteration.
    ''' </summary>
    Dim sqladp As New SqlDataAdapter
    Dim str As String
    Dim ds As New DataSet
    Dim str1 As String
    Dim managerid As Integer
    Shared msg As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load



        ' The menu is read from the database only on the initial request, never on postbacks.
        If Not IsPostBack Then
            drawMenu()
        End If
    End Sub


    Sub drawMenu()

        str = "select id , name , parentid , path from menu  where parentid=0 and visible is null"
        sqladp = New SqlDataAdapter(str, conn)
        sqladp.Fill(ds, "items")

        Me.divmenu.InnerHtml = "<ul dir=ltr id=mainmenu>"
        Dim i As Integer
        Dim div_cont As HtmlGenericControl

        For i = 0 To ds.Tables("items").Rows.Count - 1


            str = "select id , name , parentid , path from menu  where  visible is null and parentid=@parentid"

            sqladp = New SqlDataAdapter(str, conn)
            ' This query serves only to test for visible children; getchildes repeats it to write
            ' them out.
            sqladp.SelectCommand.Parameters.Add(New SqlParameter("@parentid", ds.Tables("items").Rows(i)("id")))
            sqladp.Fill(ds, "child")

            If ds.Tables("child").Rows.Count > 0 Then
                ' Parents at the top level get href "#", and their stored path is ignored.
                div_cont = Me.divmenu
                div_cont.InnerHtml = div_cont.InnerHtml & _
                              "<li><a href=""#"">" & ds.Tables("items").Rows(i)("name") & "</a></li>"

                getchildes(ds.Tables("items").Rows(i)("id"))
            Else
                div_cont = Me.divmenu
                div_cont.InnerHtml = div_cont.InnerHtml & _
                              "<li><a href=""" & menuhref(ds.Tables("items").Rows(i)("path")) & """>" & ds.Tables("items").Rows(i)("name") & "</a></li>"
            End If


            ' Without this removal, the next Fill would append to the existing "child" table, and
            ' the count would include earlier items' children.
            ds.Tables.Remove("child")
        Next
        div_cont = Me.divmenu
        div_cont.InnerHtml = div_cont.InnerHtml & "</ul>"
    End Sub

    ''' <summary>
    ''' Emits one &lt;ul&gt; per parent with visible children, links each child via menuhref, and
    ''' calls itself on that child before continuing, so recursion stops only when a query returns
    ''' no rows.
    ''' </summary>
    Sub getchildes(ByRef x As Integer)


        str = "select id , name , parentid , path from menu  where  visible is null and parentid=@parentid"


        sqladp = New SqlDataAdapter(str, conn)
        sqladp.SelectCommand.Parameters.Add("@parentid", SqlDbType.Int).Value = x

        ' Each call has its own dataset, so a nested call leaves this loop's rows intact.
        Dim dsl As New DataSet("ds")
        sqladp.Fill(dsl, "subitems")
        Dim i As Integer

        If Not dsl.Tables("subitems").Rows.Count = 0 Then
            Dim div_cont As HtmlGenericControl
            div_cont = Me.divmenu
            div_cont.InnerHtml = div_cont.InnerHtml & _
                              "<ul>"

            For i = 0 To dsl.Tables("subitems").Rows.Count - 1


                div_cont = Me.divmenu
                div_cont.InnerHtml = div_cont.InnerHtml & _
                           "<li><a href=""" & menuhref(dsl.Tables("subitems").Rows(i)("path")) & """>" & dsl.Tables("subitems").Rows(i)("name") & "</a></li>"

                ' The child's sublist is appended after its </li>, not inside it, e.g.
                ' <li>7</li><ul><li>9</li></ul>.
                getchildes(dsl.Tables("subitems").Rows(i)("id"))
            Next


            div_cont = Me.divmenu
            div_cont.InnerHtml = div_cont.InnerHtml & _
                          "</ul>"
        End If

    End Sub
End Class
