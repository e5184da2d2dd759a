Namespace POSInventoryPOROModule
    Public Class ListInventory_Data
        Public InventoryID As Integer
        Public InventoryName As String = ""
    End Class

    ''' <summary>
    ''' Material_GetMaterialByCode fills one of these for each material matching a code, with
    ''' AddAmount set to 1.
    ''' </summary>
    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String = ""
        ''จำนวนที่เสนอสำหรับรายการใหม่
        Public AddAmount As Decimal
    End Class

    ''' <summary>
    ''' One per unit of a material; a line's quantity in smallest units is Amount * UnitSmallRatio /
    ''' UnitLargeRatio, so 2 of a unit with UnitSmallRatio 12 and UnitLargeRatio 1 gives 24.
    ''' </summary>
    Public Class MaterialUnitForDocDetail_Data
        Public UnitLargeID As Integer
        Public UnitLargeName As String = ""
        Public UnitLargeRatio As Decimal
        Public UnitSmallRatio As Decimal
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

    ''จำนวนที่โอน (หน่วยเล็กสุด) มากกว่าสต๊อกปัจจุบัน
    Public Class MaterialTransferAndCurrentAmount_Data
        Public MaterialID As Integer
        Public TransferAmount As Decimal
        Public CurrentAmount As Decimal
    End Class
End Namespace
