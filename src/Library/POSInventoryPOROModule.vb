Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule

    ''' <summary>
    ''' Only PO is named; other type IDs reach the methods as plain integers, as
    ''' NewRODocumentFromPO's documentTypeID does, and every type value is stored as DocumentTypeID.
    ''' </summary>
    Public Enum DocumentType
        PO = 1
    End Enum

    ''' <summary>
    ''' Filled by LoadDocumentDetail, with CanEditDocDetailOnlyAmount read from the
    ''' CanEditOnlyAmount column; both flags are 0 through IFNULL when the type has no
    ''' documenttypeproperty row.
    ''' </summary>
    Public Class DocumentTypeProperty_Data
        Public CanEditDocDetailOnlyAmount As Integer
        Public NewDocumentOnlyFromTemplate As Integer
    End Class

    ''' <summary>
    ''' Stays 0 unless the document's TemplateID and TemplateShopID match a documenttemplate row
    ''' that has the lock set.
    ''' </summary>
    Public Class TemplateLockProperty_Data
        Public LockAddNewDocDetail As Integer
    End Class

    ''' <summary>
    ''' One docdetail row with its material code, material name and unit name. MaterialDiscount,
    ''' MaterialNetPrice and MaterialVAT are the figures LineFigures computed when the line was
    ''' written, read back as stored.
    ''' </summary>
    Public Class DocDetail_Data
        Public DocDetailID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public UnitID As Integer
        Public UnitName As String = ""
        Public Amount As Decimal
        Public PricePerUnit As Decimal
        Public DiscountAmount As Decimal
        Public DiscountPercent As Decimal
        Public MaterialDiscount As Decimal
        Public MaterialNetPrice As Decimal
        Public MaterialVAT As Decimal
        Public MaterialVATType As Integer
    End Class

    ''' <summary>
    ''' Rebuilt from the lines on every load and never stored: SubTotal and Discount are sums over
    ''' the lines, NetPrice is their difference, and TotalVAT is summed separately.
    ''' </summary>
    Public Class DocSummary_Data
        Public SubTotal As Decimal
        Public Discount As Decimal
        Public NetPrice As Decimal
        Public TotalVAT As Decimal
    End Class

    ''' <summary>A document with its lines; status -1 means no document.</summary>
    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentStatus As Integer = -1
        Public DocumentTypeName As String = ""
        Public DocumentNumber As String = ""
        Public DocumentDate As Date
        Public DueDate As Date
        Public DocumentRefNumber As String = ""
        Public DocumentNote As String = ""
        Public VendorID As Integer
        Public VendorGroupID As Integer
        Public VendorGroupShopID As Integer
        Public TermOfPayment As Integer
        Public CreditDay As Integer
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        ''' <summary>
        ''' Created with each instance, so LoadDocumentDetail can set the flags and add lines
        ''' without creating these objects first.
        ''' </summary>
        Public DocumentTypeProperty As New DocumentTypeProperty_Data
        Public TemplateLockProperty As New TemplateLockProperty_Data
        Public DocDetailList As New List(Of DocDetail_Data)
        Public DocSummary As New DocSummary_Data
    End Class

    ''' <summary>
    ''' A material found by code, ready to add: AddAmount starts at 1, and AddUnitLargeID holds the
    ''' default unit, or 0 when none is marked.
    ''' </summary>
    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String = ""
        Public MaterialTaxType As Integer
        Public AddAmount As Decimal
        Public AddUnitLargeID As Integer
    End Class

    ''' <summary>
    ''' One unit of a material with its default price; IsDefault is True when the integer column is
    ''' 1.
    ''' </summary>
    Public Class MaterialUnitForDocDetail_Data
        Public UnitLargeID As Integer
        Public UnitLargeName As String = ""
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

    Public Class ListInventory_Data
        Public InventoryID As Integer
        Public InventoryName As String = ""
    End Class

    Public Class ListVendorGroup_Data
        Public VendorGroupID As Integer
        Public VendorGroupName As String = ""
    End Class

    Public Class ListVendorDetail_Data
        Public VendorID As Integer
        Public VendorName As String = ""
    End Class

    ''' <summary>Purchase documents of one staff, on the connection it is given (branch or HQ).</summary>
    Public Class POSInventoryPOROModule
        Private ReadOnly db As CDBUtil
        ''' <summary>
        ''' Every method runs on this connection, so it must stay open for the lifetime of the
        ''' object.
        ''' </summary>
        Private ReadOnly cnn As MySqlConnection
        ''' <summary>
        ''' Stamped as InsertStaffID, UpdateStaffID and CancelStaffID, and it is the staff whose
        ''' role HasPermission checks.
        ''' </summary>
        Private ReadOnly staffID As Integer
        ''' <summary>
        ''' Read only by ListInventoryName; methods that take their own inventoryID parameter use
        ''' that parameter instead.
        ''' </summary>
        Private ReadOnly inventoryID As Integer
        ''' <summary>
        ''' A value of 1 selects the first text of every Message pair; any other value selects the
        ''' English one.
        ''' </summary>
        Private ReadOnly langID As Integer

        ''' <summary>
        ''' PermissionItemID values looked for in staffpermission.
        ''' </summary>
        Private Const PermissionPODocument As Integer = 18
        Private Const PermissionCancelDocument As Integer = 20

        Public Sub New(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            Me.db = db
            Me.cnn = cnn
            Me.staffID = staffID
            Me.inventoryID = inventoryID
            Me.langID = langID
        End Sub

#Region "New documents"
        ''' <summary>
        ''' Inserts a new document dated today, with the time dropped, in the given shop, then loads
        ''' it into docData; the new document has status 0 and no lines.
        ''' </summary>
        Public Function NewPODirectRODocument(ByVal documentType As DocumentType, ByVal inventoryID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            Return LoadDocumentDetail(InsertDocument(documentType, inventoryID, Now.Date), inventoryID, False, 0, 0, docData, resultText)
        End Function

        Public Function NewPODirectRODocumentFromTemplate(ByVal documentType As DocumentType, ByVal inventoryID As Integer, ByVal documentDate As Date, ByVal templateID As Integer, ByVal templateShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' The template is checked first, so a missing template creates no document.
            Dim template As DataTable = CDBUtil.Query(cnn, "SELECT VendorID, VendorGroupID FROM documenttemplate WHERE TemplateID=@p0 AND ShopID=@p1", templateID, templateShopID)
            If template.Rows.Count = 0 Then
                resultText = Message("ไม่พบแม่แบบเอกสาร", "The document template was not found.")
                Return False
            End If
            Dim documentID As Integer = InsertDocument(documentType, inventoryID, documentDate)
            ' Keeps TemplateID and TemplateShopID on the document so that LoadDocumentDetail can
            ' join the template's LockAddNewDocDetail flag.
            CDBUtil.Execute(cnn, "UPDATE document SET VendorID=@p1, VendorGroupID=@p2, TemplateID=@p3, TemplateShopID=@p4 WHERE DocumentID=@p0",
                            documentID, template.Rows(0)("VendorID"), template.Rows(0)("VendorGroupID"), templateID, templateShopID)
            For Each line As DataRow In CDBUtil.Query(cnn, "SELECT * FROM documenttemplatedetail WHERE TemplateID=@p0 AND ShopID=@p1", templateID, templateShopID).Rows
                ' Each template line goes through InsertLine with no discount, so its net price
                ' and VAT are computed afresh at the current VAT rate.
                InsertLine(documentID, inventoryID, line("MaterialID"), line("Amount"), line("UnitID"), line("PricePerUnit"), 0, 0, line("MaterialVATType"))
            Next
            Return LoadDocumentDetail(documentID, inventoryID, False, 0, 0, docData, resultText)
        End Function

        Public Function NewRODocumentFromPO(ByVal documentTypeID As Integer, ByVal refDocumentID As Integer, ByVal refDocumentShopID As Integer, ByVal refDocumentStatus As Integer, ByVal inventoryID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Copies the referenced document into inventoryID's shop, dated today, under the given
            ' type.
            Return CopyDocument(refDocumentID, refDocumentShopID, documentTypeID, inventoryID, Now.Date, docData, resultText)
        End Function

        Public Function CloneDocument(ByVal refDocumentID As Integer, ByVal refDocumentShopID As Integer, ByVal documentType As DocumentType, ByVal documentDate As Date, ByVal cloneOption As Boolean, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Passes refDocumentShopID as the target shop, so the clone lands in the same shop as
            ' its source, with the caller's date.
            Return CopyDocument(refDocumentID, refDocumentShopID, documentType, refDocumentShopID, documentDate, docData, resultText)
        End Function

        ''' <summary>A new document (status 0) with the header and lines of the referenced one.</summary>
        Private Function CopyDocument(ByVal refDocumentID As Integer, ByVal refDocumentShopID As Integer, ByVal documentTypeID As Integer, ByVal shopID As Integer, ByVal documentDate As Date, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' The source must exist before anything is inserted; otherwise the not-found text is
            ' returned and no document is created.
            If CDBUtil.Query(cnn, "SELECT DocumentID FROM document WHERE DocumentID=@p0 AND ShopID=@p1", refDocumentID, refDocumentShopID).Rows.Count = 0 Then
                resultText = NotFound()
                Return False
            End If
            Dim documentID As Integer = InsertDocument(documentTypeID, shopID, documentDate)
            ' Copies vendor, vendor group, vendor shop, payment terms, credit days and note from
            ' the source by joining it to the new row. Due date, reference number and template
            ' keys are not copied, and the type is the one passed in.
            CDBUtil.Execute(cnn, "UPDATE document n INNER JOIN document s ON s.DocumentID=@p1 AND s.ShopID=@p2 SET n.VendorID=s.VendorID, n.VendorGroupID=s.VendorGroupID, n.VendorShopID=s.VendorShopID, " &
                            "n.TermOfPayment=s.TermOfPayment, n.CreditDay=s.CreditDay, n.DocumentNote=s.DocumentNote WHERE n.DocumentID=@p0", documentID, refDocumentID, refDocumentShopID)
            ' Lines are copied with their stored discount, net price and VAT rather than
            ' recomputed, in DocDetailID order so the new lines keep the source's sequence.
            CDBUtil.Execute(cnn, "INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType) " &
                            "SELECT @p0, @p1, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType FROM docdetail WHERE DocumentID=@p2 AND ShopID=@p3 ORDER BY DocDetailID",
                            documentID, shopID, refDocumentID, refDocumentShopID)
            Return LoadDocumentDetail(documentID, shopID, False, 0, 0, docData, resultText)
        End Function

        ''' <summary>Inserts an empty document (status 0) of this staff and numbers it with its type's prefix.</summary>
        Private Function InsertDocument(ByVal documentTypeID As Integer, ByVal shopID As Integer, ByVal documentDate As Date) As Integer
            ' Every new document starts at status 0, owned by this staff, with its insert time
            ' taken from the database clock.
            CDBUtil.Execute(cnn, "INSERT INTO document (ShopID, DocumentTypeID, DocumentStatus, DocumentDate, InsertStaffID, InsertDate) VALUES (@p0, @p1, 0, @p2, @p3, NOW())", shopID, documentTypeID, documentDate, staffID)
            ' LAST_INSERT_ID is kept per connection, so this reads the ID of the insert just above
            ' even while other sessions insert, provided it runs on the same connection straight
            ' after.
            Dim documentID As Integer = CInt(CDBUtil.Query(cnn, "SELECT LAST_INSERT_ID()").Rows(0)(0))
            ' Numbers the document with its type's DocumentTypeHeader followed by the ID padded to
            ' six digits, so ID 42 ends in 000042; a type without a documenttype row leaves the
            ' number unset.
            CDBUtil.Execute(cnn, "UPDATE document d INNER JOIN documenttype t ON t.DocumentTypeID=d.DocumentTypeID SET d.DocumentNumber=CONCAT(t.DocumentTypeHeader, LPAD(d.DocumentID, 6, '0')) WHERE d.DocumentID=@p0", documentID)
            Return documentID
        End Function
#End Region

#Region "Load, find, save"
        ''' <summary>
        ''' Reads one document by DocumentID and ShopID together, so a wrong shop gives not found;
        ''' it then reads the lines and rebuilds the summary.
        ''' </summary>
        Public Function LoadDocumentDetail(ByVal documentID As Integer, ByVal shopID As Integer, ByVal loadOption As Boolean, ByVal oldDocumentID As Integer, ByVal oldShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = CDBUtil.Query(cnn, "SELECT d.*, t.DocumentTypeName, IFNULL(p.CanEditOnlyAmount, 0) AS CanEditOnlyAmount, IFNULL(p.NewDocumentOnlyFromTemplate, 0) AS NewDocumentOnlyFromTemplate, " &
                                                "IFNULL(tp.LockAddNewDocDetail, 0) AS LockAddNewDocDetail FROM document d INNER JOIN documenttype t ON t.DocumentTypeID=d.DocumentTypeID " &
                                                "LEFT JOIN documenttypeproperty p ON p.DocumentTypeID=d.DocumentTypeID LEFT JOIN documenttemplate tp ON tp.TemplateID=d.TemplateID AND tp.ShopID=d.TemplateShopID " &
                                                "WHERE d.DocumentID=@p0 AND d.ShopID=@p1", documentID, shopID)
            ' On not found, docData is left as it was and only resultText is set.
            If dt.Rows.Count = 0 Then
                resultText = NotFound()
                Return False
            End If
            Dim row As DataRow = dt.Rows(0)
            ' A new instance replaces docData, so lines and totals from the earlier state are not
            ' carried over. NULL dates become New Date, which SavePODocumentDataIntoDB stores back
            ' as NULL for the due date; the other columns must be non-NULL to convert.
            docData = New Document_Data With {
                .DocumentID = row("DocumentID"), .DocumentShopID = row("ShopID"), .DocumentStatus = row("DocumentStatus"),
                .DocumentTypeName = row("DocumentTypeName"), .DocumentNumber = row("DocumentNumber"),
                .DocumentDate = If(IsDBNull(row("DocumentDate")), New Date, row("DocumentDate")), .DueDate = If(IsDBNull(row("DueDate")), New Date, row("DueDate")),
                .DocumentRefNumber = row("DocumentRefNumber"), .DocumentNote = row("DocumentNote"),
                .VendorID = row("VendorID"), .VendorGroupID = row("VendorGroupID"), .VendorGroupShopID = row("VendorShopID"),
                .TermOfPayment = row("TermOfPayment"), .CreditDay = row("CreditDay"),
                .InsertStaffID = row("InsertStaffID"), .UpdateStaffID = row("UpdateStaffID"), .ApproveDocStaffID = row("ApproveStaffID"), .CancelStaffID = row("CancelStaffID")}
            docData.DocumentTypeProperty.CanEditDocDetailOnlyAmount = row("CanEditOnlyAmount")
            docData.DocumentTypeProperty.NewDocumentOnlyFromTemplate = row("NewDocumentOnlyFromTemplate")
            docData.TemplateLockProperty.LockAddNewDocDetail = row("LockAddNewDocDetail")
            ' The INNER JOINs drop lines whose material or unit row is missing; DocDetailID order
            ' fixes the list positions that UpdateDocDetailForRODocument's indexList refers to.
            For Each line As DataRow In CDBUtil.Query(cnn, "SELECT dd.*, m.MaterialCode, m.MaterialName, u.UnitName FROM docdetail dd INNER JOIN materials m ON m.MaterialID=dd.MaterialID " &
                                                      "INNER JOIN units u ON u.UnitID=dd.UnitID WHERE dd.DocumentID=@p0 AND dd.ShopID=@p1 ORDER BY dd.DocDetailID", documentID, shopID).Rows
                Dim detail As New DocDetail_Data With {
                    .DocDetailID = line("DocDetailID"), .MaterialCode = line("MaterialCode"), .MaterialName = line("MaterialName"),
                    .UnitID = line("UnitID"), .UnitName = line("UnitName"), .Amount = line("Amount"), .PricePerUnit = line("PricePerUnit"),
                    .DiscountAmount = line("DiscountAmount"), .DiscountPercent = line("DiscountPercent"), .MaterialDiscount = line("MaterialDiscount"),
                    .MaterialNetPrice = line("MaterialNetPrice"), .MaterialVAT = line("MaterialVAT"), .MaterialVATType = line("MaterialVATType")}
                docData.DocDetailList.Add(detail)
                ' Example: a line of 10 at 5.00 with discount 5 and a line of 2 at 20.00 with none
                ' give SubTotal 90, Discount 5 and NetPrice 85; TotalVAT is kept apart and not
                ' added to NetPrice.
                docData.DocSummary.SubTotal += detail.Amount * detail.PricePerUnit
                docData.DocSummary.Discount += detail.MaterialDiscount
                docData.DocSummary.TotalVAT += detail.MaterialVAT
            Next
            docData.DocSummary.NetPrice = docData.DocSummary.SubTotal - docData.DocSummary.Discount
            Return True
        End Function

        ''' <summary>This staff's newest new or working document of the type; none found leaves an empty document.</summary>
        Public Function SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal documentType As DocumentType, ByRef foundDocument As Boolean, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Uses the staffID parameter, not the field; statuses 0 and 1 count, and the highest
            ' DocumentID is taken as the newest.
            Dim dt As DataTable = CDBUtil.Query(cnn, "SELECT DocumentID, ShopID FROM document WHERE InsertStaffID=@p0 AND DocumentTypeID=@p1 AND DocumentStatus IN (0, 1) ORDER BY DocumentID DESC LIMIT 1", staffID, documentType)
            foundDocument = dt.Rows.Count > 0
            If Not foundDocument Then
                docData = New Document_Data
                ' Not finding a document still returns True; foundDocument tells the two cases
                ' apart, and docData becomes an empty document with status -1.
                Return True
            End If
            Return LoadDocumentDetail(dt.Rows(0)("DocumentID"), dt.Rows(0)("ShopID"), False, 0, 0, docData, resultText)
        End Function

        Public Function SavePODocumentDataIntoDB(ByRef docData As Document_Data, ByVal inventoryID As Integer, ByVal documentDate As Date, ByVal termOfPayment As Integer, ByVal creditDay As Integer, ByVal dueDate As Date,
                                                 ByVal vendorID As Integer, ByVal vendorGroupID As Integer, ByVal vendorShopID As Integer, ByVal note As String, ByVal invoiceNo As String, ByRef resultText As String) As Boolean
            ' Status is checked on the docData in memory, not re-read from the database; only new
            ' (0) and working (1) documents may be saved.
            If docData.DocumentStatus <> 0 AndAlso docData.DocumentStatus <> 1 Then Return Refuse(resultText)
            ' Lines move to the inventoryID shop together with the header, because loading matches
            ' lines by DocumentID and ShopID.
            CDBUtil.Execute(cnn, "UPDATE docdetail SET ShopID=@p0 WHERE DocumentID=@p1", inventoryID, docData.DocumentID)
            ' Saving always sets status 1, so a new document becomes working on its first save; a
            ' dueDate of New Date is stored as NULL, and invoiceNo goes to DocumentRefNumber.
            CDBUtil.Execute(cnn, "UPDATE document SET ShopID=@p1, DocumentDate=@p2, TermOfPayment=@p3, CreditDay=@p4, DueDate=@p5, VendorID=@p6, VendorGroupID=@p7, VendorShopID=@p8, " &
                            "DocumentNote=@p9, DocumentRefNumber=@p10, DocumentStatus=1, UpdateStaffID=@p11 WHERE DocumentID=@p0",
                            docData.DocumentID, inventoryID, documentDate, termOfPayment, creditDay, If(dueDate = New Date, CObj(DBNull.Value), dueDate),
                            vendorID, vendorGroupID, vendorShopID, note, invoiceNo, staffID)
            ' Reloads under inventoryID because the header's ShopID has just changed; the old
            ' DocumentShopID would no longer match.
            Return LoadDocumentDetail(docData.DocumentID, inventoryID, False, 0, 0, docData, resultText)
        End Function

        Public Function ApprovePODocumentData(ByRef docData As Document_Data, ByVal approveStaffID As Integer, ByRef resultText As String) As Boolean
            ' Approval needs a working document with at least one line in the loaded list; the
            ' approving staff is the one passed in, not this object's staff.
            If docData.DocumentStatus <> 1 OrElse docData.DocDetailList.Count = 0 Then Return Refuse(resultText)
            CDBUtil.Execute(cnn, "UPDATE document SET DocumentStatus=2, ApproveStaffID=@p1 WHERE DocumentID=@p0", docData.DocumentID, approveStaffID)
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        ''' <summary>A new document is discarded; a working or approved one becomes cancelled (99).</summary>
        Public Function CancelDocument(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            Select Case docData.DocumentStatus
                Case 0
                    ' A new document is deleted outright, lines before header, and docData becomes
                    ' an empty document with status -1 without a reload.
                    CDBUtil.Execute(cnn, "DELETE FROM docdetail WHERE DocumentID=@p0", docData.DocumentID)
                    CDBUtil.Execute(cnn, "DELETE FROM document WHERE DocumentID=@p0", docData.DocumentID)
                    docData = New Document_Data
                    Return True
                Case 1, 2
                    ' Cancelled documents stay in the database with status 99 and this staff as
                    ' CancelStaffID.
                    CDBUtil.Execute(cnn, "UPDATE document SET DocumentStatus=99, CancelStaffID=@p1 WHERE DocumentID=@p0", docData.DocumentID, staffID)
                    Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
            End Select
            ' Any other status, including -1 and 99, is refused.
            Return Refuse(resultText)
        End Function
#End Region

#Region "Lines"
        Public Function AddDocDetailForRODocument(ByRef docData As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal,
                                                  ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
            ' Lines can be added only to a working document, so a new document must be saved
            ' first.
            If docData.DocumentStatus <> 1 Then Return Refuse(resultText)
            ' The line goes into the document's current shop.
            InsertLine(docData.DocumentID, docData.DocumentShopID, materialID, amount, unitID, price, discountAmount, discountPercent, vatType)
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        Public Function UpdateDocDetailForRODocument(ByRef docData As Document_Data, ByVal indexList As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal,
                                                     ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
            ' indexList is a position in DocDetailList, valid from 0 to Count - 1, and it is
            ' mapped to that line's DocDetailID.
            If docData.DocumentStatus <> 1 OrElse indexList < 0 OrElse indexList >= docData.DocDetailList.Count Then Return Refuse(resultText)
            ' Figures are recomputed from the new values, as InsertLine does.
            Dim figures As Decimal() = LineFigures(amount, price, discountAmount, discountPercent, vatType)
            CDBUtil.Execute(cnn, "UPDATE docdetail SET MaterialID=@p1, UnitID=@p2, Amount=@p3, PricePerUnit=@p4, DiscountAmount=@p5, DiscountPercent=@p6, MaterialDiscount=@p7, MaterialNetPrice=@p8, MaterialVAT=@p9, MaterialVATType=@p10 WHERE DocDetailID=@p0",
                            docData.DocDetailList(indexList).DocDetailID, materialID, unitID, amount, price, discountAmount, discountPercent, figures(0), figures(1), figures(2), vatType)
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        Public Function DeleteDocDetail(ByVal docDetailIDs As Integer(), ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            If docData.DocumentStatus <> 1 Then Return Refuse(resultText)
            For Each docDetailID As Integer In docDetailIDs
                ' Each ID is also matched on DocumentID, so IDs of other documents and unknown IDs
                ' delete nothing; an empty array just reloads.
                CDBUtil.Execute(cnn, "DELETE FROM docdetail WHERE DocDetailID=@p0 AND DocumentID=@p1", docDetailID, docData.DocumentID)
            Next
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        ''' <summary>
        ''' Does not check status; AddDocDetailForRODocument checks it, and the template path
        ''' inserts into a document it has just created.
        ''' </summary>
        Private Sub InsertLine(ByVal documentID As Integer, ByVal shopID As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal,
                               ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer)
            Dim figures As Decimal() = LineFigures(amount, price, discountAmount, discountPercent, vatType)
            CDBUtil.Execute(cnn, "INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType) " &
                            "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)",
                            documentID, shopID, materialID, unitID, amount, price, discountAmount, discountPercent, figures(0), figures(1), figures(2), vatType)
        End Sub

        ''' <summary>Line discount, net price and VAT: the discount is the amount given, or amount x price x percent / 100;
        ''' only VAT type 2 (V) carries VAT, at the set rate.</summary>
        Private Function LineFigures(ByVal amount As Decimal, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer) As Decimal()
            ' Any discountAmount above 0 wins over the percent. Amount 10, price 5 and 10 percent
            ' give discount 5 and net 45; with VAT type 2 and a VATPercent of 7, VAT is 3.15.
            Dim discount As Decimal = If(discountAmount > 0, discountAmount, amount * price * discountPercent / 100)
            Dim net As Decimal = amount * price - discount
            Dim vat As Decimal = 0
            ' VATPercent is read from the first globalproperty row on each call; with no row,
            ' Rows(0) throws.
            If vatType = 2 Then vat = net * CDec(CDBUtil.Query(cnn, "SELECT VATPercent FROM globalproperty").Rows(0)(0)) / 100
            ' Callers index the result as 0 for discount, 1 for net and 2 for VAT.
            Return {discount, net, vat}
        End Function

        ''' <summary>The line total shown in the editor: net price, plus VAT for type 2.</summary>
        Public Function CalculateMaterialTotalPrice(ByVal amount As Decimal, ByVal price As Decimal, ByVal discount As Decimal, ByVal isDiscountInPercent As Boolean, ByVal vatType As Integer) As Decimal
            ' The flag routes discount into either the amount slot or the percent slot: 10 at 5.00
            ' with a discount of 10 as percent and a VAT type other than 2 returns 45. Nothing is
            ' written.
            Dim figures As Decimal() = LineFigures(amount, price, If(isDiscountInPercent, 0D, discount), If(isDiscountInPercent, discount, 0D), vatType)
            Return figures(1) + figures(2)
        End Function
#End Region

#Region "Lists and permissions"
        Public Function Material_GetMaterialByCode(ByVal materialCode As String, ByVal docData As Document_Data, ByRef materialList As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            ' Appends to materialList and returns True whenever the list is non-empty afterwards,
            ' so entries already present make it True even without a match; the subquery takes one
            ' unit marked IsDefault, or 0.
            For Each row As DataRow In CDBUtil.Query(cnn, "SELECT m.MaterialID, m.MaterialName, m.MaterialTaxType, IFNULL((SELECT UnitID FROM materialunit WHERE MaterialID=m.MaterialID AND IsDefault=1 LIMIT 1), 0) AS DefaultUnitID " &
                                                     "FROM materials m WHERE m.MaterialCode=@p0", materialCode).Rows
                materialList.Add(New ListMaterialDetail_Data With {.MaterialID = row("MaterialID"), .MaterialName = row("MaterialName"), .MaterialTaxType = row("MaterialTaxType"), .AddAmount = 1, .AddUnitLargeID = row("DefaultUnitID")})
            Next
            Return materialList.Count > 0
        End Function

        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal docData As Document_Data, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal unitOption As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Dim result As New List(Of MaterialUnitForDocDetail_Data)
            ' Lists every unit of the material ordered by UnitID; the result depends on materialID
            ' alone.
            For Each row As DataRow In CDBUtil.Query(cnn, "SELECT u.UnitID, u.UnitName, mu.DefaultPrice, mu.IsDefault FROM materialunit mu INNER JOIN units u ON u.UnitID=mu.UnitID WHERE mu.MaterialID=@p0 ORDER BY u.UnitID", materialID).Rows
                result.Add(New MaterialUnitForDocDetail_Data With {.UnitLargeID = row("UnitID"), .UnitLargeName = row("UnitName"), .DefaultPrice = row("DefaultPrice"), .IsDefault = CInt(row("IsDefault")) = 1})
            Next
            Return result
        End Function

        Public Function ListInventoryName(ByVal staffRoleID As Integer, ByVal listOption As Integer, ByRef inventoryList As List(Of ListInventory_Data), ByRef resultText As String) As Boolean
            ' Uses the inventoryID field, but the shops still come from staffRoleID, as
            ' GetInventoryView builds them.
            For Each shop As ClsWebInventory.Shop_Data In ClsWebInventory.Shops.GetInventoryView(db, cnn, inventoryID, staffRoleID)
                inventoryList.Add(New ListInventory_Data With {.InventoryID = shop.ProductLevelID, .InventoryName = shop.ProductLevelName})
            Next
            Return True
        End Function

        Public Function Vendor_ListVendorGroup(ByRef vendorGroupList As List(Of ListVendorGroup_Data), ByRef resultText As String) As Boolean
            ' Appends and always returns True, even when no group exists.
            For Each row As DataRow In CDBUtil.Query(cnn, "SELECT VendorGroupID, VendorGroupName FROM vendorgroup ORDER BY VendorGroupID").Rows
                vendorGroupList.Add(New ListVendorGroup_Data With {.VendorGroupID = row("VendorGroupID"), .VendorGroupName = row("VendorGroupName")})
            Next
            Return True
        End Function

        Public Function Vendor_ListVendor(ByVal vendorGroupID As Integer, ByVal vendorShopID As Integer, ByRef vendorList As List(Of ListVendorDetail_Data), ByRef resultText As String) As Boolean
            ' Vendors of one group in one shop; appends and always returns True, also on an empty
            ' result.
            For Each row As DataRow In CDBUtil.Query(cnn, "SELECT VendorID, VendorName FROM vendors WHERE VendorGroupID=@p0 AND ShopID=@p1 ORDER BY VendorID", vendorGroupID, vendorShopID).Rows
                vendorList.Add(New ListVendorDetail_Data With {.VendorID = row("VendorID"), .VendorName = row("VendorName")})
            Next
            Return True
        End Function

        Public Function StaffCanPODocument() As Boolean
            Return HasPermission(PermissionPODocument)
        End Function

        Public Function StaffCanCancelDocument() As Boolean
            Return HasPermission(PermissionCancelDocument)
        End Function

        Private Function HasPermission(ByVal permissionItemID As Integer) As Boolean
            ' True when the staff's role has a row for the item; a staff without a staffs row has
            ' no permission.
            Return CDBUtil.Query(cnn, "SELECT 1 FROM staffpermission p INNER JOIN staffs s ON s.StaffRoleID=p.StaffRoleID WHERE s.StaffID=@p0 AND p.PermissionItemID=@p1", staffID, permissionItemID).Rows.Count > 0
        End Function
#End Region

        Private Function Message(ByVal thai As String, ByVal english As String) As String
            Return If(langID = 1, thai, english)
        End Function

        Private Function NotFound() As String
            Return Message("ไม่พบเอกสาร", "The document was not found.")
        End Function

        ''' <summary>
        ''' Sets the status-refusal text and returns False, so callers can write Return
        ''' Refuse(resultText).
        ''' </summary>
        Private Function Refuse(ByRef resultText As String) As Boolean
            resultText = Message("สถานะของเอกสารไม่อนุญาตให้ทำรายการนี้", "The document's status does not allow this.")
            Return False
        End Function
    End Class

End Namespace
