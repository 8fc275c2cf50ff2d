Imports System.Data.SqlClient
Module Module1
    ''' <summary>
    ''' Connection string for every menu query on both pages. It must be set before either page
    ''' loads.
    ''' </summary>
    Public conn As String
End Module
