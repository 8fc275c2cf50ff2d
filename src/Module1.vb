Imports System.Data.SqlClient
Module Module1
    ''' <summary>
    ''' Connection string for every menu query on both pages. It must be set before either page
    ''' loads.
    ''' </summary>
    Public conn As String

    ''' <summary>
    ''' A stored menu path as both pages write it into an href: HTML-encoded, so that a quote or an
    ''' ampersand stays part of the address, and "#" in place of a javascript: or vbscript: address.
    ''' </summary>
    Public Function menuhref(ByVal path As Object) As String
        Dim address As String = Convert.ToString(path)
        If System.Text.RegularExpressions.Regex.IsMatch(address.Replace(vbTab, "").Replace(vbCr, "").Replace(vbLf, ""),
                "^[\x00-\x20]*(java|vb)script:", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then Return "#"
        Return System.Web.HttpUtility.HtmlEncode(address)
    End Function
End Module
