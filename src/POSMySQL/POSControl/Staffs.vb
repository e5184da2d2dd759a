Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class Staffs
        ''' <summary>
        ''' When the staff is not found, staff keeps its old value and only resultText is set;
        ''' otherwise a new Staff_Data replaces it.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByRef staff As Staff_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = objDB.List("SELECT StaffRoleID, StaffFirstName, StaffLastName FROM staffs WHERE StaffID=@p0", objCnn, staffID)
            If dt.Rows.Count = 0 Then
                resultText = "Staff not found"
                Return False
            Else
                staff = New Staff_Data
                staff.StaffRoleID = dt.Rows(0)("StaffRoleID")
                staff.StaffFirstName = dt.Rows(0)("StaffFirstName")
                staff.StaffLastName = dt.Rows(0)("StaffLastName")
                Return True
            End If
        End Function
    End Class
End Namespace
