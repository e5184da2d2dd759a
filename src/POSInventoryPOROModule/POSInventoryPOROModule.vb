Imports MySql.Data.MySqlClient
Imports POSMySQL
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule
    ''' <summary>
    ''' Each instance is bound to one open connection, one acting staff and one inventory, and every
    ''' insert, save, cancel and approve records the staffID given to the constructor. Methods
    ''' report problems through a ByRef resultText plus a Boolean result rather than by throwing.
    ''' </summary>
    Public Class POSInventoryPOROModule
        Dim objDB As CDBUtil
        Dim objCnn As MySqlConnection
        Dim staffID As Integer
        ''' <summary>
        ''' Used as the inventory of the empty Document_Data that SearchWorkingDocumentForThisStaff
        ''' returns when no working document exists.
        ''' </summary>
        Dim invID As Integer

        ''สิทธิ์ของ role ของพนักงาน
        Public StaffCanPODocument As Boolean
        ''' <summary>
        ''' Each flag is True only when its staffrole column equals 1, and all three stay False when
        ''' the staff ID has no matching row.
        ''' </summary>
        Public StaffCanApproveDocument As Boolean
        Public StaffCanCancelDocument As Boolean

        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.invID = invID
            ' Staff are joined to their role through StaffRoleID, so the permissions come from the
            ' role and not from the staff row.
            Dim dt As DataTable = objDB.List("SELECT r.CanCreateDocument, r.CanApproveDocument, r.CanCancelDocument FROM staffs s " &
                "INNER JOIN staffrole r ON r.StaffRoleID=s.StaffRoleID WHERE s.StaffID=@p0", objCnn, staffID)
            If dt.Rows.Count > 0 Then
                StaffCanPODocument = dt.Rows(0)("CanCreateDocument") = 1
                StaffCanApproveDocument = dt.Rows(0)("CanApproveDocument") = 1
                StaffCanCancelDocument = dt.Rows(0)("CanCancelDocument") = 1
            End If
        End Sub

#Region "Inventory"
        ''' <summary>
        ''' Returns the non-deleted inventories that this role may use for this document type, in ID
        ''' order; the result is True only when at least one is found, and resultText is left
        ''' untouched.
        ''' </summary>
        Function ListInventoryName(ByVal staffRoleID As Integer, ByVal documentTypeID As Integer, ByRef invList As List(Of ListInventory_Data), ByRef resultText As String) As Boolean
            invList = ToInventoryList(objDB.List("SELECT p.ProductLevelID, p.ProductLevelName FROM productlevel p INNER JOIN staffroleinventory r ON r.InventoryID=p.ProductLevelID " &
                "WHERE p.Deleted=0 AND r.StaffRoleID=@p0 AND r.DocumentTypeID=@p1 ORDER BY p.ProductLevelID", objCnn, staffRoleID, documentTypeID))
            Return invList.Count > 0
        End Function

        ''คลังปลายทางที่โอนไปได้จาก fromInvID
        Function ListInventoryViewForSelectInventory(ByVal fromInvID As Integer, ByVal documentTypeID As Integer, ByRef invList As List(Of ListInventory_Data), ByRef resultText As String) As Boolean
            ' Lists every non-deleted inventory except the source one, so a transfer can never
            ' target its own inventory.
            invList = ToInventoryList(objDB.List("SELECT ProductLevelID, ProductLevelName FROM productlevel WHERE Deleted=0 AND ProductLevelID<>@p0 ORDER BY ProductLevelID", objCnn, fromInvID))
            Return invList.Count > 0
        End Function

        ''' <summary>
        ''' Maps productlevel rows to ListInventory_Data; an empty table gives an empty list, never
        ''' Nothing.
        ''' </summary>
        Private Function ToInventoryList(ByVal dt As DataTable) As List(Of ListInventory_Data)
            Dim invList As New List(Of ListInventory_Data)
            For Each row As DataRow In dt.Rows
                Dim inv As New ListInventory_Data
                inv.InventoryID = row("ProductLevelID")
                inv.InventoryName = row("ProductLevelName")
                invList.Add(inv)
            Next
            Return invList
        End Function
#End Region

#Region "Document"
        ''เอกสารล่าสุดของพนักงานที่ยังเป็น draft หรือ wait
        Function SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal documentTypeID As Integer, ByRef foundDocument As Boolean, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Takes the newest document (highest DocumentID) of this type that this staff inserted
            ' and that is still in status 0 or 1; the staffID parameter is used here, not the
            ' constructor's.
            Dim dt As DataTable = objDB.List("SELECT DocumentID, ShopID FROM document WHERE InsertStaffID=@p0 AND DocumentTypeID=@p1 AND DocumentStatus IN (0,1) " &
                "ORDER BY DocumentID DESC LIMIT 1", objCnn, staffID, documentTypeID)
            foundDocument = False
            If dt.Rows.Count > 0 Then
                ' oldDocID 0 means LoadDocumentDetail never copies lines here.
                foundDocument = LoadDocumentDetail(dt.Rows(0)("DocumentID"), dt.Rows(0)("ShopID"), False, 0, 0, docData, resultText)
            End If
            ' Both when no row exists and when loading fails, the caller gets a fresh
            ' Document_Data with status -1 that is tied to this instance's inventory.
            If foundDocument = False Then
                docData = New Document_Data
                docData.DocumentInventoryID = invID
            End If
            Return foundDocument
        End Function

        ''' <summary>
        ''' Creates a document with no to-inventory and no reference, then loads it; the shop ID
        ''' passed to LoadDocumentDetail is invID because InsertDocument writes invID into ShopID as
        ''' well.
        ''' </summary>
        Function NewTransferDocument(ByVal documentTypeID As Integer, ByVal invID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            Dim newDocID As Integer = InsertDocument(documentTypeID, invID, 0, 0, 0)
            Return LoadDocumentDetail(newDocID, invID, False, 0, 0, docData, resultText)
        End Function

        ''สร้างเอกสารโอนจากเอกสารขอโอนที่ยังมีสถานะ documentStatusId
        Function NewTransferDocument(ByVal documentTypeID As Integer, ByVal invID As Integer, ByVal documentId As Integer, ByVal documentShopId As Integer, ByVal documentStatusId As Integer, ByVal refDocumentShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Rereads the request document so the copy is only made when its status still equals
            ' the status the caller saw, e.g. a request that was cancelled in the meantime is
            ' refused.
            Dim dt As DataTable = objDB.List("SELECT InventoryID, DocumentStatus FROM document WHERE DocumentID=@p0 AND ShopID=@p1", objCnn, documentId, documentShopId)
            If dt.Rows.Count = 0 Then
                resultText = "Request document not found"
                Return False
            ElseIf dt.Rows(0)("DocumentStatus") <> documentStatusId Then
                resultText = "The status of the request document has changed"
                Return False
            Else
                ' The new document's ToInventoryID is the request's own InventoryID, so goods go
                ' to the inventory that asked for them; it stores documentId with
                ' refDocumentShopID, not documentShopId, as its reference.
                Dim newDocID As Integer = InsertDocument(documentTypeID, invID, dt.Rows(0)("InventoryID"), documentId, refDocumentShopID)
                ' The request's lines are copied before loading, so the returned docData already
                ' holds them.
                Call CopyDocDetail(documentId, documentShopId, newDocID, invID)
                Return LoadDocumentDetail(newDocID, invID, False, 0, 0, docData, resultText)
            End If
        End Function

        Private Function InsertDocument(ByVal documentTypeID As Integer, ByVal invID As Integer, ByVal toInvID As Integer, ByVal refDocumentID As Integer, ByVal refDocumentShopID As Integer) As Integer
            objDB.Execute("INSERT INTO document (ShopID, DocumentTypeID, DocumentNumber, DocumentDate, InventoryID, ToInventoryID, DocumentStatus, RefDocumentID, RefDocumentShopID, InsertStaffID, InsertDate) " &
                "SELECT @p0, @p1, IFNULL(MAX(DocumentNumber), 0) + 1, CURDATE(), @p0, @p2, 0, @p3, @p4, @p5, NOW() FROM document WHERE DocumentTypeID=@p1",
                objCnn, invID, documentTypeID, toInvID, refDocumentID, refDocumentShopID, staffID)
            ' LAST_INSERT_ID is per connection, so this must run on the same objCnn right after
            ' the insert to return the new DocumentID.
            Return objDB.List("SELECT LAST_INSERT_ID()", objCnn).Rows(0)(0)
        End Function

        Private Sub CopyDocDetail(ByVal fromDocID As Integer, ByVal fromShopID As Integer, ByVal toDocID As Integer, ByVal toShopID As Integer)
            ' Copies material, unit and amount in DocDetailID order, so the new lines keep the
            ' source order but receive new DocDetailIDs.
            objDB.Execute("INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitLargeID, Amount) SELECT @p0, @p1, MaterialID, UnitLargeID, Amount " &
                "FROM docdetail WHERE DocumentID=@p2 AND ShopID=@p3 ORDER BY DocDetailID", objCnn, toDocID, toShopID, fromDocID, fromShopID)
        End Sub

        ''หัวเอกสารและรายการ ถ้า oldDocID > 0 และเอกสารยังไม่มีรายการ คัดลอกรายการของเอกสารเก่ามาก่อน
        Function LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal forPrint As Boolean, ByVal oldDocID As Integer, ByVal oldShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = objDB.List("SELECT d.*, t.DocumentTypeName, t.DocumentTypeHeader FROM document d INNER JOIN documenttype t ON t.DocumentTypeID=d.DocumentTypeID " &
                "WHERE d.DocumentID=@p0 AND d.ShopID=@p1", objCnn, docID, shopID)
            If dt.Rows.Count = 0 Then
                resultText = "Document not found"
                Return False ''ไม่พบเอกสาร docData คงเดิม
            End If
            ' Kept in a variable because the same line query runs again after a copy.
            Dim lines As String = "SELECT dd.DocDetailID, dd.MaterialID, m.MaterialCode, m.MaterialName, dd.UnitLargeID, u.UnitLargeName, dd.Amount FROM docdetail dd " &
                "INNER JOIN material m ON m.MaterialID=dd.MaterialID INNER JOIN unitlarge u ON u.UnitLargeID=dd.UnitLargeID WHERE dd.DocumentID=@p0 AND dd.ShopID=@p1 ORDER BY dd.DocDetailID"
            Dim dtDetail As DataTable = objDB.List(lines, objCnn, docID, shopID)
            ' Copying only into a document with no lines means that loading it again does not
            ' duplicate the old document's lines.
            If oldDocID > 0 And dtDetail.Rows.Count = 0 Then
                Call CopyDocDetail(oldDocID, oldShopID, docID, shopID)
                ' Requeried so the copied lines appear with the DocDetailIDs they were given by
                ' the insert.
                dtDetail = objDB.List(lines, objCnn, docID, shopID)
            End If

            Dim row As DataRow = dt.Rows(0)
            ' A new object replaces the caller's, so any earlier DocDetailList is discarded rather
            ' than appended to.
            docData = New Document_Data
            docData.DocumentID = row("DocumentID")
            docData.DocumentShopID = row("ShopID")
            docData.DocumentTypeName = row("DocumentTypeName")
            ' The header text is followed by the number padded to six digits, e.g. header "X" and
            ' number 42 give "X000042".
            docData.DocumentNumber = row("DocumentTypeHeader") & CInt(row("DocumentNumber")).ToString("000000")
            docData.DocumentStatus = row("DocumentStatus")
            docData.DocumentDate = row("DocumentDate")
            ' When DueDate is NULL the field stays at the default Date, which
            ' SaveTransferOrRequestDocumentDataIntoDB treats as no due date.
            If Not IsDBNull(row("DueDate")) Then
                docData.DueDate = row("DueDate")
            End If
            docData.DocumentInventoryID = row("InventoryID")
            docData.DocumentToInventoryID = row("ToInventoryID")
            docData.InvoiceRef = row("InvoiceRef")
            docData.DocumentNote = row("DocumentNote")
            docData.InsertStaffID = row("InsertStaffID")
            docData.UpdateStaffID = row("UpdateStaffID")
            docData.ApproveDocStaffID = row("ApproveStaffID")
            docData.CancelStaffID = row("CancelStaffID")
            ' Lines keep DocDetailID order, and UpdateDocDetailForTransferRequest relies on that
            ' order through its index.
            For Each detailRow As DataRow In dtDetail.Rows
                Dim detail As New DocDetail_Data
                detail.DocDetailID = detailRow("DocDetailID")
                detail.MaterialID = detailRow("MaterialID")
                detail.MaterialCode = detailRow("MaterialCode")
                detail.MaterialName = detailRow("MaterialName")
                detail.UnitID = detailRow("UnitLargeID")
                detail.UnitName = detailRow("UnitLargeName")
                detail.Amount = detailRow("Amount")
                docData.DocDetailList.Add(detail)
            Next
            Return True
        End Function

        ''draft ที่บันทึกแล้วเป็นสถานะ wait (1) ; dueDate = Nothing ไม่มีวันครบกำหนด
        Function SaveTransferOrRequestDocumentDataIntoDB(ByVal docData As Document_Data, ByVal invID As Integer, ByVal toInvID As Integer, ByVal documentDate As Date, ByVal note As String, ByVal dueDate As Date, ByVal invoiceNo As String, ByRef resultText As String) As Boolean
            ' A missing to-inventory is refused before touching the database.
            If toInvID = 0 Then
                resultText = "Please select the to-inventory"
                Return False
            ElseIf objDB.Execute("UPDATE document SET InventoryID=@p2, ToInventoryID=@p3, DocumentDate=@p4, DueDate=@p5, DocumentNote=@p6, InvoiceRef=@p7, " &
                    "DocumentStatus=1, UpdateStaffID=@p8, UpdateDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1 AND DocumentStatus IN (0,1)",
                    objCnn, docData.DocumentID, docData.DocumentShopID, invID, toInvID, documentDate.Date,
                    If(dueDate = Nothing, DBNull.Value, CObj(dueDate.Date)), note, If(invoiceNo, ""), staffID) = 0 Then
                resultText = "This document can not be saved"
                Return False
            Else
                Return True
            End If
        End Function

        Function CancelDocument(ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            ' No status filter is applied, so any document becomes 99, and the method always
            ' returns True; the in-memory status and cancel staff are updated to match.
            objDB.Execute("UPDATE document SET DocumentStatus=99, CancelStaffID=@p2, CancelDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1",
                objCnn, docData.DocumentID, docData.DocumentShopID, staffID)
            docData.DocumentStatus = 99
            docData.CancelStaffID = staffID
            Return True
        End Function

        ''เอกสารที่ลงวันที่หลังวันนี้ อนุมัติไม่ได้
        Function Document_CheckValidDateForApproveDocument(ByVal docData As Document_Data, ByRef newDocumentDate As Date, ByRef resultText As String) As Boolean
            ' newDocumentDate is always the current document date; only the date parts are
            ' compared, so a document dated today passes and one dated tomorrow fails.
            newDocumentDate = docData.DocumentDate
            If docData.DocumentDate.Date > Date.Today Then
                resultText = "The document date is after today: it can not be approved"
                Return False
            Else
                Return True
            End If
        End Function

        Function ApproveTransferDocumentData(ByVal docData As Document_Data, ByVal newDocumentDate As Date, ByRef resultText As String) As Boolean
            ' Only status 1 moves to 2, and the approval date written is newDocumentDate; zero
            ' affected rows means the document was not waiting, and docData is not changed.
            If objDB.Execute("UPDATE document SET DocumentStatus=2, DocumentDate=@p2, ApproveStaffID=@p3, ApproveDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1 AND DocumentStatus=1",
                    objCnn, docData.DocumentID, docData.DocumentShopID, newDocumentDate.Date, staffID) = 0 Then
                resultText = "Only a document in status wait can be approved"
                Return False
            Else
                Return True
            End If
        End Function

        ''วัตถุดิบที่โอนมากกว่าสต๊อกของคลังต้นทาง ณ วันที่เอกสาร
        Function CheckMaterialInStockEnoughForTransferDocument(ByVal docData As Document_Data, ByRef materialList As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
            ' The returned list holds only the materials that are short, so True means every line
            ' is covered by stock.
            materialList = New List(Of MaterialTransferAndCurrentAmount_Data)
            ' Lines are summed per material in smallest units, so two lines of the same material
            ' in different units are checked together.
            Dim dt As DataTable = objDB.List("SELECT dd.MaterialID, SUM(dd.Amount * mu.UnitSmallRatio / mu.UnitLargeRatio) AS Amount FROM docdetail dd " &
                "INNER JOIN materialunit mu ON mu.MaterialID=dd.MaterialID AND mu.UnitLargeID=dd.UnitLargeID WHERE dd.DocumentID=@p0 AND dd.ShopID=@p1 GROUP BY dd.MaterialID",
                objCnn, docData.DocumentID, docData.DocumentShopID)
            For Each row As DataRow In dt.Rows
                Dim material As New MaterialTransferAndCurrentAmount_Data
                material.MaterialID = row("MaterialID")
                material.TransferAmount = row("Amount")
                ' The stock comes from the source inventory and counts documents dated up to and
                ' including this document's date.
                Dim dtStock As DataTable = Documents.CreateDummyCurrentStockByMaterial(objDB, objCnn, docData.DocumentDate, docData.DocumentDate, docData.DocumentInventoryID, material.MaterialID)
                ' With no stock row CurrentAmount stays 0, so any positive transfer of that
                ' material is reported as short.
                If dtStock.Rows.Count > 0 Then
                    material.CurrentAmount = dtStock.Rows(0)("qty")
                End If
                ' A transfer of 24 against a stock of 20 is listed, while a transfer of exactly 20
                ' passes.
                If material.TransferAmount > material.CurrentAmount Then
                    materialList.Add(material)
                End If
            Next
            Return materialList.Count = 0
        End Function
#End Region

#Region "Material"
        Function Material_GetMaterialByCode(ByVal materialCode As String, ByVal docData As Document_Data, ByRef materialList As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            materialList = New List(Of ListMaterialDetail_Data)
            ' Matches the code exactly among non-deleted materials; each match is proposed with an
            ' amount of 1.
            Dim dt As DataTable = objDB.List("SELECT MaterialID, MaterialName FROM material WHERE MaterialCode=@p0 AND Deleted=0", objCnn, materialCode)
            For Each row As DataRow In dt.Rows
                Dim material As New ListMaterialDetail_Data
                material.MaterialID = row("MaterialID")
                material.MaterialName = row("MaterialName")
                material.AddAmount = 1
                materialList.Add(material)
            Next
            If materialList.Count = 0 Then
                resultText = "No Data"
            End If
            Return materialList.Count > 0
        End Function

        ''' <summary>
        ''' Returns every unit defined for the material in UnitLargeID order, or an empty list when
        ''' none exist.
        ''' </summary>
        Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal docData As Document_Data, ByVal docDetailID As Integer, ByVal materialID As Integer, ByVal forPrint As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Dim unitList As New List(Of MaterialUnitForDocDetail_Data)
            Dim dt As DataTable = objDB.List("SELECT mu.UnitLargeID, u.UnitLargeName, mu.UnitLargeRatio, mu.UnitSmallRatio, mu.DefaultPrice, mu.IsDefault FROM materialunit mu " &
                "INNER JOIN unitlarge u ON u.UnitLargeID=mu.UnitLargeID WHERE mu.MaterialID=@p0 ORDER BY mu.UnitLargeID", objCnn, materialID)
            For Each row As DataRow In dt.Rows
                Dim unit As New MaterialUnitForDocDetail_Data
                unit.UnitLargeID = row("UnitLargeID")
                unit.UnitLargeName = row("UnitLargeName")
                unit.UnitLargeRatio = row("UnitLargeRatio")
                unit.UnitSmallRatio = row("UnitSmallRatio")
                unit.DefaultPrice = row("DefaultPrice")
                ' IsDefault is True only when the column equals 1.
                unit.IsDefault = row("IsDefault") = 1
                unitList.Add(unit)
            Next
            Return unitList
        End Function

        ''' <summary>
        ''' Shared by add and update: the amount must be positive and the (material, unit) pair must
        ''' exist in materialunit, so an unset material or unit of 0 is refused unless such a row
        ''' exists.
        ''' </summary>
        Private Function CheckDocDetail(ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            If amount <= 0 Then
                resultText = "The amount must be more than 0"
                Return False
            ElseIf objDB.List("SELECT 1 FROM materialunit WHERE MaterialID=@p0 AND UnitLargeID=@p1", objCnn, materialID, unitID).Rows.Count = 0 Then
                resultText = "Please select a material and its unit"
                Return False
            Else
                Return True
            End If
        End Function

        Function AddDocDetailForTransferRequest(ByVal docData As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            ' The line is inserted only after it validates, and the return value is that
            ' validation result; docData.DocDetailList is not updated, so the caller must reload.
            Dim validDetail As Boolean = CheckDocDetail(materialID, amount, unitID, resultText)
            If validDetail = True Then
                objDB.Execute("INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitLargeID, Amount) VALUES (@p0, @p1, @p2, @p3, @p4)",
                    objCnn, docData.DocumentID, docData.DocumentShopID, materialID, unitID, amount)
            End If
            Return validDetail
        End Function

        ''indexList คือลำดับของรายการใน DocDetailList
        Function UpdateDocDetailForTransferRequest(ByVal docData As Document_Data, ByVal indexList As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            ' The index refers to the caller's loaded docData, e.g. with 3 lines loaded an index
            ' of 3 is refused.
            If indexList < 0 Or indexList >= docData.DocDetailList.Count Then
                resultText = "Material line not found"
                Return False
            ElseIf CheckDocDetail(materialID, amount, unitID, resultText) = False Then
                Return False
            Else
                ' The row is located through the indexed line's DocDetailID together with the
                ' document keys, so a line belonging to another document cannot be changed.
                objDB.Execute("UPDATE docdetail SET MaterialID=@p0, UnitLargeID=@p1, Amount=@p2 WHERE DocDetailID=@p3 AND DocumentID=@p4 AND ShopID=@p5",
                    objCnn, materialID, unitID, amount, docData.DocDetailList(indexList).DocDetailID, docData.DocumentID, docData.DocumentShopID)
                Return True
            End If
        End Function

        Function DeleteDocDetail(ByVal docDetailIDs() As Integer, ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            ' The document keys take @p0 and @p1, so the line IDs are numbered from @p2.
            Dim ids As New List(Of Object)({docData.DocumentID, docData.DocumentShopID})
            Dim names As New List(Of String)
            For Each docDetailID As Integer In docDetailIDs
                ' IDs of 0 or less are skipped, and the request fails when none remain.
                If docDetailID > 0 Then
                    ' The name is built before the value is added, so its number equals the
                    ' position the value takes; {5, 0, 9} gives IN (@p2,@p3) with values docID,
                    ' shopID, 5, 9.
                    names.Add("@p" & ids.Count)
                    ids.Add(docDetailID)
                End If
            Next
            If names.Count = 0 Then
                resultText = "Please select the material lines to delete"
                Return False
            Else
                objDB.Execute("DELETE FROM docdetail WHERE DocumentID=@p0 AND ShopID=@p1 AND DocDetailID IN (" & String.Join(",", names) & ")", objCnn, ids.ToArray)
                Return True
            End If
        End Function
#End Region
    End Class
End Namespace
