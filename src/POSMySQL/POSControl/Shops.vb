Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    ''' <summary>
    ''' Shared helpers for staff document access, role inventories, property values and date
    ''' drop-down lists.
    ''' </summary>
    Public Class Shops
        ''staffID = 0 ล้างของพนักงานทุกคน
        Public Shared Sub ClearCurrentStaffAccessDocument(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal documentTypeID As Integer)
            ' @p1 appears twice, so a staffID of 0 makes the condition true for every row of the
            ' document type.
            objDB.Execute("DELETE FROM currentstaffaccessdocument WHERE DocumentTypeID=@p0 AND (@p1=0 OR StaffID=@p1)", objCnn, documentTypeID, staffID)
        End Sub

        ''คลังที่ role นี้ทำงานได้
        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef shopList As List(Of Shop_Data), ByRef resultText As String) As Boolean
            ' Passing invID 1 makes GetInventoryView return every inventory of the role;
            ' resultText is set only when none are found.
            shopList = GetInventoryView(objDB, objCnn, 1, staffRoleID)
            If shopList.Count = 0 Then
                resultText = "No inventory for this role"
            End If
            Return shopList.Count > 0
        End Function

        ''คลังสำนักงานใหญ่ (1) เห็นทุกคลังของ role สาขาเห็นเฉพาะคลังตัวเอง
        Public Shared Function GetInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' DISTINCT is needed because a role can be linked to one inventory for several
            ' document types. Any invID other than 1, e.g. 5, gives at most that one inventory and
            ' only if the role is linked to it.
            Dim shopList As New List(Of Shop_Data)
            Dim dt As DataTable = objDB.List("SELECT DISTINCT p.ProductLevelID, p.ProductLevelName FROM productlevel p INNER JOIN staffroleinventory r ON r.InventoryID=p.ProductLevelID " &
                "WHERE p.Deleted=0 AND r.StaffRoleID=@p0 AND (@p1=1 OR p.ProductLevelID=@p1) ORDER BY p.ProductLevelID", objCnn, staffRoleID, invID)
            For Each row As DataRow In dt.Rows
                Dim shop As New Shop_Data
                shop.ProductLevelID = row("ProductLevelID")
                shop.ProductLevelName = row("ProductLevelName")
                shopList.Add(shop)
            Next
            Return shopList
        End Function

        Public Shared Function GetPropertyValue(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection) As PropertyValue_Data
            Dim propertyData As New PropertyValue_Data
            ' Only the first property row is read; with none the value stays 0.
            Dim dt As DataTable = objDB.List("SELECT PrintDefaultCystalOrPrintOtherCystal FROM property", objCnn)
            If dt.Rows.Count > 0 Then
                propertyData.PrintDefaultCystalOrPrintOtherCystal = dt.Rows(0)("PrintDefaultCystalOrPrintOtherCystal")
            End If
            Return propertyData
        End Function

        ''รายการวันที่สำหรับ dropdownlist เริ่มด้วย -1 ; ภาษาไทย (1) แสดงปี พ.ศ.
        Public Class DropDownListDate
            ''' <summary>
            ''' Every list starts with "--" (value -1), so a no-selection item always sits at index
            ''' 0.
            ''' </summary>
            Private Shared Function NewList() As List(Of DropDownListDate_Data)
                Dim dateList As New List(Of DropDownListDate_Data)
                dateList.Add(NewItem("--", -1))
                Return dateList
            End Function

            Private Shared Function NewItem(ByVal text As String, ByVal value As Integer) As DropDownListDate_Data
                Dim itm As New DropDownListDate_Data
                itm.Text = text
                itm.Value = value
                Return itm
            End Function

            ''ปีปัจจุบัน ก่อนหน้าและถัดไป count ปี
            Public Shared Function Year(ByVal langID As Integer, ByVal count As Integer) As List(Of DropDownListDate_Data)
                ' Returns 2 * count + 1 years plus "--", so count 2 gives 6 items; Value always
                ' keeps the Gregorian year, and only the text adds 543 for langID 1. A negative
                ' count gives only "--".
                Dim yearList As List(Of DropDownListDate_Data) = NewList()
                For y As Integer = Now.Year - count To Now.Year + count
                    yearList.Add(NewItem(If(langID = 1, y + 543, y).ToString, y))
                Next
                Return yearList
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim monthList As List(Of DropDownListDate_Data) = NewList()
                ' Zero-based, hence m - 1 when reading it.
                Dim thaiMonths() As String = "มกราคม,กุมภาพันธ์,มีนาคม,เมษายน,พฤษภาคม,มิถุนายน,กรกฎาคม,สิงหาคม,กันยายน,ตุลาคม,พฤศจิกายน,ธันวาคม".Split(",")
                For m As Integer = 1 To 12
                    ' Other languages get invariant English names, e.g. 1 gives "January".
                    monthList.Add(NewItem(If(langID = 1, thaiMonths(m - 1), System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(m)), m))
                Next
                Return monthList
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim dayList As List(Of DropDownListDate_Data) = NewList()
                ' Always 1 to 31 whatever the month.
                For d As Integer = 1 To 31
                    dayList.Add(NewItem(d.ToString, d))
                Next
                Return dayList
            End Function
        End Class
    End Class
End Namespace
