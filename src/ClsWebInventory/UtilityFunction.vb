Imports MySql.Data.MySqlClient
Imports POSMySQL

Namespace ClsWebInventory
    ''' <summary>
    ''' Both patterns default to two decimals with thousands separators, so 1234.5 prints as
    ''' 1,234.50; they stay in force when the property table has no row.
    ''' </summary>
    Public Class FormatClass
        Public MaterialQtyFormat As String = "#,##0.00"
        Public CurrencyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction
        ''รูปแบบตัวเลขจากตาราง property
        Public Sub FormatParam(ByRef formatObject As FormatClass, ByVal langID As Integer, ByVal objCnn As MySqlConnection)
            Dim dt As DataTable = New CDBUtil().List("SELECT MaterialQtyFormat, CurrencyFormat FROM property", objCnn)
            ' Only the first property row is read; with no rows the caller's object keeps whatever
            ' patterns it already had.
            If dt.Rows.Count > 0 Then
                formatObject.MaterialQtyFormat = dt.Rows(0)("MaterialQtyFormat")
                formatObject.CurrencyFormat = dt.Rows(0)("CurrencyFormat")
            End If
        End Sub
    End Class
End Namespace
