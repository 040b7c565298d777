Imports System.Data
Imports System.Data.SqlClient

Public Class Repository
    Private Function CreateDataSet() As DataSet

    End Function


    Private Function CreateMyTable() As DataTable

    End Function
    ''' <summary>
    ''' With no As clause given, this function's return type is Object.
    ''' </summary>
    Public Function outros()

    End Function
End Class
