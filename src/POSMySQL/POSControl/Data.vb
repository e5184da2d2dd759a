Namespace POSMySQL.POSControl
    ''' <summary>
    ''' Holds a productlevel row, which this code treats as an inventory.
    ''' </summary>
    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String = ""
    End Class

    Public Class PropertyValue_Data
        ''' <summary>
        ''' Stays 0 when the property table has no row.
        ''' </summary>
        Public PrintDefaultCystalOrPrintOtherCystal As Integer
    End Class

    ''' <summary>
    ''' Date lists use Value -1 for the leading "--" item.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Text As String = ""
        Public Value As Integer
    End Class

    Public Class ListItem_Data
        Public Text As String = ""
        Public Value As Integer
    End Class

    Public Class Staff_Data
        Public StaffRoleID As Integer
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
    End Class

    ''' <summary>
    ''' UnitID holds the UnitLargeID, and Amount is counted in that unit, not in smallest units.
    ''' </summary>
    Public Class DocDetail_Data
        Public DocDetailID As Integer
        Public MaterialID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public UnitID As Integer
        Public UnitName As String = ""
        Public Amount As Decimal
    End Class

    ''' <summary>
    ''' A document is keyed by DocumentID and DocumentShopID together. The status values used in the
    ''' code are 0 and 1 (editable), 2 (approved), 3 (also counted in stock) and 99 (cancelled).
    ''' </summary>
    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentTypeName As String = ""
        Public DocumentNumber As String = ""
        ''-1 ยังไม่มีเอกสาร
        Public DocumentStatus As Integer = -1
        Public DocumentDate As Date
        ''Nothing ไม่มีวันครบกำหนด
        Public DueDate As Date
        ''' <summary>
        ''' Source inventory; InsertDocument also stores it as ShopID.
        ''' </summary>
        Public DocumentInventoryID As Integer
        Public DocumentToInventoryID As Integer
        ''รหัสแผนก
        Public InvoiceRef As String = ""
        Public DocumentNote As String = ""
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        ''' <summary>
        ''' Each instance gets its own list, which LoadDocumentDetail fills in DocDetailID order.
        ''' </summary>
        Public DocDetailList As New List(Of DocDetail_Data)
    End Class
End Namespace
