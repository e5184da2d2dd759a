Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class Documents
        ''กดได้ครั้งเดียว ปุ่มถูกปิดจนกว่าหน้าจะกลับมา
        Public Shared Sub ClickOnceButton(ByVal page As Page, ByVal button As HtmlButton)
            ' Assigning replaces any onclick already set on the button.
            button.Attributes("onclick") = "this.disabled=true;"
        End Sub

        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Dim statusList As New List(Of ListItem_Data)
            Dim objDB As New CDBUtil
            ' Opens and closes its own connection, so it needs no caller connection.
            Using objCnn As MySqlConnection = objDB.EstablishConnection
                Dim dt As DataTable = objDB.List("SELECT DocumentStatus, DocumentStatusName FROM documentstatus WHERE LangID=@p0 ORDER BY DocumentStatus", objCnn, langID)
                For Each row As DataRow In dt.Rows
                    Dim itm As New ListItem_Data
                    itm.Value = row("DocumentStatus")
                    itm.Text = row("DocumentStatusName")
                    statusList.Add(itm)
                Next
            End Using
            Return statusList
        End Function

        ''สต๊อกของวัตถุดิบในคลัง ณ วันที่ endDate หน่วยเล็กสุด จากเอกสารที่อนุมัติแล้ว
        Public Shared Function CreateDummyCurrentStockByMaterial(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByVal materialID As Integer) As DataTable
            ' Stock is the sum over documents in status 2 or 3 in this inventory dated on or
            ' before endDate. Each line is converted to smallest units and multiplied by its
            ' type's MovementInStock, so 2 of a unit with ratios 12/1 under a type with -1 counts
            ' as -24. The result has at most one row, with the total in qty.
            Return objDB.List("SELECT dd.MaterialID AS productid, SUM(dd.Amount * mu.UnitSmallRatio / mu.UnitLargeRatio * t.MovementInStock) AS qty " &
                "FROM document d INNER JOIN documenttype t ON t.DocumentTypeID=d.DocumentTypeID " &
                "INNER JOIN docdetail dd ON dd.DocumentID=d.DocumentID AND dd.ShopID=d.ShopID " &
                "INNER JOIN materialunit mu ON mu.MaterialID=dd.MaterialID AND mu.UnitLargeID=dd.UnitLargeID " &
                "WHERE d.DocumentStatus IN (2,3) AND t.MovementInStock<>0 AND d.InventoryID=@p0 AND dd.MaterialID=@p1 AND d.DocumentDate<=@p2 " &
                "GROUP BY dd.MaterialID", objCnn, shopID, materialID, endDate.Date)
        End Function
    End Class
End Namespace
