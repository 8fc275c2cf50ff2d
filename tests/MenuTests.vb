Imports System.Net.Http
Imports Xunit

<Collection("site")>
Public Class MenuTests
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
        site.Sql("delete from menu")
    End Sub

    Private Function Menu(Optional page As String = "english.aspx") As String
        Return New HttpClient().GetStringAsync(site.Url(page)).Result
    End Function

    <Theory>
    <InlineData("english.aspx", "<html lang=""en"">")>
    <InlineData("arabic.aspx", "<html dir=""rtl"" lang=""ar"">")>
    Public Sub PageNestsTheVisibleItems(page As String, html As String)
        site.AddMenu()
        Dim text As String = Menu(page)
        Assert.Contains(html, text)
        Assert.Contains("<div id=""divmenu""><ul dir=ltr id=mainmenu><li><a href=""home.aspx?a=1&amp;b=2"">Home</a></li><li><a href=""#"">About</a></li>" &
                        "<ul><li><a href=""team.aspx"">Team</a></li><ul><li><a href=""alice.aspx?a=1&amp;b=2"">Alice</a></li></ul></ul></ul></div>", text)
    End Sub

    <Fact>
    Public Sub TreeHoldsEveryItemUnderItsParentByKey()
        site.AddMenu()
        Assert.Equal("<ul><li>Menu<ul><li>Home</li><li>About<ul><li>Team<ul><li>Alice</li></ul></li><li>Old</li></ul></li></ul></li></ul>",
                     New Browser().Tree())
    End Sub

    <Fact>
    Public Sub AddPutsItemsUnderTheSelectedNode()
        Dim browser As New Browser
        browser.Post("txtname", "Home", "txturl", "home.aspx", "btadd", "Add")
        browser.SelectNode("0.0")
        browser.Post("txtname", "News", "txturl", "news.aspx", "btadd", "Add")
        Dim home As String = site.Sql("select id from menu where name = 'Home'")(0)
        Assert.Equal({"0.0|Home|0|home.aspx|", "0.0.0|News|" & home & "|news.aspx|"},
                     site.Sql("select [key], name, parentid, path, visible from menu order by id"))
        Assert.Equal("<ul><li>Menu<ul><li>Home<ul><li>News</li></ul></li></ul></li></ul>", browser.Tree())
        Assert.Contains("<li><a href=""#"">Home</a></li><ul><li><a href=""news.aspx"">News</a></li></ul>", Menu())
    End Sub

    <Fact>
    Public Sub HideTakesTheItemAndItsChildrenOffTheMenu()
        site.AddMenu()
        Dim browser As New Browser
        browser.SelectNode("0.1")
        browser.Post("bth", "Hide")
        Assert.Equal({"1|", "2|false", "3|false", "4|", "5|false"}, site.Sql("select id, visible from menu order by id"))
        Assert.DoesNotContain("About", Menu())
        Assert.Contains("<li>About<ul><li>Team", browser.Tree())
    End Sub

    <Fact>
    Public Sub ShowPutsTheItemAndItsChildrenBack()
        site.AddMenu()
        site.Sql("update menu set visible = 'false' where id in (2, 3)")
        Dim browser As New Browser
        browser.SelectNode("0.1")
        browser.Post("btv", "Show")
        Assert.Equal({"1|", "2|", "3|", "4|", "5|"}, site.Sql("select id, visible from menu order by id"))
        Assert.Contains("<li><a href=""#"">About</a></li><ul><li><a href=""team.aspx"">Team</a></li>", Menu())
    End Sub

    <Fact>
    Public Sub PageRefusesBadNamesAndTheRoot()
        site.AddMenu()
        Dim browser As New Browser
        For Each name As String In {"a'b", "a""b", "a|b", "a/b", "a\b", "a>b", "a<b", "a:b", "a?b", "a*b", "a&b", "a%b", "a+b"}
            browser.Post("txtname", name, "txturl", "x.aspx", "btadd", "Add")
            Assert.StartsWith("menu name canot contain", browser.Message())
        Next
        browser.Post("txtname", "", "txturl", "x.aspx", "btadd", "Add")
        Assert.Equal(" Please specify menu item name", browser.Message())
        browser.Post("txtname", "About", "txturl", "x.aspx", "btadd", "Add")
        Assert.Equal("this subitem already exist, please type another name", browser.Message())
        browser.Post("bth", "Hide")
        Assert.Equal("You can set subitems only", browser.Message())
        browser.Post("btv", "Show")
        Assert.Equal("You can set subitems only", browser.Message())
        Assert.Equal({"5"}, site.Sql("select count(*) from menu where visible is null or id = 5"))
    End Sub
End Class
