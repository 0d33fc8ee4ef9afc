Option Explicit On
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSMySQL.POSControl
Imports POSTypeClass.clsConstantSaleMode
Imports POSTypeClass.clsConstantFrontFunction
Imports POSDBSQLFront.POSUtilSQL
Imports POSDBSQLFront.POSProductSQL

''' <summary>
''' Every Get…InSession query reads ordinary database tables whose names end in the computer number
''' passed as sessionComID, for example SessionOrderDetailTemp12 for 12. SQLTempOrderDetailInSession
''' must therefore run first on the same connection, and DropSessionTempTable removes the tables
''' afterwards. These are regular tables, not TEMPORARY ones. They stay on the server between calls,
''' and any connection can see them. Because the suffix differs per computer, two computers building
''' reports at the same time write to separate tables. Two runs for the same computer number would
''' overwrite each other's tables.
''' </summary>
Class SessionReportSQL

    ''' <summary>
    ''' Builds the working tables for one session, or for every session in a date range, in a fixed
    ''' order. First the session keys go into SessionDetailTemp. Then the closed transactions of
    ''' those sessions go into SessionTransactionDetailTemp, and their order lines go into
    ''' SessionOrderDetailTemp. Next the promotion amounts on those lines are recomputed, and the
    ''' per-promotion totals go into SessionPromotionTemp. When isIncludeRedeem is set, redeem
    ''' tables are filled as well. Each later step selects from a table the earlier step filled, so
    ''' the order cannot be changed. Money columns are rounded with noDecimalDigitForCalcatePrice as
    ''' they are copied in.
    ''' </summary>
    Public Shared Function SQLTempOrderDetailInSession(ByVal dbUtil As CDBUtil, objcnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                ByVal dtTransactionField As DataTable,
                                                    sessionID As Integer, comID As Integer, sessionStartDate As String, sessionEndDate As String, _
                                                    sessionInShopID As Integer, sessionComID As Integer, isIncludeStockOnly As Boolean, _
                                                    isIncludeRedeem As Boolean, notIncludeDocType As String, _
                                                    useTransactionFromPickTransaction As Boolean, specificOnlyReceiptWithPayType As String, _
                                                    noDecimalDigitForCalcatePrice As Integer) As Integer
        Dim sqlCmd As String
        Dim whereDocType As String
        ' Stays empty unless stock-only transactions are wanted. When it is set, it starts with a
        ' comma so it can be added straight after the fixed status list below.
        Dim stockOnlyTransStatus As String = ""
        If isIncludeStockOnly Then
            stockOnlyTransStatus = "," & TransactionOnlyForStock.CheckOut & ", " & _
                                    TransactionOnlyForStock.AddStock & ", " & TransactionOnlyForStock.ImportStockFromAnotherStock
        End If
        ' This is the IN list that every transaction filter in this method uses. With
        ' isIncludeStockOnly False it is " (2,5,8) ". With True, the three TransactionOnlyForStock
        ' values are added, giving " (2,5,8,a, b, c) ", where a, b and c are those constants.
        Dim receiptTransStatus As String = " (2,5,8" & stockOnlyTransStatus & ") "
        ' Only order lines whose OrderStatusID is in this list are copied into
        ' SessionOrderDetailTemp. Status 2 is later rewritten to 1.
        Dim orderStatus As String = " (1,2,3,4,5) "
        ' Order lines with these ProductSetType values are left out of SessionOrderDetailTemp
        ' entirely, so no report built on that table can show them.
        Dim productSetNotInclude As String = " (-1,-3,14,15,16) "
        ' notIncludeDocType is a comma-separated list that is pasted into NOT IN as it is. The
        ' table alias depends on the mode: in pick mode the DocType comes from
        ' PickTransactionDetail (alias p), otherwise from OrderTransaction (alias ot). An empty
        ' string adds no condition at all.
        If notIncludeDocType <> "" Then
            If useTransactionFromPickTransaction = True Then
                whereDocType = " AND p.DocType NOT IN (" & notIncludeDocType & ") "
            Else
                whereDocType = " AND ot.DocType NOT IN (" & notIncludeDocType & ") "
            End If
        Else
            whereDocType = " "
        End If

        ' The table is dropped and then created, so each run starts empty. Without the drop, rows
        ' left by an earlier run for the same computer would be counted again. The If Not Exists
        ' on the create then always succeeds.
        sqlCmd = "Drop Table If Exists SessionOrderDetailTemp" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Holds one row per order line of the selected transactions, with discounts already
        ' rounded. NormalPricePromotionDiscount is filled with 0 on insert and set later by an
        ' update. DocType and TransactionStatusID are copied from the parent transaction so the
        ' reports can filter lines without joining back.
        sqlCmd = "Create Table If Not Exists SessionOrderDetailTemp" & sessionComID & " (" & _
                    "SessionID int Not Null,  " & _
                    "SessionComputerID int Not Null, " & _
                    "TransactionID int Not Null, " & _
                    "ComputerID int Not Null,  " & _
                    "OrderDetailID int Not Null, " & _
                    "ProductID int Not Null, " & _
                    "OtherFoodName varChar(50), " & _
                    "OtherProductGroupID int, " & _
                    "Amount decimal(10,4),  " & _
                    "MemberDiscount decimal(18,4), " & _
                    "StaffDiscount decimal(18,4), " & _
                    "CouponDiscount decimal(18,4), " & _
                    "VoucherDiscount decimal(18,4),  " & _
                    "OtherPercentDiscount decimal(18,4), " & _
                    "EachProductOtherDiscount decimal(18,4),  " & _
                    "NormalPricePromotionDiscount decimal(18,4), " & _
                    "PricePromotionDiscount decimal(18,4),  " & _
                    "TotalPrice decimal(18,4), " & _
                    "SalePrice decimal(18,4), " & _
                    "TotalRetailPrice decimal(18,4), " & _
                    "ProductSetType int NOT NULL,  " & _
                    "ShopID int not Null, " & _
                    "PromotionPriceID int, " & _
                    "SaleMode int NOT NULL,  " & _
                    "PromotionNPriceID int NOT NULL, " & _
                    "TransactionStatusID int NOT NULL, " & _
                    "OrderStatusID int NOT NULL, " & _
                    "DocType int NOT NULL); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' This composite index matches the join used by the promotion inserts further down, which
        ' look up lines by TransactionID, ComputerID and OrderDetailID.
        sqlCmd = "ALTER TABLE SessionOrderDetailTemp" & sessionComID & " ADD INDEX SessionOrderTempIndex (TransactionID, ComputerID, OrderDetailID);"
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' The summary queries join this table to Products on ProductID, and this index serves that
        ' join.
        sqlCmd = "ALTER TABLE SessionOrderDetailTemp" & sessionComID & " ADD INDEX SessionProductTempIndex (ProductID);"
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists SessionTransactionDetailTemp" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Holds one row per transaction that passed the status, session, document-type and deposit
        ' filters. It is the source for the order-line insert and for all payment, VAT and
        ' receipt-range queries. SessionComputerID is filled from the transaction's
        ' CloseComputerID, not from its ComputerID.
        sqlCmd = "Create Table If Not Exists SessionTransactionDetailTemp" & sessionComID & " (" & _
                    "TransactionID int Not Null, " & _
                   "ComputerID int Not Null, " & _
                   "ShopID int NOT NULL, " & _
                   "SessionID int NOT NULL,  " & _
                   "SessionComputerID int NOT NULL, " & _
                   "PaidStaffID int NOT NULL, " & _
                   "NoCustomer int NOT NULL, " & _
                   "TransactionStatusID int NOT NULL, " & _
                   "NoPrintBillDetail int NOT NULL,  " & _
                   "OtherAmountDiscount decimal(18,4) NOT NULL, " & _
                   "OtherPercentDiscount decimal(5,2) NOT NULL,  " & _
                   "TransactionVATable decimal(18,4) NOT NULL,  " & _
                   "TransactionVAT decimal(18,4) NOT NULL,  " & _
                   "ExcludeVAT decimal(18,4) NOT NULL,  " & _
                   "ServiceCharge decimal(18,4) NOT NULL, " & _
                   "ServiceChargeVAT decimal(18,4) NOT NULL,  " & _
                   "MemberPriceGroupID int NOT NULL, " & _
                   "StaffPriceGroupID int NOT NULL, " & _
                   "DocType int NOT NULL, " & _
                   "ReceiptYear int NOT NULL,  " & _
                   "ReceiptMonth tinyint NOT NULL, " & _
                   "ReceiptID int NOT NULL, " & _
                   "SaleMode int NOT NULL,  " & _
                   "ReceiptPayPrice decimal(18,4), " & _
                   "ReceiptSalePrice decimal(18,4), " & _
                   "ReceiptDiscount decimal(18,4),  " & _
                   "OtherIncome decimal(18,4) NOT NULL, " & _
                   "OtherIncomeVAT decimal(18,4) NOT NULL, " & _
                   "TransactionExemptVAT decimal(18,4),  " & _
                   "ServiceChargePercent decimal(5,2), VATPercent decimal(5,2)); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' The order-line insert and every PayDetail join look up transactions by (TransactionID,
        ' ComputerID), and this index serves those lookups.
        sqlCmd = "ALTER TABLE SessionTransactionDetailTemp" & sessionComID & " ADD INDEX SessionTransTempIndex (TransactionID, ComputerID);"
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists SessionPromotionTemp" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Holds per-promotion totals grouped by promotion id, transaction status and order status.
        ' PriceGroupID 0 rows come from OrderPromotionDiscountDetail entries with no price group,
        ' and GetDiscountSummaryByPromotion reports them as 'Other'.
        sqlCmd = "Create Table If Not Exists SessionPromotionTemp" & sessionComID & " (" & _
                    "PriceGroupID int Not Null,  " & _
                    "PromotionDiscount decimal(18,4), " & _
                    "OtherPercentDiscount decimal(5,2), " & _
                    "OrderingNo int NOT NULL,  " & _
                    "TransactionStatusID int NOT NULL, " & _
                    "OrderStatusID int NOT NULL, " & _
                    "PromotionCount int NOT NULL); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists SessionDetailTemp" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Holds just the (SessionID, ComputerID) keys of the sessions being reported. All the
        ' other tables are scoped by joining to it.
        sqlCmd = "Create Table If Not Exists SessionDetailTemp" & sessionComID & " " & _
                    "(SessionID int Not Null, " &
                    "ComputerID int Not Null); "
        dbUtil.sqlExecute(sqlCmd, objcnn)
        ' An empty sessionStartDate means a single session: the sessionID and comID pair given.
        ' Otherwise every session of shop sessionInShopID whose SessionDate lies in the range is
        ' taken. Both dates are pasted in as they are, so they must already be SQL date literals
        ' with their quotes.
        If sessionStartDate = "" Then
            sqlCmd = "Insert INTO SessionDetailTemp" & sessionComID & "(SessionID, ComputerID) " & _
                                " VALUES(" & sessionID & "," & comID & ") "
            dbUtil.sqlExecute(sqlCmd, objcnn)
        Else
            sqlCmd = "Insert INTO SessionDetailTemp" & sessionComID & "(SessionID, ComputerID) " & _
                     "Select SessionID, ComputerID From " & _
                        "Session Where SessionDate >= " & sessionStartDate & " AND SessionDate <= " & sessionEndDate & _
                        " AND ProductLevelID = " & sessionInShopID
            dbUtil.sqlExecute(sqlCmd, objcnn)
        End If

        ' dtTransactionField describes the OrderTransaction columns. When it has no
        ' TransactionExemptVAT column, a constant 0 is selected instead, so the insert's column
        ' count still matches.
        Dim sqlExemptVAT As String = ""
        If HasFieldInDataTable(dtTransactionField, "TransactionExemptVAT") = True Then
            sqlExemptVAT = ", Round(ot.TransactionExemptVAT, " & noDecimalDigitForCalcatePrice & ") "
        Else
            sqlExemptVAT = ", 0 as TransactionExemptVAT "
        End If

        ' The insert column list ends with TransactionExemptVAT because sqlExemptVAT is placed
        ' last in every select below. The two lists must stay in the same order: the insert maps
        ' columns by position, not by name.
        sqlCmd = "Insert INTO SessionTransactionDetailTemp" & sessionComID & "(TransactionID, ComputerID,  " & _
                     "ShopID, SessionID, SessionComputerID, PaidStaffID, NoCustomer, TransactionStatusID, " & _
                     "NoPrintBillDetail, OtherAmountDiscount, " & _
                     " OtherPercentDiscount, TransactionVATable, TransactionVAT, ExcludeVAT, ServiceCharge, ServiceChargeVAT, MemberPriceGroupID, " & _
                     " StaffPriceGroupID, DocType, ReceiptYear, ReceiptMonth, ReceiptID, SaleMode, ReceiptPayPrice, ReceiptSalePrice, ReceiptDiscount, " & _
                     " OtherIncome, OtherIncomeVAT, ServiceChargePercent, VATPercent, TransactionExemptVAT) "
        ' There are three variants: all closed transactions, only those that have a payment of the
        ' listed pay types, or only those present in PickTransactionDetail. Each one joins
        ' SessionDetailTemp on CloseComputerID, so a transaction counts toward the session of the
        ' computer that closed it.
        If useTransactionFromPickTransaction = False Then
            If specificOnlyReceiptWithPayType = "" Then
                sqlCmd = sqlCmd & " Select ot.TransactionID, ot.ComputerID, ot.ShopID, ot.SessionID, ot.CloseComputerID, ot.PaidStaffID, ot.NoCustomer, " & _
                         " TransactionStatusID, ot.NoPrintBillDetail, Round(OtherAmountDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                         " Round(OtherPercentDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                         " Round(TransactionVATable, " & noDecimalDigitForCalcatePrice & "), Round(TransactionVAT, " & noDecimalDigitForCalcatePrice & "), " & _
                         " Round(TransactionExcludeVAT, " & noDecimalDigitForCalcatePrice & "), Round(ServiceCharge, " & noDecimalDigitForCalcatePrice & "), " & _
                         " Round(ServiceChargeVAT, " & noDecimalDigitForCalcatePrice & "), MemberPriceGroupID, StaffPriceGroupID, " & _
                         " DocType, ReceiptYear, ReceiptMonth, ReceiptID, ot.SaleMode, Round(ot.ReceiptPayPrice, " & noDecimalDigitForCalcatePrice & "), " & _
                         " Round(ot.ReceiptSalePrice, " & noDecimalDigitForCalcatePrice & "), Round(ot.ReceiptDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                         " Round(ot.OtherIncome, " & noDecimalDigitForCalcatePrice & "), Round(ot.OtherIncomeVAT, " & noDecimalDigitForCalcatePrice & "), " & _
                         " ot.ServiceChargePercent, ot.VATPercent " & sqlExemptVAT & _
                         " From OrderTransaction ot, SessionDetailTemp" & sessionComID & " sd " & _
                         " Where ot.TransactionStatusID IN " & receiptTransStatus & _
                         " AND sd.SessionID = ot.SessionID AND " & _
                         " sd.ComputerID = ot.CloseComputerID " & whereDocType
                ' When the deposit sale mode is enabled and a DepositProductID is configured,
                ' deposit-mode transactions are kept out of every sale figure.
                ' GetDepositTransactionSummaryInSession reports them separately. VB's And
                ' evaluates both sides here.
                If clsUtilDataForBackOffice.HasSaleMode_Deposit = True And clsUtilDataForBackOffice.DepositSaleMode_ConfigSetting.DepositProductID <> 0 Then
                    sqlCmd = sqlCmd & " AND ot.SaleMode NOT IN (" & enumSaleMode.Deposit & ") "
                End If
            Else
                ' Distinct is needed because joining PayDetail gives one row per matching payment.
                ' For example, a receipt paid with two payments whose types are both in
                ' specificOnlyReceiptWithPayType would otherwise be inserted twice, and its totals
                ' doubled.
                sqlCmd = sqlCmd & " Select Distinct ot.TransactionID, ot.ComputerID, ot.ShopID, ot.SessionID, ot.CloseComputerID, ot.PaidStaffID, ot.NoCustomer, " & _
                        " TransactionStatusID, ot.NoPrintBillDetail, Round(OtherAmountDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                        " Round(OtherPercentDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                        " Round(TransactionVATable, " & noDecimalDigitForCalcatePrice & "), Round(TransactionVAT, " & noDecimalDigitForCalcatePrice & "), " & _
                        " Round(TransactionExcludeVAT, " & noDecimalDigitForCalcatePrice & "), Round(ServiceCharge, " & noDecimalDigitForCalcatePrice & "), " & _
                        " Round(ServiceChargeVAT, " & noDecimalDigitForCalcatePrice & "), MemberPriceGroupID, StaffPriceGroupID, " & _
                        " DocType, ReceiptYear, ReceiptMonth, ReceiptID, ot.SaleMode, Round(ot.ReceiptPayPrice, " & noDecimalDigitForCalcatePrice & "), " & _
                        " Round(ot.ReceiptSalePrice, " & noDecimalDigitForCalcatePrice & "), Round(ot.ReceiptDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                        " Round(ot.OtherIncome, " & noDecimalDigitForCalcatePrice & "), Round(ot.OtherIncomeVAT, " & noDecimalDigitForCalcatePrice & "), " & _
                        " ot.ServiceChargePercent, ot.VATPercent " & sqlExemptVAT & _
                        " From OrderTransaction ot, SessionDetailTemp" & sessionComID & " sd, PayDetail pd " & _
                        " Where ot.TransactionStatusID IN " & receiptTransStatus & _
                        " AND sd.SessionID = ot.SessionID AND " & _
                        " sd.ComputerID = ot.CloseComputerID AND ot.TransactionID = pd.TransactionID AND ot.ComputerID = pd.ComputerID AND " & _
                        " pd.PayTypeID IN (" & specificOnlyReceiptWithPayType & ") " & whereDocType
                If clsUtilDataForBackOffice.HasSaleMode_Deposit = True And clsUtilDataForBackOffice.DepositSaleMode_ConfigSetting.DepositProductID <> 0 Then
                    sqlCmd = sqlCmd & " AND ot.SaleMode NOT IN (" & enumSaleMode.Deposit & ") "
                End If
            End If
        Else
            ' In pick mode the DocType and the receipt year, month and number come from
            ' PickTransactionDetail rather than from OrderTransaction. Receipt-range and
            ' document-type reports then follow the picked document numbering.
            sqlCmd = sqlCmd & " Select ot.TransactionID, ot.ComputerID, ot.ShopID, ot.SessionID, ot.CloseComputerID, ot.PaidStaffID, ot.NoCustomer, " & _
                            " ot.TransactionStatusID, ot.NoPrintBillDetail, Round(OtherAmountDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                             " Round(OtherPercentDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                             " Round(TransactionVATable, " & noDecimalDigitForCalcatePrice & "), Round(TransactionVAT, " & noDecimalDigitForCalcatePrice & "), " & _
                             " Round(TransactionExcludeVAT, " & noDecimalDigitForCalcatePrice & "), Round(ServiceCharge, " & noDecimalDigitForCalcatePrice & "), " & _
                             " Round(ServiceChargeVAT, " & noDecimalDigitForCalcatePrice & "), " & _
                             " ot.MemberPriceGroupID, ot.StaffPriceGroupID, " & _
                             " p.DocType, p.ReceiptYear, p.ReceiptMonth, p.ReceiptID, ot.SaleMode, Round(ot.ReceiptPayPrice, " & noDecimalDigitForCalcatePrice & "), " & _
                             " Round(ot.ReceiptSalePrice, " & noDecimalDigitForCalcatePrice & "), Round(ot.ReceiptDiscount, " & noDecimalDigitForCalcatePrice & "), " & _
                             " Round(ot.OtherIncome, " & noDecimalDigitForCalcatePrice & "), Round(ot.OtherIncomeVAT, " & noDecimalDigitForCalcatePrice & "), " & _
                             " ot.ServiceChargePercent, ot.VATPercent " & sqlExemptVAT & _
                             " From PickTransactionDetail p, OrderTransaction ot, SessionDetailTemp" & sessionComID & " sd " & _
                             " Where p.TransactionID = ot.TransactionID AND p.ComputerID = ot.ComputerID AND " & _
                             " ot.TransactionStatusID IN " & receiptTransStatus & _
                             " AND sd.SessionID = ot.SessionID AND " & _
                             " sd.ComputerID = ot.CloseComputerID " & whereDocType
        End If

        ' Every later query in this method reads SessionTransactionDetailTemp, so this insert has
        ' to complete before they run.
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Each line is joined to its OrderDiscountDetail row on all three keys. A line without a
        ' discount-detail row is therefore not copied. Amount is copied unrounded, while prices
        ' and discounts are rounded.
        sqlCmd = "Insert INTO SessionOrderDetailTemp" & sessionComID & "(SessionID, SessionComputerID, TransactionID, " & _
                    " ComputerID, OrderDetailID, ProductID, OtherFoodName, OtherProductGroupID, Amount, MemberDiscount, StaffDiscount, " & _
                    " CouponDiscount, VoucherDiscount, OtherPercentDiscount, EachProductOtherDiscount, " & _
                    " NormalPricePromotionDiscount, PricePromotionDiscount, TotalPrice, SalePrice, " & _
                    " TotalRetailPrice, ProductSetType, ShopID, SaleMode, " & _
                    " PromotionPriceID, PromotionNPriceID, TransactionStatusID, OrderStatusID, DocType) " & _
                    " Select ot.SessionID, ot.SessionComputerID, ot.TransactionID, ot.ComputerID, od.OrderDetailID,  " & _
                    " od.ProductID, od.OtherFoodName, od.OtherProductGroupID, od.Amount, Round(odd.MemberDiscount, " & noDecimalDigitForCalcatePrice & "),  " & _
                    " Round(odd.StaffDiscount, " & noDecimalDigitForCalcatePrice & "), Round(odd.CouponDiscount, " & noDecimalDigitForCalcatePrice & "),  " & _
                    " Round(odd.VoucherDiscount," & noDecimalDigitForCalcatePrice & "), Round(odd.OtherPercentDiscount, " & noDecimalDigitForCalcatePrice & "),  " & _
                    " Round(odd.EachProductOtherDiscount, " & noDecimalDigitForCalcatePrice & "), 0,  " & _
                    " Round(odd.PricePromotionDiscount, " & noDecimalDigitForCalcatePrice & "), Round(odd.TotalPrice, " & noDecimalDigitForCalcatePrice & "),  " & _
                    " Round(odd.SalePrice, " & noDecimalDigitForCalcatePrice & "), Round(odd.TotalRetailPrice, " & noDecimalDigitForCalcatePrice & "),  " & _
                    " od.ProductSetType, ot.ShopID, od.SaleMode, od.PromotionPriceID, od.PromotionNPriceID, ot.TransactionStatusID,  " & _
                    " od.OrderStatusID, ot.DocType " & _
                    " From SessionTransactionDetailTemp" & sessionComID & " ot, OrderDetail od, OrderDiscountDetail odd " & _
                    " Where ot.TransactionID = od.TransactionID AND ot.ComputerID = od.ComputerID AND   " & _
                    " od.OrderDetailID = odd.OrderDetailID AND od.TransactionID = odd.TransactionID AND od.ComputerID = odd.ComputerID AND   " & _
                    " od.OrderStatusID IN " & orderStatus & " AND ot.TransactionStatusID IN " & receiptTransStatus & " AND   " & _
                    " od.ProductSetType NOT IN " & productSetNotInclude
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Status 2 is folded into status 1 at this point. Every report that filters or groups on
        ' OrderStatusID then treats the two as one value.
        sqlCmd = "Update SessionOrderDetailTemp" & sessionComID & " Set OrderStatusID = " & _
                    "1" & " Where OrderStatusID = " & "2"
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' For lines with a PromotionPriceID, the promotion discount is rebuilt as retail minus
        ' charged price, and TotalPrice is raised back to the retail price. For example,
        ' TotalRetailPrice 120 and TotalPrice 100 give NormalPricePromotionDiscount 20 and
        ' TotalPrice 120. Set-part rows with a negative ProductSetType are skipped.
        sqlCmd = "Update SessionOrderDetailTemp" & sessionComID & " Set NormalPricePromotionDiscount = Round(TotalRetailPrice, " & _
                    noDecimalDigitForCalcatePrice & ") - Round(TotalPrice, " & noDecimalDigitForCalcatePrice & "), " & _
                    "TotalPrice = Round(TotalRetailPrice, " & noDecimalDigitForCalcatePrice & ") Where PromotionPriceID <> 0 AND " & _
                    "ProductSetType >= 0 "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' This does the same for PromotionNPriceID, but only where the order detail recorded no
        ' PricePromotionDiscount. It runs after the previous update. So on a line that has both
        ' ids, TotalPrice already equals TotalRetailPrice, and the difference computed here is 0.
        sqlCmd = "Update SessionOrderDetailTemp" & sessionComID & " Set PricePromotionDiscount = Round(TotalRetailPrice, " & _
                 noDecimalDigitForCalcatePrice & ") - Round(TotalPrice, " & noDecimalDigitForCalcatePrice & "), " & _
                 "TotalPrice = Round(TotalRetailPrice, " & noDecimalDigitForCalcatePrice & ") Where PromotionNPriceID <> 0 AND " & _
                 "ProductSetType >= 0 AND PricePromotionDiscount = 0 "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Totals come from OrderPromotionDiscountDetail for the copied lines only. Each
        ' DiscountPrice is rounded before it is summed. OrderingNo is the smallest CalculateOrder
        ' in the group. PromotionCount counts distinct (TransactionID, ComputerID, DiscountNo)
        ' triples, so one discount spread over three lines counts once.
        sqlCmd = "Insert INTO SessionPromotionTemp" & sessionComID & "(PriceGroupID, PromotionDiscount, " & _
                 " OtherPercentDiscount, OrderingNo, TransactionStatusID, OrderStatusID, PromotionCount) " & _
                   " Select op.PriceGroupID, Sum(Round(op.DiscountPrice, " & noDecimalDigitForCalcatePrice & ")), " & _
                   " op.OtherPercentDiscount, Min(op.CalculateOrder), " & _
                   " so.TransactionStatusID, so.OrderStatusID, Count(Distinct op.TransactionID, op.ComputerID, op.DiscountNo) as PromotionCount " & _
                   " From SessionOrderDetailTemp" & sessionComID & " so, OrderPromotionDiscountDetail op " & _
                   " Where so.TransactionID = op.TransactionID AND so.ComputerID = op.ComputerID AND " & _
                   "so.OrderDetailID = op.OrderDetailID Group by op.PriceGroupID, so.TransactionStatusID, so.OrderStatusID, op.OtherPercentDiscount "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' This adds the price promotions built by the two updates above that have no matching
        ' OrderPromotionDiscountDetail row for that promotion id. The LEFT JOIN with IS NULL keeps
        ' amounts already inserted by the previous statement from being counted twice. These rows
        ' have OrderingNo 0 and OtherPercentDiscount 0, and they count order lines. UNION removes
        ' identical rows.
        sqlCmd = "Insert INTO SessionPromotionTemp" & sessionComID & "(PriceGroupID, PromotionDiscount, " & _
                    " OtherPercentDiscount, OrderingNo, TransactionStatusID, OrderStatusID, PromotionCount) " & _
                    " Select so.PromotionNPriceID, Sum(so.PricePromotionDiscount), 0, 0, so.TransactionStatusID, so.OrderStatusID, " & _
                    " Count(*) as PromotionCount " & _
                    " From SessionOrderDetailTemp" & sessionComID & " so LEFT OUTER JOIN OrderPromotionDiscountDetail op ON " & _
                    " so.TransactionID = op.TransactionID AND so.ComputerID = op.ComputerID AND so.OrderDetailID = op.OrderDetailID AND " & _
                    " so.PromotionNPriceID = op.PriceGroupID " & _
                    " Where so.PricePromotionDiscount <> 0 AND so.PromotionNPriceID <> 0 AND op.OrderDetailID IS NULL " & _
                    "Group by so.PromotionNPriceID, so.TransactionStatusID, so.OrderStatusID " & _
                    " UNION " & _
                    " Select so.PromotionPriceID, Sum(so.NormalPricePromotionDiscount), 0, 0, so.TransactionStatusID, so.OrderStatusID, " & _
                    " Count(*) as PromotionCount " & _
                    " From SessionOrderDetailTemp" & sessionComID & " so LEFT OUTER JOIN OrderPromotionDiscountDetail op ON " & _
                    " so.TransactionID = op.TransactionID AND so.ComputerID = op.ComputerID AND so.OrderDetailID = op.OrderDetailID AND " & _
                    " so.PromotionPriceID = op.PriceGroupID " & _
                    " Where so.NormalPricePromotionDiscount <> 0 AND so.PromotionPriceID <> 0 AND op.OrderDetailID IS NULL " & _
                    "Group by so.PromotionPriceID, so.TransactionStatusID, so.OrderStatusID "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' The redeem tables are built only on request. DropSessionTempTable must be given the same
        ' isIncludeRedeem value for them to be removed.
        If isIncludeRedeem = True Then
            sqlCmd = "Drop Table If Exists SessionRedeemOrderDetailTemp" & sessionComID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)

            ' Holds one row per redeemed item, taken from RedeemPointOrderDetail.
            ' IsCreateVoucherCoupon is compared against IsFoodProduct values by the redeem reports
            ' to tell products, vouchers and payment redeems apart.
            sqlCmd = "Create Table If Not Exists SessionRedeemOrderDetailTemp" & sessionComID & " (" & _
                        "SessionID int Not Null,  " & _
                        "SessionComputerID int Not Null, " & _
                        "TransactionID int Not Null, " & _
                        "ComputerID int Not Null,  " & _
                        "OrderDetailID int Not Null, " & _
                        "RedeemID int NOT NULL, " & _
                        "ProductID int Not Null, " & _
                        "Amount decimal(10,4),  " & _
                        "IsCreateVoucherCoupon tinyint, " & _
                        "VoucherTypeID int NOT NULL, " & _
                        "TypeID int NOT NULL,  " & _
                        "PointPerUnit decimal(18,4), " & _
                        "TotalPoint decimal(18,4), " & _
                        "PaymentAmount decimal(18,4),  " & _
                        "TransactionStatusID int NOT NULL, " & _
                        "ShopID int NOT NULL, " & _
                        "IsForPayment tinyint NOT NULL); "
            dbUtil.sqlExecute(sqlCmd, objcnn)

            sqlCmd = "ALTER TABLE SessionRedeemOrderDetailTemp" & sessionComID & " ADD INDEX SessionProductTempIndex (ProductID);"
            dbUtil.sqlExecute(sqlCmd, objcnn)

            sqlCmd = "Drop Table If Exists SessionRedeemTransactionDetailTemp" & sessionComID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)

            ' Holds the redeem transactions of the selected sessions. These are filtered with the
            ' same status list as sales.
            sqlCmd = "Create Table If Not Exists SessionRedeemTransactionDetailTemp" & sessionComID & " (" & _
                        "TransactionID int Not Null, " & _
                        "ComputerID int Not Null, " & _
                        "ShopID int NOT NULL, " & _
                        "SessionID int NOT NULL,  " & _
                        "SessionComputerID int NOT NULL, " & _
                        "TransactionStatusID int NOT NULL, " & _
                        "DocType int NOT NULL, " & _
                        "ReceiptYear int NOT NULL,  " & _
                        "ReceiptMonth tinyint NOT NULL, " & _
                        "ReceiptID int NOT NULL, " & _
                        "TotalRedeemPoint decimal(18,4) NOT NULL, " & _
                        " PaymentAmount decimal(18,4) NOT NULL, " & _
                         "IsForPayment tinyint NOT NULL); "
            dbUtil.sqlExecute(sqlCmd, objcnn)

            ' Unlike sales, redeem transactions are matched to sessions on their own ComputerID,
            ' and SessionComputerID is filled with that same ComputerID.
            sqlCmd = "Insert INTO SessionRedeemTransactionDetailTemp" & sessionComID & "(TransactionID, ComputerID, " & _
                         " ShopID, SessionID, SessionComputerID, TransactionStatusID, DocType, ReceiptYear, ReceiptMonth, ReceiptID, " & _
                         " TotalRedeemPoint, PaymentAmount, IsForPayment) " & _
                         " Select ot.TransactionID, ot.ComputerID, ot.ShopID, ot.SessionID, ot.ComputerID, ot.TransactionStatusID, " & _
                         " DocType, ReceiptYear, ReceiptMonth, ReceiptID, ot.TotalRedeemPoint, Round(PaymentAmount, " & noDecimalDigitForCalcatePrice & "), " & _
                         "IsForPayment " & _
                         " From RedeemPointOrderTransaction ot, SessionDetailTemp" & sessionComID & " sd " & _
                         " Where ot.TransactionStatusID IN " & receiptTransStatus & _
                         " AND sd.SessionID = ot.SessionID AND " & _
                         " sd.ComputerID = ot.ComputerID "

            dbUtil.sqlExecute(sqlCmd, objcnn)

            ' The redeem line insert reads the redeem transaction table, so it must run after the
            ' previous insert.
            sqlCmd = "Insert INTO SessionRedeemOrderDetailTemp" & sessionComID & "(SessionID, SessionComputerID, TransactionID, " & _
                    " ComputerID, OrderDetailID, RedeemID, ProductID, Amount, IsCreateVoucherCoupon, VoucherTypeID, TypeID, " & _
                    " PointPerUnit, TotalPoint, PaymentAmount, TransactionStatusID, ShopID, IsForPayment) " & _
                    " Select ot.SessionID, ot.SessionComputerID, ot.TransactionID, ot.ComputerID, od.OrderDetailID,  " & _
                    " od.RedeemID, od.ProductID, od.Amount, od.IsCreateVoucherCoupon, od.VoucherTypeID, od.TypeID,  " & _
                    " od.PointPerUnit, od.TotalPoint, od.PaymentAmount, ot.TransactionStatusID, ot.ShopID, ot.IsForPayment " & _
                    " From SessionRedeemTransactionDetailTemp" & sessionComID & " ot, RedeemPointOrderDetail od " & _
                    " Where ot.TransactionID = od.TransactionID AND ot.ComputerID = od.ComputerID AND  " & _
                    " ot.TransactionStatusID IN " & receiptTransStatus & " "

            dbUtil.sqlExecute(sqlCmd, objcnn)
        End If

        ' The result carries no status: every path through the method returns 0.
        Return 0
    End Function

    ''' <summary>
    ''' Drops the tables that SQLTempOrderDetailInSession created for this sessionComID.
    ''' SessionPayByCreditCardDetail and the PreviousSession* tables are created and dropped inside
    ''' their own methods, so they are not listed here. Drop Table If Exists makes repeated calls
    ''' harmless.
    ''' </summary>
    Public Shared Function DropSessionTempTable(ByVal dbUtil As CDBUtil, objcnn As MySql.Data.MySqlClient.MySqlConnection, sessionComID As Integer, isIncludeRedeem As Boolean) As Integer
        Dim sqlCmd As String

        sqlCmd = "Drop Table If Exists SessionOrderDetailTemp" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists SessionTransactionDetailTemp" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists SessionPromotionTemp" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists SessionDetailTemp" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        If isIncludeRedeem = True Then
            sqlCmd = "Drop Table If Exists SessionRedeemOrderDetailTemp" & sessionComID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)

            sqlCmd = "Drop Table If Exists SessionRedeemTransactionDetailTemp" & sessionComID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns one row per order line, not a total, with the product, group and shop names
    ''' attached. The caller can then aggregate or print lines in report order. Lines whose
    ''' ProductID has no Products row drop out of the inner join.
    ''' </summary>
    Public Shared Function GetSaleAllProductSummaryDisplayInSession(ByVal dbUtil As CDBUtil, objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                                    sessionComID As Integer, transStatus As String, orderStatus As String, _
                                                                    groupSummaryType As Integer, langIDForProductGroupName As Integer, _
                                                                    langIDForProductName As Integer) As DataTable
        Dim sqlCmd As String
        Dim strGroupSQL As String
        Dim strSelectSQL As String
        ' The two String…InSQLStatement helpers return SQL expression text for the name in the
        ' requested language. That text is placed directly in the select list before the alias.
        Dim strProductNameSQL As String = StringForProductNameInSQLStatement(langIDForProductName)
        Dim strSummaryByGroupName As String = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)
        ' transStatus and orderStatus are comma-separated lists. An empty one adds no filter, so
        ' passing "" for both returns every line in the table.
        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        ' The case chooses the outer grouping key. FORALLSALEMODE selects a constant 0 and adds
        ' nothing to the ORDER BY, so all sale modes merge. FOROTHERRECEIPT orders by DocType. Any
        ' other value orders by SaleMode.
        Select Case groupSummaryType
            Case GROUPSUMMARYSESSION_FORALLSALEMODE
                strSelectSQL = " 0 as SaleMode, "
                strGroupSQL = " "
            Case GROUPSUMMARYSESSION_FOROTHERRECEIPT
                strSelectSQL = " sd.DocType, "
                strGroupSQL = " sd.DocType, "
            Case Else
                strSelectSQL = " sd.SaleMode, "
                strGroupSQL = " sd.SaleMode, "
        End Select
        ' The ORDER BY sorts by shop, then the chosen key, then group order and product order.
        ' ProductSetType DESC lists a set header before its parts when their set types are higher.
        sqlCmd = "Select " & strSelectSQL & strProductNameSQL & " as ProductName, " & strSummaryByGroupName & " as GroupName,  " & _
                 " pg.ProductGroupID as GroupID, sd.Amount as TotalAmount,  " & _
                 " sd.TotalPrice as TotalSalePrice, pl.ProductLevelName as ShopName, " & _
                 "sd.ProductSetType, sd.OrderStatusID From SessionOrderDetailTemp" & sessionComID & " sd, Products p, ProductDept pd, " & _
                 "  ProductGroup pg, ProductLevel pl Where sd.ProductID = p.ProductID AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND  " & _
                 " sd.ShopID = pl.ProductLevelID " & whereSQL & _
                 "Order by ShopName, " & strGroupSQL & "pg.ProductGroupOrdering, GroupName, GroupID,  p.ProductOrdering, ProductName, sd.ProductSetType DESC "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals amount, charged price and discount per shop and product group. TotalDiscount is
    ''' TotalPrice minus SalePrice. For example, a line with TotalPrice 120 and SalePrice 100 adds
    ''' 20.
    ''' </summary>
    Public Shared Function GetSaleSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                   ByVal sessionComID As Integer, _
                                                    ByVal transStatus As String, ByVal orderStatus As String, ByVal saleSummaryType As Integer, _
                                                    ByVal langIDForProductGroupName As Integer) As DataTable
        Dim strGroupSQL As String
        Dim strSelectSQL As String
        Dim strOrderSQL As String
        Dim strSummaryByGroupName As String = ""
        strSummaryByGroupName = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)

        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        ' Each known type adds its key and the shop columns to the select, GROUP BY and ORDER BY.
        ' With an unknown type all three strings are empty, so rows are grouped by shop and group
        ' only, and no shop columns are selected.
        Select Case saleSummaryType
            Case SALESUMMARYSESSION_BYRECEIPT
                strSelectSQL = " sd.DocType, pl.ProductLevelCode as ShopCode, pl.ProductLevelName as ShopName, pl.ProductLevelID as ShopID, "
                strGroupSQL = "sd.DocType, "
                strOrderSQL = "ShopCode, ShopName, sd.DocType, "
            Case SALESUMMARYSESSION_BYSALEMODE
                strSelectSQL = " sd.SaleMode, pl.ProductLevelCode as ShopCode, pl.ProductLevelName as ShopName, pl.ProductLevelID as ShopID, "
                strGroupSQL = "sd.SaleMode, "
                strOrderSQL = "ShopCode, ShopName, sd.SaleMode, "
            Case SALESUMMARYSESSION_BYALLSALEMODE
                strSelectSQL = " 0 as SaleMode, pl.ProductLevelCode as ShopCode, pl.ProductLevelName as ShopName, pl.ProductLevelID as ShopID, "
                strGroupSQL = " "
                strOrderSQL = "ShopCode, ShopName, "
            Case Else
                strSelectSQL = ""
                strGroupSQL = ""
                strOrderSQL = ""
        End Select
        Dim sqlCmd As String
        ' The GROUP BY always includes the shop and group columns, and the chosen key is put in
        ' front of them. BYALLSALEMODE selects a literal 0 as SaleMode without grouping on it, so
        ' every sale mode falls into the same totals.
        sqlCmd = "Select " & strSelectSQL & strSummaryByGroupName & " as GroupName, " & _
                  "pg.ProductGroupID as GroupID,  Sum(sd.Amount) as TotalAmount, " & _
                 "Sum(sd.TotalPrice) as TotalSalePrice, Sum(sd.TotalPrice - sd.SalePrice) as TotalDiscount From SessionOrderDetailTemp" & sessionComID & " sd, " & _
                 "Products p, ProductDept pd, ProductGroup pg, ProductLevel pl " & _
                 "Where sd.ProductID = p.ProductID And p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND   " & _
                 "sd.ShopID = pl.ProductLevelID " & whereSQL & _
                 " Group by " & strGroupSQL & "pl.ProductLevelCode, " & _
                 "pl.ProductLevelName, pg.ProductGroupName, pl.ProductLevelID, pg.ProductGroupID,  " & _
                 " pg.ProductGroupOrdering Order by " & _
                 strOrderSQL & "pg.ProductGroupOrdering, GroupName, GroupID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals the order lines whose ProductID is 0, which the product-joined reports cannot reach
    ''' through Products. When isListOtherProduct is set, the totals are split by OtherFoodName.
    ''' </summary>
    Public Shared Function GetSaleSummaryOtherProductInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                               ByVal sessionComID As Integer, _
                                                                ByVal transStatus As String, ByVal orderStatus As String, ByVal saleSummaryType As Integer, _
                                                                ByVal isListOtherProduct As Boolean) As DataTable
        Dim sqlCmd As String
        Dim strGroupSQL As String
        Dim strSelectSQL As String
        Dim strGroupOtherProductSQL As String
        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        ' strGroupSQL carries the GROUP BY columns. strGroupOtherProductSQL carries the ORDER BY
        ' columns, written without the sd alias. In BYALLSALEMODE nothing is grouped, but results
        ' are still ordered by the constant SaleMode alias.
        Select Case saleSummaryType
            Case SALESUMMARYSESSION_BYRECEIPT
                strSelectSQL = " sd.DocType, "
                strGroupSQL = " sd.DocType "
                strGroupOtherProductSQL = " DocType "
            Case SALESUMMARYSESSION_BYSALEMODE
                strSelectSQL = " sd.SaleMode, "
                strGroupSQL = " sd.SaleMode "
                strGroupOtherProductSQL = " SaleMode "
            Case SALESUMMARYSESSION_BYALLSALEMODE
                strSelectSQL = " 0 as SaleMode, "
                strGroupSQL = ""
                strGroupOtherProductSQL = " SaleMode "
            Case Else
                strSelectSQL = ""
                strGroupSQL = ""
                strGroupOtherProductSQL = ""
        End Select
        ' The separator is added only when a key is already present. For example, BYRECEIPT gives
        ' " sd.DocType , sd.OtherFoodName ", while an unknown type gives only "sd.OtherFoodName ".
        If isListOtherProduct = True Then
            strSelectSQL = strSelectSQL & "sd.OtherFoodName as ProductName, "
            If strGroupSQL <> "" Then
                strGroupSQL = strGroupSQL & ", "
            End If
            strGroupSQL = strGroupSQL & "sd.OtherFoodName "
            If strGroupOtherProductSQL <> "" Then
                strGroupOtherProductSQL = strGroupOtherProductSQL & ", "
            End If
            strGroupOtherProductSQL = strGroupOtherProductSQL & "OtherFoodName "
        End If
        ' RecordCount lets the caller tell a real total from an empty result. The GROUP BY clause
        ' is appended only when there is a grouping column.
        sqlCmd = "Select " & strSelectSQL & _
                 " Sum(sd.Amount) as TotalAmount, Sum(sd.TotalPrice) as TotalSalePrice, " & _
                 "Sum(sd.SalePrice) as SalePrice, Count(*) as RecordCount From SessionOrderDetailTemp" & sessionComID & " sd " & _
                 "Where sd.ProductID = 0 " & whereSQL
        If strGroupSQL <> "" Then
            sqlCmd = sqlCmd & "Group by " & strGroupSQL
        End If

        If strGroupOtherProductSQL <> "" Then
            sqlCmd = sqlCmd & " Order By " & strGroupOtherProductSQL
        End If
        Dim dtResult As DataTable
        dtResult = dbUtil.List(sqlCmd, objCnn)
        ' A query with aggregates and no GROUP BY still returns one row when nothing matches, with
        ' Count 0 and null sums. That row is cleared here so the caller gets an empty table. A
        ' single grouped row with a real count is kept.
        If dtResult.Rows.Count = 1 Then
            If dtResult.Rows(0)("RecordCount") = 0 Then
                dtResult.Rows.Clear()
            End If
        End If
        Return dtResult
    End Function

    ''' <summary>
    ''' Lists the sessions recorded in SessionDetailTemp with their shop and computer details,
    ''' ordered by date, computer and open time. sessionComputerID is only the table-name suffix; it
    ''' is not a filter.
    ''' </summary>
    Public Shared Function GetSelectSessionDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                  sessionComputerID As Integer) As DataTable
        Dim sqlCmd As String
        sqlCmd = "Select SessionDate, OpenSessionAmount, CloseSessionAmount, OpenSessionDateTime, CloseSessionDateTime, " & _
                 " ss.ProductLevelID, ProductLevelName, c.ComputerName, " & _
                 "ShopType, OpenStaffID, CloseStaffID, ss.ComputerID, ss.IsEndDaySession, c.POSFunction " & _
                 "From Session ss, ProductLevel pl, ComputerName c, SessionDetailTemp" & sessionComputerID & " sd " & _
                 " Where ss.SessionID = sd.SessionID AND ss.ComputerID = sd.ComputerID AND ss.ComputerID = c.ComputerID AND  " & _
                 " ss.ProductLevelID = pl.ProductLevelID Order By ss.SessionDate, ss.ComputerID, ss.OpenSessionDateTime, ss.CloseSessionDateTime "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals per department, but only for product groups with PrintDeptForSession = 1. Groups set
    ''' to 0 are covered by GetSaleProductSummaryDeptNotDisplayInSession.
    ''' </summary>
    Public Shared Function GetSaleDeptSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                       ByVal sessionComID As Integer, _
                                                        transStatus As String, orderStatus As String, groupSummaryType As Integer, _
                                                        langIDForProductGroupName As Integer, langIDForProductDeptName As Integer) As DataTable
        Dim sqlCmd As String
        Dim strGroupSQL As String
        Dim strSelectSQL As String
        Dim strDeptNameSQL As String
        Dim strSummaryByGroupName As String = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)
        strDeptNameSQL = StringForProductDeptNameInSQLStatement(langIDForProductDeptName)

        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        ' This uses the same grouping-key choice as GetSaleAllProductSummaryDisplayInSession. The
        ' key is put in front of both the GROUP BY and the ORDER BY after ShopName.
        Select Case groupSummaryType
            Case GROUPSUMMARYSESSION_FORALLSALEMODE
                strSelectSQL = " 0 as SaleMode, "
                strGroupSQL = " "
            Case GROUPSUMMARYSESSION_FOROTHERRECEIPT
                strSelectSQL = " sd.DocType, "
                strGroupSQL = " sd.DocType, "
            Case Else
                strSelectSQL = " sd.SaleMode, "
                strGroupSQL = " sd.SaleMode, "
        End Select
        sqlCmd = "Select " & strSelectSQL & strDeptNameSQL & " as DeptName, pd.ProductDeptID as DeptID, " & _
                 strSummaryByGroupName & " as GroupName, pg.ProductGroupID as GroupID,  " & _
                 "  Sum(sd.Amount) as TotalAmount, Sum(sd.TotalPrice) as TotalSalePrice,  " & _
                 "  pl.ProductLevelName as ShopName " & _
                 "From SessionOrderDetailTemp" & sessionComID & " sd, Products p, ProductDept pd,  " & _
                 " ProductGroup pg, ProductLevel pl " & _
                 "Where sd.ProductID = p.ProductID AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND    " & _
                 " sd.ShopID = pl.ProductLevelID AND pg.PrintDeptForSession = 1 " & whereSQL & _
                 " Group by " & strGroupSQL & "pg.ProductGroupName, pg.ProductGroupID, pd.ProductDeptName, pd.ProductDeptID,  " & _
                 " pl.ProductLevelName, pg.ProductGroupOrdering, pd.ProductDeptOrdering Order by ShopName, " & strGroupSQL & _
                 "pg.ProductGroupOrdering, GroupName, GroupID,  pd.ProductDeptOrdering, DeptName, DeptID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals per product within department. It is limited to groups with PrintDeptForSession = 1
    ''' and departments with PrintProductForSession = 1. ProductSetType and OrderStatusID are part
    ''' of the GROUP BY, so the same product appears once per set type and order status.
    ''' </summary>
    Public Shared Function GetSaleProductSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                          ByVal sessionComID As Integer, _
                                                          transStatus As String, orderStatus As String, groupSummaryType As Integer, _
                                                          langIDForProductGroupName As Integer, langIDForProductDeptName As Integer, _
                                                          langIDForProductName As Integer) As DataTable

        Dim strGroupSQL As String
        Dim strSelectSQL As String
        Dim strDeptNameSQL As String
        Dim strSummaryByGroupName As String = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)
        strDeptNameSQL = StringForProductDeptNameInSQLStatement(langIDForProductDeptName)
        Dim strProductNameSQL As String = StringForProductNameInSQLStatement(langIDForProductName)

        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        Select Case groupSummaryType
            Case GROUPSUMMARYSESSION_FORALLSALEMODE
                strSelectSQL = " 0 as SaleMode, "
                strGroupSQL = " "
            Case GROUPSUMMARYSESSION_FOROTHERRECEIPT
                strSelectSQL = " sd.DocType, "
                strGroupSQL = " sd.DocType, "
            Case Else
                strSelectSQL = " sd.SaleMode, "
                strGroupSQL = " sd.SaleMode, "
        End Select
        Dim sqlCmd As String
        ' Grouping on p.ProductID as well as the name means two products with the same name stay
        ' on separate rows.
        sqlCmd = "Select " & strSelectSQL & strProductNameSQL & " as ProductName, " & _
                strDeptNameSQL & " as DeptName,   " & _
                 "pd.ProductDeptID as DeptID, " & strSummaryByGroupName & " as GroupName,   " & _
                 "pg.ProductGroupID as GroupID, Sum(sd.Amount) as TotalAmount,   " & _
                  "Sum(sd.TotalPrice) as TotalSalePrice, pl.ProductLevelName as ShopName, sd.ProductSetType, sd.OrderStatusID " & _
                 "From SessionOrderDetailTemp" & sessionComID & " sd, Products p, ProductDept pd,   " & _
                 "ProductGroup pg, ProductLevel pl " & _
                 "Where sd.ProductID = p.ProductID AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND   " & _
                 "sd.ShopID = pl.ProductLevelID AND pg.PrintDeptForSession = 1 AND   " & _
                 "pd.PrintProductForSession = 1 " & whereSQL & _
                  " Group by " & strGroupSQL & "pl.ProductLevelName, pg.ProductGroupName, pg.ProductGroupID, pd.ProductDeptName,   " & _
                 "pd.ProductDeptID, p.ProductName, p.ProductID, pg.ProductGroupOrdering,   " & _
                 "pd.ProductDeptOrdering, p.ProductOrdering, sd.ProductSetType, sd.OrderStatusID " & _
                 "Order by ShopName, " & strGroupSQL & _
                 "pg.ProductGroupOrdering, GroupName, GroupID,  pd.ProductDeptOrdering, DeptName, DeptID, " & _
                 "p.ProductOrdering, ProductName, sd.ProductSetType "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals per product for groups with PrintDeptForSession = 0 whose departments still have
    ''' PrintProductForSession = 1. Together with GetSaleProductSummaryInSession this covers both
    ''' group settings without overlap.
    ''' </summary>
    Public Shared Function GetSaleProductSummaryDeptNotDisplayInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                                        ByVal sessionComID As Integer, _
                                                                        transStatus As String, orderStatus As String, groupSummaryType As Integer, _
                                                                        langIDForProductGroupName As Integer, langIDForProductName As Integer) As DataTable

        Dim strGroupSQL As String
        Dim strSelectSQL As String
        Dim strSummaryByGroupName As String = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)
        Dim strProductNameSQL As String = StringForProductNameInSQLStatement(langIDForProductName)

        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        Select Case groupSummaryType
            Case GROUPSUMMARYSESSION_FORALLSALEMODE
                strSelectSQL = " 0 as SaleMode, "
                strGroupSQL = " "
            Case GROUPSUMMARYSESSION_FOROTHERRECEIPT
                strSelectSQL = " sd.DocType, "
                strGroupSQL = " sd.DocType, "
            Case Else
                strSelectSQL = " sd.SaleMode, "
                strGroupSQL = " sd.SaleMode, "
        End Select
        Dim sqlCmd As String
        ' The GROUP BY starts with the shop name and then the chosen key. The ORDER BY lists
        ' ProductSetType DESC last, matching the line-level report.
        sqlCmd = "Select " & strSelectSQL & strProductNameSQL & " as ProductName, " & _
                strSummaryByGroupName & " as GroupName,   " & _
                 "pg.ProductGroupID as GroupID, Sum(sd.Amount) as TotalAmount,   " & _
                  "Sum(sd.TotalPrice) as TotalSalePrice, pl.ProductLevelName as ShopName, sd.ProductSetType,   " & _
                  "sd.OrderStatusID From SessionOrderDetailTemp" & sessionComID & " sd, Products p, ProductDept pd,   " & _
                    "ProductGroup pg, ProductLevel pl " & _
                    "Where sd.ProductID = p.ProductID AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND   " & _
                    "sd.ShopID = pl.ProductLevelID AND pg.PrintDeptForSession = 0 AND   " & _
                    "pd.PrintProductForSession = 1 " & whereSQL & _
                    " Group by pl.ProductLevelName, " & strGroupSQL & "pg.ProductGroupName, pg.ProductGroupID,   " & _
                    "p.ProductName, p.ProductID, pg.ProductGroupOrdering, p.ProductOrdering, sd.ProductSetType, sd.OrderStatusID Order by " & _
                    "ShopName, " & strGroupSQL & "pg.ProductGroupOrdering, GroupName, GroupID,  " & _
                    "p.ProductOrdering, ProductName, sd.ProductSetType DESC "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals amount and charged price per shop. The Products, department and group joins are kept,
    ''' so only lines whose product links through to a group are counted. Max picks the shop code
    ''' and name, because the GROUP BY uses only ProductLevelID.
    ''' </summary>
    Public Shared Function GetSaleShopSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal sessionComID As Integer, _
                                                        ByVal transStatus As String, orderStatus As String) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        sqlCmd = "Select pl.ProductLevelID, Max(pl.ProductLevelCode) as ShopCode, Max(pl.ProductLevelName) as ShopName, " & _
                "Sum(sd.Amount) as TotalAmount, Sum(sd.TotalPrice) as TotalSalePrice From SessionOrderDetailTemp" & sessionComID & " sd, " & _
                "Products p, ProductDept pd, ProductGroup pg, ProductLevel pl " & _
                "Where sd.ProductID = p.ProductID AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND   " & _
                "sd.ShopID = pl.ProductLevelID " & whereSQL & _
                " Group by pl.ProductLevelID  Order by ShopCode, ShopName "

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals the PayDetail rows of the transactions in the working table, per pay type. With
    ''' isGroupByComputerID it splits them by the computer that closed the session. Amounts are
    ''' rounded per payment before summing. NoOfPay counts payment rows, not receipts.
    ''' </summary>
    Public Shared Function GetPayDetailSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal sessionComID As Integer, _
                                                        ByVal transStatus As String, isGroupByComputerID As Boolean, _
                                                        noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String
        Dim strComputerIDSelectSQL As String
        Dim strComputerIDGroupSQL As String
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        Else
            whereSQL = " "
        End If
        If isGroupByComputerID = True Then
            strComputerIDSelectSQL = ", sd.SessionComputerID as ComputerID "
            strComputerIDGroupSQL = ", sd.SessionComputerID "
        Else
            strComputerIDSelectSQL = " "
            strComputerIDGroupSQL = " "
        End If

        ' The IF reports the payment's SmartCardType as TypeID when the pay type has
        ' IsDisplayNameByOriginalPayType set and the payment has a non-zero SmartCardType. For
        ' example, pay type 7 with the flag set and SmartCardType 3 reports TypeID 3. The GROUP BY
        ' still uses pt.TypeID.
        sqlCmd = "Select IF (pt.IsDisplayNameByOriginalPayType <> 0 AND pd.SmartCardType <> 0, pd.SmartCardType, pt.TypeID) as TypeID, " & _
                 " pt.PayType as PayTypeName, pt.IsSale, pt.ConvertPayTypeTo, Sum(Round(pd.Amount, " & noDecimalDigitForCalculatePrice & ")) as TotalPayPrice, " & _
                 " Count(*) as NoOfPay " & strComputerIDSelectSQL & _
                "From SessionTransactionDetailTemp" & sessionComID & " sd, PayType pt, PayDetail pd " & _
                "Where sd.TransactionID = pd.TransactionID AND sd.ComputerID = pd.ComputerID AND " & _
                " pd.PayTypeID = pt.TypeID " & whereSQL & _
                "Group by pt.TypeID, pt.PayType, pt.IsSale " & strComputerIDGroupSQL & _
                "Order by pt.TypeID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals the transaction-level figures: counts, customers, VAT, service charge, receipt prices
    ''' and other income. This is done over the whole working table, or per SaleMode.
    ''' isGroupBySaleMode is a String compared with True, so it must hold text that VB can convert
    ''' to Boolean, such as "True" or "False".
    ''' </summary>
    Public Shared Function GetTransactionSummaryInSession(ByVal dbUtil As CDBUtil, objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                          sessionComID As Integer, transStatus As String, isGroupBySaleMode As String) As DataTable
        Dim sqlCmd As String
        Dim strSaleModeSelectSQL As String
        Dim strWhereSQL As String
        If transStatus <> "" Then
            strWhereSQL = " Where TransactionStatusID IN (" & transStatus & ") "
        Else
            strWhereSQL = " "
        End If
        If isGroupBySaleMode = True Then
            strSaleModeSelectSQL = "SaleMode, "
        Else
            strSaleModeSelectSQL = " "
        End If
        ' Max is used for the percentages, so a mix of rates reports only the highest one.
        ' TransactionExemptVAT holds 0 when the source column was missing at build time.
        sqlCmd = "Select " & strSaleModeSelectSQL & " Count(*) as TotalTransaction, Sum(NoCustomer) as TotalCustomer, " & _
                  " Sum(OtherAmountDiscount) as OtherAmountDiscount, Sum(TransactionVAT) as TransactionVAT, " & _
                  " Sum(TransactionVATable) as TransactionVATable,  " & _
                  "Sum(ExcludeVAT) as ExcludeVAT, Sum(ServiceCharge) as ServiceCharge, Sum(ServiceChargeVAT) as ServiceChargeVAT, " & _
                  " Sum(ReceiptPayPrice) as ReceiptPayPrice, Sum(ReceiptSalePrice) as ReceiptSalePrice, Sum(ReceiptDiscount) as ReceiptDiscount, " & _
                  " Sum(OtherIncome) as OtherIncome, Sum(OtherIncomeVAT) as OtherIncomeVAT, Sum(TransactionExemptVAT) as TransactionExemptVAT, " & _
                  " Max(ServiceChargePercent) as ServiceChargePercent, Max(VATPercent) as VATPercent From SessionTransactionDetailTemp" & sessionComID & _
                  strWhereSQL
        ' Grouping is added only in the per-SaleMode case. Otherwise the aggregates collapse into
        ' one row.
        If isGroupBySaleMode = True Then
            sqlCmd = sqlCmd & " Group By SaleMode Order By SaleMode "
        End If

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals rounded payment amounts and payment-row counts per SaleMode, over the transactions in
    ''' the working table.
    ''' </summary>
    Public Shared Function GetPayDetailSumaryBySaleMode(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal sessionComID As Integer, _
                                                        ByVal transStatus As String, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        Else
            whereSQL = " "
        End If

        sqlCmd = "Select sd.SaleMode, Sum(Round(pd.Amount, " & noDecimalDigitForCalculatePrice & ")) as TotalPayPrice, " & _
                "Count(*) as NoOfPay From SessionTransactionDetailTemp" & sessionComID & " sd, PayDetail pd " & _
                "Where sd.TransactionID = pd.TransactionID AND sd.ComputerID = pd.ComputerID " & whereSQL & _
                "Group by sd.SaleMode Order by sd.SaleMode "

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Returns the lowest and highest receipt number for each document header, year and month. Rows
    ''' with year or month 0 are skipped. The document header is taken from the DocumentType rows
    ''' with LangID 1.
    ''' </summary>
    Public Shared Function GetTransactionMinMaxReceiptInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal sessionComID As Integer, ByVal frontSystemType As Integer, _
                                                                transStatus As String) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String = " "
        If transStatus <> "" Then
            whereSQL = whereSQL & " AND ot.TransactionStatusID IN (" & transStatus & ") "
        End If
        ' frontSystemType 0 uses the shop-wide DocumentType rows, those with ComputerID 0. Any
        ' other value uses the rows defined for the computer that closed the session.
        If frontSystemType = 0 Then
            whereSQL = whereSQL & " AND dt.ComputerID = 0 "
        Else
            whereSQL = whereSQL & " AND dt.ComputerID = ot.SessionComputerID "
        End If
        sqlCmd = "Select dt.DocumentTypeHeader, ot.ReceiptYear, ot.ReceiptMonth, Max(ReceiptID) as MaxReceiptID, " & _
                 "Min(ReceiptID) as MinReceiptID From SessionTransactionDetailTemp" & sessionComID & " ot, DocumentType dt " & _
                 "Where ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND ot.ReceiptYear <> 0 AND ot.ReceiptMonth <> 0 " & _
                  whereSQL & _
                  "Group By dt.DocumentTypeHeader, ot.ReceiptYear, ot.ReceiptMonth "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Sums the changes logged in HistoryOfChangeDetailSubmitOrder for one shop between the start
    ''' and end of the sessions. This covers only the front functions picked below. It reads
    ''' SessionDetailTemp for the time window but not the transaction working table, so it queries
    ''' OrderTransaction directly.
    ''' </summary>
    Public Shared Function GetDeleteOrderSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal isGroupByEachType As Boolean, _
                                                        transStatus As String, voidTransStatus As String, _
                                                        shopID As Integer, onlyFromComID As Integer, sessionComID As Integer, _
                                                          noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        ' The two lists are joined into one IN list. For example, "2" and "3" become "2, 3".
        Dim newtransStatus As String = transStatus & ", " & voidTransStatus

        sqlCmd = "Select s.*, c.POSFunction From Session s, SessionDetailTemp" & sessionComID & " sd, ComputerName c " & _
                        " Where s.SessionID = sd.SessionID AND s.ComputerID = sd.ComputerID AND s.ComputerID = c.ComputerID "
        ' An empty session table means there is no time window, so an empty DataTable is returned.
        Dim dtSessionDetail As DataTable = dbUtil.List(sqlCmd, objCnn)
        If dtSessionDetail.Rows.Count = 0 Then
            Return New DataTable
        End If
        ' A Date that is Nothing equals Date.MinValue. The loop uses that value to mean "not yet
        ' set".
        Dim fromDateTime As Date = Nothing
        Dim toDateTime As Date = Nothing
        Dim isEndSession As Boolean
        Dim i As Integer
        isEndSession = False
        For i = 0 To dtSessionDetail.Rows.Count - 1
            If IsDBNull(dtSessionDetail.Rows(i)("OpenSessionDateTime")) = False Then
                ' This keeps the earliest open time across the sessions. For example, sessions
                ' opening at 08:00 and 07:30 leave fromDateTime at 07:30.
                If fromDateTime > dtSessionDetail.Rows(i)("OpenSessionDateTime") Or fromDateTime = Nothing Then
                    fromDateTime = dtSessionDetail.Rows(i)("OpenSessionDateTime")
                End If
            Else
                ' A null open time is replaced by Date.MinValue only in the in-memory row. The
                ' database is not changed.
                dtSessionDetail.Rows(i)("OpenSessionDateTime") = Date.MinValue
            End If

            If IsDBNull(dtSessionDetail.Rows(i)("CloseSessionDateTime")) = False Then
                ' This keeps the latest close time across the sessions.
                If toDateTime < dtSessionDetail.Rows(i)("CloseSessionDateTime") Or toDateTime = Nothing Then
                    toDateTime = dtSessionDetail.Rows(i)("CloseSessionDateTime")
                End If
            Else
                ' A session still open on a computer whose POSFunction is not TSC means the window
                ' must run up to now. Open sessions on TSC computers do not extend the window.
                If dtSessionDetail.Rows(i)("POSFunction") <> POSFunctionType.TSC Then
                    isEndSession = True
                End If
            End If
        Next
        ' If no session had an open time, the window starts at the first session's SessionDate.
        If fromDateTime = Nothing Then
            fromDateTime = dtSessionDetail.Rows(0)("SessionDate")
        End If
        ' If no session had a close time, the window ends at the server's current time.
        If toDateTime = Nothing Then
            isEndSession = True
        End If

        Dim toDateTimeForQuery As String = ""
        Dim fromDateTimeForQuery As String = FormatDateTimeForMySQL(fromDateTime)
        If isEndSession = True Then
            ' The server's clock is used rather than the local one, so the window end matches
            ' timestamps written by the server.
            toDateTimeForQuery = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        Else
            toDateTimeForQuery = FormatDateTimeForMySQL(toDateTime)
        End If
        ' dtSessionDetail is reused here to hold the FrontFunctionDescription rows, those shown in
        ' reports and belonging to group 1.
        sqlCmd = "Select * From FrontFunctionDescription Where DisplayInReport = 1 AND FrontFunctionGroupID = 1 "
        dtSessionDetail = dbUtil.List(sqlCmd, objCnn)
        Dim frontIDForQuery As String = ""
        ' Only the listed function ids are collected, each followed by ", ". Other report-visible
        ' functions are ignored.
        For i = 0 To dtSessionDetail.Rows.Count - 1
            Select Case dtSessionDetail.Rows(i)("FrontFunctionID")
                Case FrontFunction.Checkout, FrontFunction.VoidTransaction, _
                    FrontFunction.AdditionalPayment, FrontFunction.ReturnStock, _
                     FrontFunction.Stock_Actual
                    frontIDForQuery = frontIDForQuery & dtSessionDetail.Rows(i)("FrontFunctionID") & ", "
            End Select
        Next
        ' When none of those functions is marked for display, the query falls back to a fixed list
        ' of four: Checkout, VoidTransaction, AdditionalPayment and ReturnStock.
        If frontIDForQuery = "" Then
            frontIDForQuery = CStr(FrontFunction.Checkout) & ", " & _
              CStr(FrontFunction.VoidTransaction) & ", " & _
                CStr(FrontFunction.AdditionalPayment) & ", " & CStr(FrontFunction.ReturnStock)
        Else
            ' This removes the trailing ", ". For example, "3, 5, " has length 6, and Mid(…, 1, 4)
            ' gives "3, 5".
            frontIDForQuery = Mid(frontIDForQuery, 1, Len(frontIDForQuery) - 2)
        End If
        Dim strOnlyFromComID As String
        ' A positive onlyFromComID limits the changes to those made on that computer. Zero or less
        ' means any computer.
        If onlyFromComID > 0 Then
            strOnlyFromComID = " AND hp.ChangeComputerID = " & onlyFromComID & " "
        Else
            strOnlyFromComID = " "
        End If
        If isGroupByEachType = False Then
            ' Each logged price is rounded before it is multiplied by the changed quantity. For
            ' example, 12.345 rounded to 2 digits is 12.35, and times 2 gives 24.70.
            sqlCmd = "Select Sum(Round(ProductPrice, " & noDecimalDigitForCalculatePrice & ") * ChangeAmount) as CancelPrice, " & _
                     "Sum(ChangeAmount) as CancelAmount From OrderTransaction ot, HistoryOfChangeDetailSubmitOrder hp " & _
                     "Where hp.ChangeDateTime >= " & fromDateTimeForQuery & " AND hp.ChangeDateTime <= " & toDateTimeForQuery & " AND " & _
                      " hp.FrontFunctionID IN (" & frontIDForQuery & ") AND hp.TransactionID = ot.TransactionID AND hp.ComputerID = ot.ComputerID AND  " & _
                     "ot.ShopID = " & shopID & " AND ot.TransactionStatusID IN (" & newtransStatus & ") " & strOnlyFromComID
        Else
            ' The grouped form returns one row per front function, with its description, ordered
            ' by that description.
            sqlCmd = "Select f.FrontFunctionID, f.Description, Sum(Round(ProductPrice, " & noDecimalDigitForCalculatePrice & ") * ChangeAmount) as CancelPrice, " & _
                     "Sum(ChangeAmount) as CancelAmount From OrderTransaction ot, HistoryOfChangeDetailSubmitOrder hp, FrontFunctionDescription f " & _
                     "Where hp.ChangeDateTime >= " & fromDateTimeForQuery & " AND hp.ChangeDateTime <= " & toDateTimeForQuery & " AND " & _
                      " hp.FrontFunctionID IN (" & frontIDForQuery & ") AND hp.FrontFunctionID = f.FrontFunctionID AND " & _
                      " hp.TransactionID = ot.TransactionID AND hp.ComputerID = ot.ComputerID AND  " & _
                     "ot.ShopID = " & shopID & " AND ot.TransactionStatusID IN (" & newtransStatus & ") " & strOnlyFromComID & _
                     "Group By f.FrontFunctionID, f.Description Order By f.Description "
        End If

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals the order lines of each transaction whose status is in voidTransStatus. Only
    ''' transactions that passed the build-time status list are in the table, so a status missing
    ''' from that list yields no rows.
    ''' </summary>
    Public Shared Function GetVoidOrderSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                         ByVal sessionComID As Integer, _
                                                          ByVal voidTransStatus As String) As DataTable
        Dim sqlCmd As String
        sqlCmd = "Select sd.TransactionID, sd.ComputerID, Sum(sd.Amount) as TotalAmount, " & _
                "Sum(sd.SalePrice) as TotalSalePrice From SessionOrderDetailTemp" & sessionComID & " sd Where " & _
                 "sd.TransactionStatusID IN (" & voidTransStatus & ") Group By sd.TransactionID, sd.ComputerID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Lists whole void transactions with their document header, in receipt order. Every row gets a
    ''' TransactionPrice column set to 0.0.
    ''' </summary>
    Public Shared Function GetVoidTransactionDetailInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal sessionComID As Integer, ByVal frontSystemType As Integer, _
                                                          ByVal voidTransStatus As String) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String = " AND ot.TransactionStatusID IN (" & voidTransStatus & ") "
        If frontSystemType = 0 Then
            whereSQL = whereSQL & " AND dt.ComputerID = 0 "
        Else
            whereSQL = whereSQL & " AND dt.ComputerID = ot.SessionComputerID "
        End If
        sqlCmd = "Select dt.DocumentTypeHeader, ot.*, 0.0 as TransactionPrice From SessionTransactionDetailTemp" & sessionComID & " ot, DocumentType dt " & _
                 "Where ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND ot.ReceiptYear <> 0 AND ot.ReceiptMonth <> 0 " & whereSQL & _
                 "Order By dt.DocumentTypeHeader, ot.ReceiptYear, ot.ReceiptMonth, ot.ReceiptID "

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Uses a working table so the payments can first be reduced to one total per card type and
    ''' bank. Names are attached afterwards with LEFT JOINs, so a card type or bank with no name row
    ''' still appears with a null name. The working table is dropped before returning.
    ''' </summary>
    Public Shared Function GetPayByCreditCardSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                             ByVal sessionComID As Integer, ByVal transStatus As String, _
                                                              noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim dtReceiptCreditCard As DataTable
        Dim whereSQL As String

        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        Else
            whereSQL = " "
        End If

        'Step 1: store the data into Temp table
        sqlCmd = "Drop Table If Exists SessionPayByCreditCardDetail" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Create Table If Not Exists SessionPayByCreditCardDetail" & sessionComID & " (" & _
                    "CreditCardType int Not Null, " & _
                    "BankNameID int Not Null, " & _
                    "TotalAmount decimal(18,4) NOT NULL, " & _
                    " NoCard int NOT NULL); "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        ' Only PayDetail rows with PayTypeID 2 are included. NoCard counts payment rows.
        sqlCmd = "Insert INTO SessionPayByCreditCardDetail" & sessionComID & _
                    "(CreditCardType, BankNameID, " & _
                    " TotalAmount, NoCard) Select pd.CreditCardType, pd.BankName," & _
                 " Sum(Round(pd.Amount, " & noDecimalDigitForCalculatePrice & ")) as Amount, Count(*) as NoCard From SessionTransactionDetailTemp" & sessionComID & " sd, " & _
                 "PayDetail pd Where sd.TransactionID = pd.TransactionID AND sd.ComputerID = pd.ComputerID AND  " & _
                 "pd.PayTypeID = 2 " & whereSQL & _
                 "Group by pd.CreditCardType, pd.BankName "
        dbUtil.sqlExecute(sqlCmd, objCnn)
        ''Step 2: Get From SessionPayByCreditCardDetail
        sqlCmd = "Select sp.CreditCardType as CCTypeID, cct.CreditCardType, sp.BankNameID, b.BankName, " & _
                 " Sum(sp.TotalAmount) as TotalPrice, Sum(NoCard) as NoCard From SessionPayByCreditCardDetail" & sessionComID & " sp LEFT OUTER JOIN CreditCardType cct ON " & _
                 " sp.CreditCardType = cct.CCTypeID LEFT OUTER JOIN BankName b ON " & _
                 " sp.BankNameID = b.BankNameID Group by sp.CreditCardType, cct.CreditCardtype, sp.BankNameID, b.BankName Order by sp.CreditCardType, sp.BankNameID "
        dtReceiptCreditCard = dbUtil.List(sqlCmd, objCnn)
        ''Step 3: Delete SessionPayByCreditCardDetail Table
        sqlCmd = "Drop Table If Exists SessionPayByCreditCardDetail" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objCnn)
        Return dtReceiptCreditCard
    End Function

    ''' <summary>
    ''' Totals PayDetail rows with PayTypeID 1 per paying staff member. The Staffs join is a LEFT
    ''' JOIN, so a PaidStaffID with no staff row is grouped under null code and names. NoReceipt
    ''' counts payment rows.
    ''' </summary>
    Public Shared Function GetPayByCashDetailByPaidStaffInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal sessionComID As Integer, _
                                                        ByVal transStatus As String, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        Else
            whereSQL = " "
        End If

        sqlCmd = "Select s.StaffCode, s.StaffFirstName, s.StaffLastName, " & _
                 "Sum(Round(pd.Amount, " & noDecimalDigitForCalculatePrice & ")) as TotalPrice, " & _
                 " Count(*) as NoReceipt From SessionTransactionDetailTemp" & sessionComID & " sd " & _
                 "INNER JOIN PayDetail pd ON sd.TransactionID = pd.TransactionID AND sd.ComputerID = pd.ComputerID " & _
                 " LEFT OUTER JOIN Staffs s ON sd.PaidStaffID = s.StaffID Where pd.PayTypeID = 1 " & whereSQL & _
                 "Group by s.StaffCode, s.StaffFirstName, s.StaffLastName Order By StaffCode, StaffFirstName "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Lists each individual payment of the pay types that carry the CashIn property, including the
    ''' payer's name and the receipt's pay price. An empty DataTable is returned when no pay type
    ''' has that property.
    ''' </summary>
    Public Shared Function GetPaymentNoteDetailInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal sessionComID As Integer, _
                                                        ByVal transStatus As String, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim dtListPayType As DataTable = ListPaymentThatSetThisPropertyID(dbUtil, objCnn, PayTypeProperty.CashIn)
        If dtListPayType.Rows.Count = 0 Then
            Return New DataTable
        End If
        Dim sqlCmd As String
        Dim strPayTypeID As String = ""
        Dim i As Integer
        ' This builds a comma-separated id list such as "4, 9, ". The trailing ", " is cut off
        ' below in the same way as in GetDeleteOrderSummaryInSession.
        For i = 0 To dtListPayType.Rows.Count - 1
            strPayTypeID = strPayTypeID & dtListPayType.Rows(i)("TypeID") & ", "
        Next
        If strPayTypeID = "" Then
            Return New DataTable
        End If
        strPayTypeID = Mid(strPayTypeID, 1, Len(strPayTypeID) - 2)
        Dim whereSQL As String
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        Else
            whereSQL = " "
        End If
        sqlCmd = "Select pd.TransactionID, pd.ComputerID, sd.ReceiptPayPrice, pd.PayTypeID, " & _
                 " Round(pd.Amount, " & noDecimalDigitForCalculatePrice & ") as Amount, pd.PaidByName From SessionTransactionDetailTemp" & sessionComID & " sd, PayDetail pd " & _
                 "Where sd.TransactionID = pd.TransactionID AND sd.ComputerID = pd.ComputerID AND " & _
                 " pd.PayTypeID IN (" & strPayTypeID & ") " & whereSQL & _
                 "Order by pd.PayTypeID, pd.PaidByName "

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Returns one row holding the total of each discount kind over the filtered lines. The price
    ''' promotion figure adds PricePromotionDiscount and NormalPricePromotionDiscount, both rebuilt
    ''' by the updates in SQLTempOrderDetailInSession.
    ''' </summary>
    Public Shared Function GetDiscountDetailInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                             ByVal sessionComID As Integer, ByVal transStatus As String, ByVal orderStatus As String) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String = ""
        If transStatus <> "" Then
            ' Here the conditions are joined with AND only when both are present, and WHERE is
            ' prefixed only if any exist. This is needed because no other condition precedes them.
            whereSQL = " sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            If whereSQL <> "" Then
                whereSQL = whereSQL & " AND "
            End If
            whereSQL = whereSQL & " sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        If whereSQL <> "" Then
            whereSQL = " Where " & whereSQL
        End If
        sqlCmd = "Select Sum(sd.OtherPercentDiscount) as OtherPercentDiscount, Sum(sd.EachProductOtherDiscount) as EachProductOtherDiscount, " & _
                     " Sum(VoucherDiscount) as VoucherDiscount,  Sum(MemberDiscount) as MemberDiscount, Sum(StaffDiscount) as StaffDiscount, Sum(CouponDiscount) as CouponDiscount, " & _
                     " Sum(PricePromotionDiscount + NormalPricePromotionDiscount) as PricePromotionDiscount From SessionOrderDetailTemp" & sessionComID & " sd " & whereSQL
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Lists promotion discount totals per promotion, followed by 'Other' rows for PriceGroupID 0
    ''' split by OtherPercentDiscount. The filters apply to the SessionPromotionTemp columns, since
    ''' that table stores TransactionStatusID and OrderStatusID per row.
    ''' </summary>
    Public Shared Function GetDiscountSummaryByPromotion(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                             ByVal sessionComID As Integer, _
                                                             ByVal transStatus As String, ByVal orderStatus As String, _
                                                             ByVal sessionDate As String, ByVal shopID As Integer, _
                                                             listAllPromotion As Boolean) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sp.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sp.OrderStatusID IN (" & orderStatus & ") "
        End If
        ' With listAllPromotion, every promotion active for the shop on sessionDate is listed even
        ' if unused, together with any promotion that actually appears in the working table.
        If listAllPromotion = True Then
            Dim dtPromotion As DataTable
            Dim strPromotionIDForQuery As String
            strPromotionIDForQuery = ""
            ' A promotion counts as active when it is not deleted, is activated, and its date
            ' range covers sessionDate; a null PriceToDate means open-ended. sessionDate must
            ' already be an SQL date literal.
            sqlCmd = "Select pp.PriceGroupID From PromotionPriceGroup pp, PromotionShopLink ps " & _
                                    "Where pp.PriceGroupID = ps.PriceGroupID AND ps.ShopID = " & shopID & " AND pp.Deleted = 0 AND " & _
                                    " pp.Activated = 1 AND pp.PriceFromDate <= " & sessionDate & " AND " & _
                                    " (pp.PriceToDate >= " & sessionDate & " OR pp.PriceToDate IS NULL) " & _
                                    " UNION Select Distinct PriceGroupID From SessionPromotionTemp" & sessionComID & " Where PriceGroupID <> 0 "
            dtPromotion = dbUtil.List(sqlCmd, objCnn)
            Dim i As Integer
            For i = 0 To dtPromotion.Rows.Count - 1
                strPromotionIDForQuery = strPromotionIDForQuery & dtPromotion.Rows(i)("PriceGroupID") & ", "
            Next
            ' When no promotion is found, "-1" keeps the IN list syntactically valid, and it
            ' matches no promotion.
            If strPromotionIDForQuery <> "" Then
                strPromotionIDForQuery = Mid(strPromotionIDForQuery, 1, Len(strPromotionIDForQuery) - 2)
            Else
                strPromotionIDForQuery = "-1"
            End If

            ' The status filters sit in the ON clause of the LEFT JOIN, not in WHERE. Promotions
            ' with no matching usage are therefore still returned, with null sums, instead of
            ' being dropped.
            sqlCmd = "Select pp.PriceGroupID, pp.PromotionPriceName as PromotionName, sp.OrderingNo, " & _
                    " Sum(PromotionDiscount) as PromotionDiscount, 0 as OtherPercentDiscount, Sum(PromotionCount) as PromotionCount From PromotionPriceGroup pp LEFT OUTER JOIN SessionPromotionTemp" & sessionComID & " sp ON " & _
                    " sp.PriceGroupID = pp.PriceGroupID AND sp.PriceGroupID <> 0 " & whereSQL & _
                    "Where pp.PriceGroupID IN (" & strPromotionIDForQuery & ") " & _
                    "Group by pp.PriceGroupID, pp.PromotionPriceName, sp.OrderingNo "
        Else
            sqlCmd = "Select pp.PriceGroupID, pp.PromotionPriceName as PromotionName, sp.OrderingNo, " & _
                    " Sum(PromotionDiscount) as PromotionDiscount, 0 as OtherPercentDiscount, Sum(PromotionCount) as PromotionCount From SessionPromotionTemp" & sessionComID & " sp , PromotionPriceGroup pp " & _
                    "Where sp.PriceGroupID = pp.PriceGroupID AND sp.PriceGroupID <> 0 " & whereSQL & _
                    "Group by pp.PriceGroupID, pp.PromotionPriceName, sp.OrderingNo "
        End If

        ' The 'Other' rows are appended with UNION, so identical rows from the two halves appear
        ' only once. The final ORDER BY puts rows in calculation order (OrderingNo), then by name
        ' and percentage.
        sqlCmd = sqlCmd & " UNION Select sp.PriceGroupID, 'Other' as PromotionName, sp.OrderingNo, " & _
                "Sum(PromotionDiscount) as PromotionDiscount, " & _
                " sp.OtherPercentDiscount, Sum(PromotionCount) as PromotionCount From SessionPromotionTemp" & sessionComID & " sp  " & _
                 "Where sp.PriceGroupID = 0 " & whereSQL & _
                 "Group by sp.PriceGroupID, sp.OtherPercentDiscount, sp.OrderingNo Order by OrderingNo, PromotionName, OtherPercentDiscount "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals the PayByCreditMoney rows with CreditMoneyStatusID 2 for the sessions in
    ''' SessionDetailTemp. It matches them by SessionID and CloseComputerID, not through the
    ''' transaction working table. The optional split is by sd.ComputerID.
    ''' </summary>
    Public Shared Function GetPayByCreditMoneySummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                        ByVal sessionComID As Integer, _
                                                        ByVal isGroupByComputer As Boolean, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim strComputerIDSelectSQL As String
        Dim strComputerIDGroupSQL As String
        If isGroupByComputer = True Then
            strComputerIDSelectSQL = ", sd.ComputerID "
            strComputerIDGroupSQL = ", sd.ComputerID "
        Else
            strComputerIDSelectSQL = " "
            strComputerIDGroupSQL = " "
        End If

        sqlCmd = "Select pt.TypeID, pt.PayType as PayTypeName, Sum(Round(pc.PayAmount, " & noDecimalDigitForCalculatePrice & ")) as TotalPayPrice, " & _
                " Count(*) as NoOfPay " & strComputerIDSelectSQL & _
                "From PayType pt, PayByCreditMoney pc, SessionDetailTemp" & sessionComID & " sd " & _
                "Where pc.SessionID = sd.SessionID AND pc.CloseComputerID = sd.ComputerID AND  " & _
                "pc.PayTypeID = pt.TypeID AND pc.CreditMoneyStatusID = 2 " & _
                "Group by pt.TypeID, pt.PayType " & strComputerIDGroupSQL & _
                "Order by pt.TypeID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals the non-deposit payments of deposit transactions per pay type. It returns an empty
    ''' table when the deposit sale mode is off. The query used depends on whether a
    ''' DepositProductID is configured.
    ''' </summary>
    Public Shared Function GetDepositTransactionSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                             ByVal sessionComID As Integer, ByVal depositStatus As String, _
                                                             isGroupByComputer As Boolean, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim strComputerIDSelectSQL As String
        Dim strComputerIDGroupSQL As String
        If isGroupByComputer = True Then
            strComputerIDSelectSQL = ", sd.ComputerID "
            strComputerIDGroupSQL = ", sd.ComputerID "
        Else
            strComputerIDSelectSQL = " "
            strComputerIDGroupSQL = " "
        End If
        Dim whereSQL As String
        ' With the deposit sale mode disabled there is nothing to report, so an empty DataTable is
        ' returned before any SQL runs.
        If clsUtilDataForBackOffice.HasSaleMode_Deposit = False Then
            Return New DataTable
        Else
            ' With no DepositProductID, deposit transactions are matched to sessions by their own
            ' SessionID and CloseComputerID, and filtered on DepositStatusID.
            If clsUtilDataForBackOffice.DepositSaleMode_ConfigSetting.DepositProductID = 0 Then
                If depositStatus <> "" Then
                    whereSQL = " AND dp.DepositStatusID IN (" & depositStatus & ") "
                Else
                    whereSQL = " "
                End If
                sqlCmd = "Select pt.TypeID, pt.PayType as PayTypeName, Sum(Round(pd.Amount, " & noDecimalDigitForCalculatePrice & ")) as TotalPayPrice, " & _
                "Count(*) as NoOfPay " & strComputerIDSelectSQL & _
                   "From PayType pt, PayDetail pd, DepositTransaction dp, SessionDetailTemp" & sessionComID & " sd " & _
                   "Where dp.SessionID = sd.SessionID AND dp.CloseComputerID = sd.ComputerID AND  " & _
                   "pd.PayTypeID = pt.TypeID AND dp.TransactionID = pd.TransactionID AND dp.ComputerID = pd.ComputerID AND " & _
                   " pd.PayTypeID <> " & SC_PayTypeID.Deposit & whereSQL & _
                   "Group by pt.TypeID, pt.PayType " & strComputerIDGroupSQL & _
                   "Order by pt.TypeID "
                ' If this query throws, the exception is dropped and execution falls through to
                ' the OrderTransaction-based query below.
                Try
                    Return dbUtil.List(sqlCmd, objCnn)
                Catch ex As Exception
                End Try
            End If
        End If
        ' The fallback filters on a DepositStatus column and reaches the session through the
        ' matching OrderTransaction row. This is the only path used when a DepositProductID is
        ' configured.
        If depositStatus <> "" Then
            whereSQL = " AND dp.DepositStatus IN (" & depositStatus & ") "
        Else
            whereSQL = " "
        End If
        sqlCmd = "Select pt.TypeID, pt.PayType as PayTypeName, Sum(Round(pd.Amount, " & noDecimalDigitForCalculatePrice & ")) as TotalPayPrice, " & _
               "Count(*) as NoOfPay " & strComputerIDSelectSQL & _
                  "From PayType pt, PayDetail pd, DepositTransaction dp, OrderTransaction ot, SessionDetailTemp" & sessionComID & " sd " & _
                  "Where ot.SessionID = sd.SessionID AND ot.CloseComputerID = sd.ComputerID AND " & _
                  " ot.TransactionID = dp.TransactionID AND ot.ComputerID = dp.ComputerID AND " & _
                  " pd.PayTypeID = pt.TypeID AND dp.TransactionID = pd.TransactionID AND dp.ComputerID = pd.ComputerID AND " & _
                  " pd.PayTypeID <> " & SC_PayTypeID.Deposit & whereSQL & _
                  "Group by pt.TypeID, pt.PayType " & strComputerIDGroupSQL & _
                  "Order by pt.TypeID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals foreign-currency payments per currency and per exchange rate and ratio. The same
    ''' currency paid at two rates therefore gives two rows. Payments with FromCurrencyID 0 are
    ''' excluded.
    ''' </summary>
    Public Shared Function GetCurrencyExchangeSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                               ByVal sessionComID As Integer, _
                                                               ByVal transStatus As String, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String
        Dim strFieldSelect As String
        Dim strFieldGroup As String
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        Else
            whereSQL = " "
        End If
        strFieldSelect = ""
        strFieldGroup = ""
        ' CurrencyFormat is selected and grouped only when that column exists in
        ' ExchangeRate_Currency, so the query works on databases without it.
        If IsFieldNameExist(dbUtil, objCnn, "ExchangeRate_Currency", "CurrencyFormat") = True Then
            strFieldSelect = strFieldSelect & ", ec.CurrencyFormat "
            strFieldGroup = strFieldGroup & ", ec.CurrencyFormat "
        End If
        sqlCmd = "Select ec.CurrencyID, ec.CurrencyName, pd.ExchangeRate, pd.MainCurrencyRatio, Sum(Round(pd.FromCurrencyPrice, " & noDecimalDigitForCalculatePrice & ")) as TotalCurrencyPrice, " & _
                " Count(*) as NoOfPay " & strFieldSelect & "From SessionTransactionDetailTemp" & sessionComID & " sd, " & _
                "ExchangeRate_Currency ec, PayDetail pd Where sd.TransactionID = pd.TransactionID AND sd.ComputerID = pd.ComputerID AND  " & _
                "pd.FromCurrencyID = ec.CurrencyID AND pd.FromCurrencyID <> 0 " & whereSQL & _
                "Group by ec.CurrencyID, ec.CurrencyName, pd.ExchangeRate, pd.MainCurrencyRatio " & _
                 strFieldGroup & _
                "Order by ec.Ordering, ec.CurrencyName "

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Lists the SessionTerminalEndDayDetail rows of one shop within a date range, with the sending
    ''' computer's name. The dates must be SQL literals.
    ''' </summary>
    Public Shared Function GetSessionTerminalEndDayDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                         ByVal shopID As Integer, sessionStartDate As String, sessionEndDate As String) As DataTable
        Dim sqlCmd As String
        Dim dtResult As DataTable

        sqlCmd = "Select s.*, c.ComputerName From SessionTerminalEndDayDetail s, ComputerName c Where s.ProductLevelID = " & _
                  shopID & " AND s.SessionDate >= " & sessionStartDate & " AND s.SessionDate <= " & sessionEndDate & _
                  " AND  c.ComputerID = s.FromComputerID "
        ' Any query error, including a missing table, yields an empty DataTable instead of an
        ' exception.
        Try
            dtResult = dbUtil.List(sqlCmd, objCnn)
        Catch ex As Exception
            dtResult = New DataTable
        End Try

        Return dtResult
    End Function

    ''' <summary>
    ''' Works directly on Session and OrderTransaction for one shop and date, without the working
    ''' tables. It returns one row with the total and count of transactions created from a void
    ''' transaction, and the total of the originals they came from.
    ''' </summary>
    Public Shared Function GetTotalCloneAndDiffAmountReceipt(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                             ByVal sessionDate As String, _
                                                             ByVal productLevelID As Integer, ByVal transStatus As String) As DataTable

        Dim sqlCmd As String

        sqlCmd = "Select Sum(ot.ReceiptPayPrice) as CloneTotalPayPrice, Count(*) as CloneTotalReceipt, Sum(ot2.ReceiptPayPrice) as OriginalPayPrice " & _
                 "From Session s, OrderTransaction ot, HistoryOfCreateTransactionFromVoidTransaction h, OrderTransaction ot2 " & _
                 "Where s.SessionDate = " & sessionDate & _
                  " AND s.ProductLevelID = " & productLevelID & _
                 " AND s.SessionID = ot.SessionID AND  s.ComputerID = ot.CloseComputerID AND " & _
                 "ot.IsFromOtherTransaction = 1 AND ot.TransactionID = h.TransactionID AND ot.ComputerID = h.ComputerID AND  " & _
                 "ot.TransactionStatusID IN (" & transStatus & ") AND " & _
                 "h.FromVoidTransactionID = ot2.TransactionID AND h.FromVoidComputerID = ot2.ComputerID "

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Lists, receipt by receipt, each transaction in the working table created from a void
    ''' transaction, with its own pay price and the original's pay price, both rounded. Only
    ''' DocumentType rows with ShopID 0 and LangID 1 are used for the header.
    ''' </summary>
    Public Shared Function GetSessionTotalCloneAndDiffAmountReceipt(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                                    ByVal sessionComID As Integer, _
                                                                   ByVal frontSystemType As Integer, _
                                                             ByVal transStatus As String, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim whereSQL As String
        ' frontSystemType is used in the same way as in GetTransactionMinMaxReceiptInSession: 0
        ' means shop-wide document types, and anything else means per closing computer.
        If frontSystemType = 0 Then
            whereSQL = " AND dt.ComputerID = 0 "
        Else
            whereSQL = " AND dt.ComputerID = ot.SessionComputerID "
        End If

        sqlCmd = "Select dt.DocumentTypeHeader, ot.ReceiptYear, ot.ReceiptMonth, ot.ReceiptID, " & _
                 " Round(ot.ReceiptPayPrice, " & noDecimalDigitForCalculatePrice & ") as CloneTotalPayPrice, " & _
                 " Round(ot2.ReceiptPayPrice, " & noDecimalDigitForCalculatePrice & ") as OriginalPayPrice " & _
                    "From SessionTransactionDetailTemp" & sessionComID & " ot, HistoryOfCreateTransactionFromVoidTransaction h, OrderTransaction ot2, " & _
                    " DocumentType dt Where ot.TransactionID = h.TransactionID AND ot.ComputerID = h.ComputerID AND  " & _
                    "ot.TransactionStatusID IN (" & transStatus & ") AND " & _
                    "h.FromVoidTransactionID = ot2.TransactionID AND  " & _
                    "h.FromVoidComputerID = ot2.ComputerID AND  " & _
                    "ot.DocType = dt.DocumentTypeID AND dt.ShopID = 0 AND dt.LangID = 1 AND ot.ReceiptYear <> 0 AND ot.ReceiptMonth <> 0 " & whereSQL & _
                    "Order By dt.DocumentTypeHeader, ot.ReceiptYear, ot.ReceiptMonth, ot.ReceiptID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Summarises the other sessions of one computer, shop and date, excluding currentSessionID,
    ''' through a chain of working tables suffixed with comID. It goes from session keys to
    ''' transactions, then to per-session extra charges, sales and payments, and, when hasTSCFeature
    ''' is set, to TSC purse and coupon totals. Every working table is dropped before returning.
    ''' </summary>
    Public Shared Function GetPreviousSessionSaleDetail(ByVal dbUtil As CDBUtil, ByVal objcnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                        ByVal dtOrderTransactionField As DataTable, _
                                                        ByVal currentSessionID As Integer, ByVal comID As Integer, _
                                                        ByVal sessionShopID As Integer, sessionDate As String, hasTSCFeature As Boolean, _
                                                        noDecimalDigitForCalculatePrice As Integer) As DataTable
        ' dtOrderTransactionField describes the OrderTransaction columns. When OtherIncome is
        ' absent, income is selected as 0.
        Dim isIncomeTableExist As Boolean = HasFieldInDataTable(dtOrderTransactionField, "OtherIncome")
        Dim sqlCmd As String
        sqlCmd = "Drop Table If Exists PreviousSessionDetail" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionDetail" & comID & " (" & _
                    "SessionID int Not Null,   " & _
                    "SessionComputerID int Not Null, " & _
                    "OpenSessionDateTime datetime, " & _
                    "CloseSessionDateTime datetime); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Only sessions of this computer, shop and date other than the current one are taken.
        ' sessionDate must be an SQL date literal.
        sqlCmd = "Insert INTO PreviousSessionDetail" & comID & "(SessionID, SessionComputerID, " & _
                    "OpenSessionDateTime, CloseSessionDateTime) Select SessionID, ComputerID, OpenSessionDateTime, CloseSessionDateTime " & _
                    "From Session Where SessionID <> " & currentSessionID & " AND ComputerID = " & comID & " AND " & _
                    " ProductLevelID = " & sessionShopID & " AND SessionDate = " & sessionDate
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists PreviousSessionTransactionDetail" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionTransactionDetail" & comID & " (" & _
                   "SessionID int Not Null,   " & _
                    "SessionComputerID int Not Null, " & _
                    "TransactionID int NOT NULL, " & _
                    "ComputerID int NOT NULL,   " & _
                    "OtherAmountDiscount decimal(18,4), " & _
                    "ServiceCharge decimal(18,4), " & _
                    "OtherIncome decimal(18,4), " & _
                    "TransactionExcludeVAT decimal(18,4) ); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "ALTER TABLE PreviousSessionTransactionDetail" & comID & " ADD INDEX PreviousSessionTransTempIndex (TransactionID, ComputerID);"
        dbUtil.sqlExecute(sqlCmd, objcnn)

        Dim strIncomeSelect As String
        If isIncomeTableExist = True Then
            strIncomeSelect = ", Round((OtherIncome + OtherIncomeVAT), " & noDecimalDigitForCalculatePrice & ") as Income "
        Else
            strIncomeSelect = ", 0 as Income "
        End If
        ' Only transactions with TransactionStatusID 2 are counted, matched by session and closing
        ' computer.
        sqlCmd = "Insert INTO PreviousSessionTransactionDetail" & comID & "(SessionID, SessionComputerID, " & _
                  "TransactionID, ComputerID,  OtherAmountDiscount, ServiceCharge, OtherIncome, TransactionExcludeVAT) " & _
                    " Select ps.SessionID, ps.SessionComputerID, ot.TransactionID, ot.ComputerID,  " & _
                    " Round(ot.OtherAmountDiscount, " & noDecimalDigitForCalculatePrice & "), "
        ' Service charge and its VAT are rounded separately and stored together in the
        ' ServiceCharge column. The OtherIncome column likewise holds income plus income VAT.
        sqlCmd = sqlCmd & " (Round(ServiceCharge, " & noDecimalDigitForCalculatePrice & ") + Round(ServiceChargeVAT, " & noDecimalDigitForCalculatePrice & "))" & _
                    strIncomeSelect & _
                    ", Round(ot.TransactionExcludeVAT, " & noDecimalDigitForCalculatePrice & ")  " & _
                    " From PreviousSessionDetail" & comID & " ps, OrderTransaction ot  " & _
                    "Where ot.TransactionStatusID = " & "2" & " AND " & _
                    "ps.SessionID = ot.SessionID AND  " & _
                  "  ot.CloseComputerID = ps.SessionComputerID "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists PreviousSessionAdditionalPrice" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionAdditionalPrice" & comID & " (" & _
                    "SessionID int Not Null,   " & _
                    "SessionComputerID int Not Null, " & _
                    "AdditionalPrice decimal(18,4)); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' AdditionalPrice is service charge plus excluded VAT minus amount discount plus other
        ' income. For example, 10 + 5 - 3 + 2 gives 14.
        sqlCmd = "Insert INTO PreviousSessionAdditionalPrice" & comID & "(SessionID, SessionComputerID, " & _
                    "AdditionalPrice)  Select SessionID, SessionComputerID,  " & _
                    " Sum(ServiceCharge + TransactionExcludeVAT - OtherAmountDiscount + OtherIncome) " & _
                    " From PreviousSessionTransactionDetail" & comID & " " & _
                    " Group by SessionID, SessionComputerID "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists PreviousSessionSummary" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionSummary" & comID & " (" & _
                    "SessionID int Not Null,   " & _
                    "SessionComputerID int Not Null, " & _
                    "TotalPrice decimal(18,4), " & _
                    "SalePrice decimal(18,4)); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Sales totals per session come from order lines with status 1 or 5 whose ProductSetType
        ' is not -1 or -3. The insert has no column list, so its select order must match the table
        ' definition.
        sqlCmd = "Insert INTO PreviousSessionSummary" & comID & " Select pt.SessionID, pt.SessionComputerID,   " & _
                    "Sum(Round(odd.TotalPrice, " & noDecimalDigitForCalculatePrice & ")), Sum(Round(odd.SalePrice, " & noDecimalDigitForCalculatePrice & "))  From PreviousSessionTransactionDetail" & comID & " pt, " & _
                    "OrderDetail od, OrderDiscountDetail odd  Where pt.TransactionID = od.TransactionID AND pt.ComputerID = od.ComputerID AND    " & _
                    "od.OrderDetailID = odd.OrderDetailID AND od.TransactionID = odd.TransactionID AND    " & _
                    "od.ComputerID = odd.ComputerID AND od.OrderStatusID IN (1,5) AND    " & _
                    "od.ProductSetType NOT IN (-1,-3)  Group by pt.SessionID, pt.SessionComputerID "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists PreviousSessionPayment" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionPayment" & comID & " (" & _
                    "SessionID int Not Null,   " & _
                    "SessionComputerID int Not Null, " & _
                    "PaymentPrice decimal(18,4)); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Totals all rounded payments of the counted transactions per session.
        sqlCmd = "Insert INTO PreviousSessionPayment" & comID & " Select pt.SessionID, pt.SessionComputerID, " & _
                    "Sum(Round(pd.Amount, " & noDecimalDigitForCalculatePrice & "))  From PreviousSessionTransactionDetail" & comID & " pt, " & _
                    "PayDetail pd  Where pt.TransactionID = pd.TransactionID AND pt.ComputerID = pd.ComputerID  Group by pt.SessionID, pt.SessionComputerID "
        dbUtil.sqlExecute(sqlCmd, objcnn)
        ' Without TSC data the result is returned at this point. The TSC tables are neither built
        ' nor dropped.
        If hasTSCFeature = False Then

            ' This is an inner join of the four working tables. A session missing from any of
            ' them, for example one with no counted order lines or payments, does not appear in
            ' the result.
            sqlCmd = "Select psd.SessionID, psd.SessionComputerID, psd.OpenSessionDateTime, psd.CloseSessionDateTime, " & _
                    " pss.TotalPrice, pss.SalePrice, psa.AdditionalPrice, ppd.PaymentPrice From PreviousSessionDetail" & comID & " psd, PreviousSessionSummary" & comID & " pss, " & _
                    " PreviousSessionAdditionalPrice" & comID & " psa, PreviousSessionPayment" & comID & " ppd Where psd.SessionID = pss.SessionID AND " & _
                    "psd.SessionComputerID = pss.SessionComputerID AND  psa.SessionID = pss.SessionID AND " & _
                    "psa.SessionComputerID = pss.SessionComputerID AND  psa.SessionID = ppd.SessionID AND " & _
                    "psa.SessionComputerID = ppd.SessionComputerID Order by psd.OpenSessionDateTime, psd.SessionID, psd.SessionComputerID "
            Dim dtTemp As DataTable = dbUtil.List(sqlCmd, objcnn)
            ' The working tables are dropped only after the result has been read into dtTemp.
            sqlCmd = "Drop Table If Exists PreviousSessionDetail" & comID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)
            sqlCmd = "Drop Table If Exists PreviousSessionSummary" & comID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)
            sqlCmd = "Drop Table If Exists PreviousSessionTransactionDetail" & comID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)
            sqlCmd = "Drop Table If Exists PreviousSessionAdditionalPrice" & comID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)
            sqlCmd = "Drop Table If Exists PreviousSessionPayment" & comID & "; "
            dbUtil.sqlExecute(sqlCmd, objcnn)

            Return dtTemp
        End If

        ' special logic for getting the TSC purse reload amount
        sqlCmd = "Drop Table If Exists PreviousSessionTSCIssuePurse" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionTSCIssuePurse" & comID & " (" & _
                  "SessionID int Not Null,   " & _
                  "SessionComputerID int NOT NULL, " & _
                  "TSCPurseAmount decimal(18,4) NULL DEFAULT '0'); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' Reloads add positive amounts per session, and the second half adds cancellations as a
        ' negative sum. A session can therefore have two rows, which are totalled in the next
        ' step.
        sqlCmd = "Insert INTO PreviousSessionTSCIssuePurse" & comID & "(SessionID, SessionComputerID, TSCPurseAmount) " & _
                    "Select sd.SessionID, sd.SessionComputerID, Sum(Round(ReloadPurseAmount,"
        sqlCmd = sqlCmd & noDecimalDigitForCalculatePrice & ")) From PreviousSessionDetail" & comID & " sd, " & _
                   "TSC_PurseReloadFill tf Where sd.SessionID = tf.POS_SessionID AND sd.SessionComputerID = tf.ComputerID " & _
                   "Group by sd.SessionID, sd.SessionComputerID "
        sqlCmd = sqlCmd & " UNION Select sd.SessionID, sd.SessionComputerID,"
        sqlCmd = sqlCmd & " - Sum(Round(CancelPurseAmount, " & noDecimalDigitForCalculatePrice & ")) From PreviousSessionDetail" & comID & " sd, " & _
                    "TSC_PurseReloadCancel tf Where sd.SessionID = tf.POS_SessionID AND sd.SessionComputerID = tf.ComputerID " & _
                    "Group by sd.SessionID, sd.SessionComputerID "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists PreviousSessionTSCIssuePurseSummary" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionTSCIssuePurseSummary" & comID & " (" & _
                  "SessionID int Not Null,   " & _
                  "SessionComputerID int NOT NULL, " & _
                  "TSCPurseAmount decimal(18,4) NULL DEFAULT '0' ); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' The LEFT JOIN from the session list gives one row per session, whether or not it had
        ' purse activity. A session with none gets a null TSCPurseAmount.
        sqlCmd = "Insert INTO PreviousSessionTSCIssuePurseSummary" & comID & "(SessionID, SessionComputerID,TSCPurseAmount) " & _
                    "Select sd.SessionID, sd.SessionComputerID, Sum(ip.TSCPurseAmount) From PreviousSessionDetail" & comID & " sd LEFT OUTER JOIN " & _
                    "PreviousSessionTSCIssuePurse" & comID & " ip ON sd.SessionID = ip.SessionID AND sd.SessionComputerID = ip.SessionComputerID " & _
                    "Group by sd.SessionID, sd.SessionComputerID "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        'tsc buy coupon
        sqlCmd = "Drop Table If Exists PreviousSessionTSCIssueCoupon" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionTSCIssueCoupon" & comID & " (" & _
                  "SessionID int Not Null,   " & _
                  "SessionComputerID int Not Null, " & _
                  "TSCCouponAmount decimal(18,4) NULL DEFAULT '0'); "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' TSC_BuyECoupon is matched on POS_SessionID and POS_ComputerID. The LEFT JOIN again gives
        ' every session a row, with a null total when there was no purchase.
        sqlCmd = "Insert INTO PreviousSessionTSCIssueCoupon" & comID & "(SessionID, SessionComputerID, TSCCouponAmount) " & _
                            "Select sd.SessionID, sd.SessionComputerID, Sum(TotalAmount) From PreviousSessionDetail" & comID & " sd LEFT OUTER JOIN " & _
                    "TSC_BuyECoupon tf ON  sd.SessionID = tf.POS_SessionID AND sd.SessionComputerID = tf.POS_ComputerID " & _
                    "Group by sd.SessionID, sd.SessionComputerID "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        ' This is the same four-table join as in the branch without TSC, plus the purse and coupon
        ' tables. Those two have a row for every session, so they do not drop sessions.
        sqlCmd = "Select psd.SessionID, psd.SessionComputerID, psd.OpenSessionDateTime, psd.CloseSessionDateTime, " & _
                 " pss.TotalPrice, pss.SalePrice, psa.AdditionalPrice, ppd.PaymentPrice, " & _
                 " tscp.TSCPurseAmount, tscc.TSCCouponAmount " & _
                 "From PreviousSessionDetail" & comID & " psd, PreviousSessionSummary" & comID & " pss, " & _
                    " PreviousSessionAdditionalPrice" & comID & " psa, PreviousSessionPayment" & comID & " ppd, " & _
                    " PreviousSessionTSCIssuePurseSummary" & comID & " tscp, PreviousSessionTSCIssueCoupon" & comID & " tscc " & _
                  "Where psd.SessionID = pss.SessionID AND " & _
                    "psd.SessionComputerID = pss.SessionComputerID AND  psa.SessionID = pss.SessionID AND " & _
                    "psa.SessionComputerID = pss.SessionComputerID AND  psa.SessionID = ppd.SessionID AND " & _
                    "psa.SessionComputerID = ppd.SessionComputerID AND  psd.SessionID = tscp.SessionID AND " & _
                    "psd.SessionComputerID = tscp.SessionComputerID AND  psd.SessionID = tscc.SessionID AND " & _
                    "psd.SessionComputerID = tscc.SessionComputerID " & _
                    "Order by psd.OpenSessionDateTime, psd.SessionID, psd.SessionComputerID "

        ' The result is read before any table is dropped, and all eight comID tables are removed
        ' afterwards.
        Dim dtResult As DataTable = dbUtil.List(sqlCmd, objcnn)
        sqlCmd = "Drop Table If Exists PreviousSessionDetail" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)
        sqlCmd = "Drop Table If Exists PreviousSessionSummary" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)
        sqlCmd = "Drop Table If Exists PreviousSessionTransactionDetail" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)
        sqlCmd = "Drop Table If Exists PreviousSessionAdditionalPrice" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)
        sqlCmd = "Drop Table If Exists PreviousSessionPayment" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        sqlCmd = "Drop Table If Exists PreviousSessionTSCIssuePurseSummary" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)
        sqlCmd = "Drop Table If Exists PreviousSessionTSCIssuePurse" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)
        sqlCmd = "Drop Table If Exists PreviousSessionTSCIssueCoupon" & comID & "; "
        dbUtil.sqlExecute(sqlCmd, objcnn)

        Return dtResult
    End Function

    ''' <summary>
    ''' Counts and totals customers in OrderTransactionFront for one shop and sale date with status
    ''' 1 or 9. It does not use the working tables.
    ''' </summary>
    Public Shared Function GetTotalCurrentCustomer(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                  ByVal saleDate As Date, ByVal sessionShopID As Integer) As DataTable

        Dim sqlCmd As String
        sqlCmd = "Select Sum(NoCustomer) as TotalCurrentCustomer, Count(*) as TotalTransaction " & _
                    "From OrderTransactionFront Where TransactionStatusID IN (1,9) AND SaleDate = " & _
                    FormatDateForMySQL(saleDate) & " AND  ShopID = " & sessionShopID
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Reads cash in/out records for the sessions in SessionDetailTemp, taking only transactions
    ''' with status 2. It returns one of three shapes: individual lines, every product including
    ''' those with no movement, or totals per product.
    ''' </summary>
    Public Shared Function GetCashInOutOrderDetailInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                            ByVal sessionComID As Integer, ByVal isGroupByProduct As Boolean, _
                                                            ByVal displayAllCashInOut As Boolean, _
                                                            ByVal notIncludeCashoutType As String,
                                                            isGroupByComputer As Boolean, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim transStatus As String = " (2) "
        Dim sqlCmd As String

        Dim whereSQL As String
        ' notIncludeCashoutType is pasted into NOT IN as a comma-separated list. An empty string
        ' adds no condition.
        If notIncludeCashoutType <> "" Then
            whereSQL = " AND od.CashOutType NOT IN (" & notIncludeCashoutType & ") "
        Else
            whereSQL = " "
        End If
        Dim dtStructure As DataTable
        Dim hasCashOutAmountField As Boolean

        ' GetTableInfo gives the CashOutOrderDetail columns. The CashOutAmount quantity is
        ' selected only when that column exists.
        dtStructure = GetTableInfo(dbUtil, objCnn, "CashOutOrderDetail")
        hasCashOutAmountField = HasFieldInDataTable(dtStructure, "CashOutAmount")

        Dim strCashOutOrderAmount As String
        strCashOutOrderAmount = ""
        ' Individual lines, ordered by movement, product name and time. Without the CashOutAmount
        ' column, no CashOutOrderAmount column is returned in this shape.
        If isGroupByProduct = False Then
            If displayAllCashInOut = False Then
                If hasCashOutAmountField = True Then
                    strCashOutOrderAmount = strCashOutOrderAmount & ", od.CashOutAmount as CashOutOrderAmount "
                End If
                sqlCmd = " Select ot.TransactionID, ot.ComputerID, od.OrderDetailID, od.ProductName, " & _
                        " Round(od.CashOutPrice, " & noDecimalDigitForCalculatePrice & ") as CashOutPrice, " & _
                        " od.CashOutType, ot.ShopID, ot.SessionID, od.OrderStatusID, ot.TransactionStatusID, " & _
                        " ot.CashMovement, ot.ComputerID as SessionComputerID, ot.CashOutDateTime " & strCashOutOrderAmount & _
                        " From SessionDetailTemp" & sessionComID & " s, CashOutOrderTransaction ot, CashOutOrderDetail od " & _
                        " Where ot.ComputerID = s.ComputerID AND ot.SessionID = s.SessionID AND " & _
                        " ot.TransactionStatusID IN " & transStatus & _
                        " AND ot.TransactionID = od.TransactionID AND " & _
                        " ot.ComputerID = od.ComputerID " & whereSQL & _
                        "Order by ot.CashMovement, od.ProductName, ot.CashOutDateTime "
            Else 'display all cash out product
                ' In the all-products shape the column always exists. It falls back to 1 per line
                ' when the quantity column is missing, so the outer select can name it
                ' unconditionally.
                If hasCashOutAmountField = True Then
                    strCashOutOrderAmount = strCashOutOrderAmount & ", od.CashOutAmount as CashOutOrderAmount "
                Else
                    strCashOutOrderAmount = strCashOutOrderAmount & ", 1 as CashOutOrderAmount "
                End If
                ' The LEFT JOIN from CashOutProducts lists every non-deleted product, with null
                ' transaction columns when it had no movement. Deleted products are listed only
                ' when they have movement in these sessions.
                sqlCmd = "Select c.ProductCode, c.ProductName, ot.TransactionID, ot.ComputerID, ot.OrderDetailID, " & _
                        " Round(ot.CashOutPrice, " & noDecimalDigitForCalculatePrice & ") as CashOutPrice, ot.CashOutType, " & _
                         " ot.ShopID, ot.SessionID, ot.OrderStatusID, ot.TransactionStatusID, ot.CashMovement, c.Deleted, ot.ComputerID as SessionComputerID, " & _
                         " ot.CashOutDateTime, ot.CashOutOrderAmount From CashOutProducts c LEFT OUTER JOIN ( " & _
                         "Select ot.TransactionID, ot.ComputerID, od.OrderDetailID, od.ProductName, od.CashOutPrice, " & _
                         " od.CashOutType, ot.ShopID, ot.SessionID, od.OrderStatusID, ot.TransactionStatusID, " & _
                         " ot.CashMovement, od.ProductID, ot.CashOutDateTime " & strCashOutOrderAmount & _
                         " From SessionDetailTemp" & sessionComID & " s, CashOutOrderTransaction ot, CashOutOrderDetail od " & _
                         " Where ot.ComputerID = s.ComputerID AND ot.SessionID = s.SessionID AND " & _
                         " ot.TransactionStatusID IN " & transStatus & _
                         " AND ot.TransactionID = od.TransactionID AND " & _
                         " ot.ComputerID = od.ComputerID " & whereSQL & _
                         ") ot ON c.ProductID = ot.ProductID Where (c.Deleted = 0) OR (c.Deleted = 1 and NOT ot.transactionid IS NULL) Order by c.CashOutType, c.ProductName, " & _
                    "c.ProductOrdering, ot.CashOutDateTime "
            End If
        Else
            ' In the grouped shape there is one row per movement direction, product name, order
            ' status and transaction status, optionally split by computer. CashOutAmount here is a
            ' row count. The summed quantity, when the column exists, is returned as
            ' CashoutOrderAmount.
            Dim strComputerSQL As String
            Dim strComputerSelectSQL As String
            If isGroupByComputer = True Then
                strComputerSQL = ", ot.ComputerID "
                strComputerSelectSQL = ", ot.ComputerID as SessionComputerID "
            Else
                strComputerSQL = " "
                strComputerSelectSQL = " "
            End If
            If HasFieldInDataTable(dtStructure, "CashOutAmount") = True Then
                strCashOutOrderAmount = strCashOutOrderAmount & ", Sum(od.CashOutAmount) as CashoutOrderAmount "
            End If
            sqlCmd = " Select od.ProductName, ot.CashMovement, od.OrderStatusID, ot.TransactionStatusID, " & _
                     " Sum(Round(od.CashOutPrice, " & noDecimalDigitForCalculatePrice & ")) as CashOutPrice, " & _
                     " Count(*) as CashOutAmount " & strCashOutOrderAmount & strComputerSelectSQL & _
                        " From SessionDetailTemp" & sessionComID & " s, CashOutOrderTransaction ot, CashOutOrderDetail od " & _
                        " Where ot.ComputerID = s.ComputerID AND ot.SessionID = s.SessionID AND " & _
                        " ot.TransactionStatusID IN " & transStatus & _
                        " AND ot.TransactionID = od.TransactionID AND " & _
                        " ot.ComputerID = od.ComputerID " & whereSQL & _
                       "Group By ot.CashMovement, od.ProductName, od.OrderStatusID, ot.TransactionStatusID " & strComputerSQL & _
                       "Order by ot.CashMovement, od.ProductName"
        End If

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Returns the net cash in/out of each other session of the same computer, shop and date,
    ''' through a working table that is dropped before returning. sessionComID serves both as the
    ''' table suffix and as the computer filter.
    ''' </summary>
    Public Shared Function GetPreviousCashInOutSummary(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                      ByVal currentSessionID As Integer, ByVal sessionComID As Integer, _
                                                      ByVal sessionShopID As Integer, sessionDate As String, noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim transStatus As String = " (2) "

        Dim sqlCmd As String

        sqlCmd = "Drop Table If Exists PreviousSessionForCashInOut" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Create Table If Not Exists PreviousSessionForCashInOut" & sessionComID & " (" & _
                    "SessionID int Not Null,   " & _
                    "SessionComputerID int Not Null); "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Insert INTO PreviousSessionForCashInOut" & sessionComID & "(SessionID, SessionComputerID) " & _
             "Select SessionID, ComputerID From Session Where SessionID <> " & currentSessionID & " AND " & _
             "ComputerID = " & sessionComID & " AND " & _
               " ProductLevelID = " & sessionShopID & " AND SessionDate = " & sessionDate
        dbUtil.sqlExecute(sqlCmd, objCnn)

        ' Each rounded total is multiplied by the row's CashMovement before summing. For example,
        ' 100 with CashMovement 1 and 40 with CashMovement -1 give 60.
        sqlCmd = " Select ot.SessionID, ot.ComputerID, " & _
                " Sum(Round(TotalCashOutPrice, " & noDecimalDigitForCalculatePrice & ") * ot.CashMovement) as TotalCashInOut " & _
                " From PreviousSessionForCashInOut" & sessionComID & " s, CashOutOrderTransaction ot " & _
                " Where ot.ComputerID = s.SessionComputerID AND ot.SessionID = s.SessionID AND " & _
                " ot.TransactionStatusID IN " & transStatus & _
                "Group by ot.SessionID, ot.ComputerID "

        Dim dtResult As DataTable
        dtResult = dbUtil.List(sqlCmd, objCnn)
        sqlCmd = "Drop Table If Exists PreviousSessionForCashInOut" & sessionComID & "; "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        Return dtResult
    End Function

    ''' <summary>
    ''' Totals NoPrintBillDetail per SaleMode over every transaction in the working table. No status
    ''' filter is applied.
    ''' </summary>
    Public Shared Function GetNumberPrintBillDetailInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                            ByVal sessionComID As Integer) As DataTable
        Dim sqlCmd As String
        sqlCmd = "Select ot.SaleMode, Sum(NoPrintBillDetail) as TotalBillDetail From SessionTransactionDetailTemp" & sessionComID & " ot " & _
                 "Group By ot.SaleMode "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Counts HistoryOfPrintBillDetail entries with the RePrintBillDetail function for the
    ''' transactions in the working table. Each reprint of the same receipt counts separately.
    ''' </summary>
    Public Shared Function GetNumberRePrintBillDetailInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                       ByVal sessionComID As Integer) As DataTable
        Dim sqlCmd As String
        sqlCmd = "Select Count(*) as TotalRePrintBillDetail From SessionTransactionDetailTemp" & sessionComID & " ot, HistoryOfPrintBillDetail hp Where " & _
                 "ot.ComputerID = hp.ComputerID AND ot.TransactionID = hp.TransactionID AND  " & _
                "hp.FrontFunctionID = " & FrontFunction.RePrintBillDetail
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Lists, once each, the pay types linked through PaymentTypeMaterialDocument to the document
    ''' types found in the working table. The CheckOut and CheckOutTemp document types are excluded.
    ''' </summary>
    Public Shared Function GetStockOnlyPaymentInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                   ByVal sessionComID As Integer) As DataTable
        Dim sqlCmd As String
        sqlCmd = "Select Distinct ot.DocType, pt.TypeID, pt.PayTypeCode, pt.DisplayName " & _
                 "From SessionTransactionDetailTemp" & sessionComID & " ot, PayType pt, PaymentTypeMaterialDocument pm Where " & _
                 "pm.PayTypeID = pt.TypeID AND ot.DocType = pm.SaleDocumentTypeID AND  " & _
                 "ot.DocType NOT IN (" & DocumentType.CheckOut & ", " & DocumentType.CheckOutTemp & ")  Order By pt.DisplayName "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Reads the redeem working table, which exists only if SQLTempOrderDetailInSession ran with
    ''' isIncludeRedeem. isForPayment chooses between item redeems, split into product and voucher
    ''' rows, and redeems used as payment.
    ''' </summary>
    Public Shared Function GetRedeemSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                   ByVal sessionComID As Integer, ByVal transStatus As String, _
                                                   isForPayment As Boolean, isShowAllProduct As Boolean, _
                                                   langIDForProductGroupName As Integer, langIDForProductName As Integer) As DataTable
        Dim sqlCmd As String
        Dim strGroupNameSQL As String = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)
        Dim strProductNameSQL As String = StringForProductNameInSQLStatement(langIDForProductName)
        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If isForPayment = False Then
            ' With isShowAllProduct, product rows are split per product name. Otherwise they are
            ' totalled per product group, with an empty ProductName and ProductOrdering 0.
            If isShowAllProduct = True Then

                sqlCmd = "Select pl.ProductLevelCode as ShopCode, pl.ProductLevelName as ShopName, " & _
                         strGroupNameSQL & " as GroupName,  pl.ProductLevelID as ShopID, " & _
                         "pg.ProductGroupID as GroupID, pg.ProductGroupOrdering, " & strProductNameSQL & " as ProductName, p.ProductOrdering, " & _
                         "sd.IsCreateVoucherCoupon, Sum(sd.Amount) as TotalAmount,  Sum(sd.TotalPoint) as TotalPoint From SessionRedeemOrderDetailTemp" & sessionComID & " sd, " & _
                         "Products p, ProductDept pd,   ProductGroup pg, ProductLevel pl Where sd.ProductID = p.ProductID " & _
                         "AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND   " & _
                         "sd.ShopID = pl.ProductLevelID " & whereSQL & _
                         " Group By pl.ProductLevelCode, pl.ProductLevelName, pg.ProductGroupName, " & _
                        "pl.ProductLevelID, pg.ProductGroupID,  pg.ProductGroupOrdering, sd.IsCreateVoucherCoupon, " & _
                        "p.ProductName, p.ProductOrdering "
            Else
                ' This form keeps only product redeems, those with IsCreateVoucherCoupon equal to
                ' IsFoodProduct.Product. The all-products form above applies no such filter, so
                ' the voucher rows from the union can also appear in it, joined through Products.
                sqlCmd = "Select pl.ProductLevelCode as ShopCode, pl.ProductLevelName as ShopName, " & _
                         strGroupNameSQL & " as GroupName,  pl.ProductLevelID as ShopID, " & _
                         "pg.ProductGroupID as GroupID, pg.ProductGroupOrdering,  '' as ProductName, 0 as ProductOrdering, " & _
                         "sd.IsCreateVoucherCoupon,  Sum(sd.Amount) as TotalAmount, " & _
                         "Sum(sd.TotalPoint) as TotalPoint From SessionRedeemOrderDetailTemp" & sessionComID & " sd, " & _
                         "Products p, ProductDept pd, ProductGroup pg, ProductLevel pl " & _
                         "Where sd.ProductID = p.ProductID And p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND    " & _
                         "sd.ShopID = pl.ProductLevelID AND sd.IsCreateVoucherCoupon = " & IsFoodProduct.Product & whereSQL & _
                         " Group by pl.ProductLevelCode, pl.ProductLevelName, pg.ProductGroupName, pl.ProductLevelID, pg.ProductGroupID,   " & _
                         "pg.ProductGroupOrdering, sd.IsCreateVoucherCoupon "
            End If
            ' Voucher redeems are added with GroupName set to the voucher type name and zeros for
            ' group and product fields. Both halves must keep the same eleven columns in the same
            ' order for the UNION. UNION also removes identical rows.
            sqlCmd = sqlCmd & " UNION Select pl.ProductLevelCode as ShopCode, pl.ProductLevelName as ShopName, vd.VoucherTypeName as GroupName, " & _
                     " pl.ProductLevelID as ShopID, 0 as GroupID, 0 as ProductGroupOrdering, " & _
                     " '' as ProductName, 0 as ProductOrdering, sd.IsCreateVoucherCoupon, " & _
                      " Sum(sd.Amount) as TotalAmount, Sum(sd.TotalPoint) as TotalPoint From SessionRedeemOrderDetailTemp" & sessionComID & " sd, " & _
                         "VoucherDetail vd, ProductLevel pl " & _
                         "Where sd.VoucherTypeID = vd.VoucherTypeID And sd.IsCreateVoucherCoupon = " & IsFoodProduct.Voucher & " AND  " & _
                         "  sd.ShopID = pl.ProductLevelID " & whereSQL & _
                         " Group by pl.ProductLevelCode, pl.ProductLevelName, pl.ProductLevelID, vd.VoucherTypeName, sd.IsCreateVoucherCoupon " & _
                         " Order by ShopCode, ShopName, IsCreateVoucherCoupon, ProductGroupOrdering, GroupName, GroupID, ProductOrdering, ProductName "

            Return dbUtil.List(sqlCmd, objCnn)
        Else
            ' Payment redeems store the pay type id in VoucherTypeID, which is why it is joined to
            ' PayType.TypeID. Totals are per shop and pay type name.
            sqlCmd = "Select pl.ProductLevelCode as ShopCode, pl.ProductLevelName as ShopName, pt.DisplayName, " & _
                    " Sum(sd.PaymentAmount) as TotalAmount," & _
                     " Sum(sd.TotalPoint) as TotalPoint From SessionRedeemOrderDetailTemp" & sessionComID & " sd, " & _
                        "PayType pt, ProductLevel pl " & _
                        "Where sd.IsCreateVoucherCoupon = " & IsFoodProduct.Redeem & " AND  " & _
                         "  sd.ShopID = pl.ProductLevelID AND sd.VoucherTypeID = pt.TypeID " & whereSQL & _
                        " Group by pl.ProductLevelCode, pl.ProductLevelName, pt.DisplayName, pl.ProductLevelID " & _
                        " Order by ShopCode, ShopName, DisplayName "
            Return dbUtil.List(sqlCmd, objCnn)
        End If

    End Function

    ''' <summary>
    ''' Totals product redeems per department, only for groups with PrintDeptForSession = 1,
    ''' mirroring GetSaleDeptSummaryInSession but with points instead of price.
    ''' </summary>
    Public Shared Function GetRedeemDeptSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                         ByVal sessionComID As Integer, _
                                                         transStatus As String, langIDForProductGroupName As Integer, _
                                                         langIDForProductDeptName As Integer) As DataTable
        Dim sqlCmd As String
        Dim strDeptNameSQL As String
        Dim strSummaryByGroupName As String = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)
        strDeptNameSQL = StringForProductDeptNameInSQLStatement(langIDForProductDeptName)

        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If

        sqlCmd = "Select " & strDeptNameSQL & " as DeptName, pd.ProductDeptID as DeptID, " & _
                 strSummaryByGroupName & "  as GroupName, pg.ProductGroupID as GroupID,  " & _
                 "  Sum(sd.Amount) as TotalAmount, Sum(sd.TotalPoint) as TotalPoint, " & _
                 "pl.ProductLevelName as ShopName " & _
                 "From SessionRedeemOrderDetailTemp" & sessionComID & " sd, Products p, ProductDept pd,  " & _
                 " ProductGroup pg, ProductLevel pl " & _
                 "Where sd.ProductID = p.ProductID AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND  " & _
                 " sd.ShopID = pl.ProductLevelID AND pg.PrintDeptForSession = 1 AND   " & _
                 "sd.IsCreateVoucherCoupon = " & IsFoodProduct.Product & whereSQL & _
                 " Group by pg.ProductGroupName, pg.ProductGroupID, pd.ProductDeptName, pd.ProductDeptID,  " & _
                 " pl.ProductLevelName, pg.ProductGroupOrdering, pd.ProductDeptOrdering Order by ShopName, " & _
                 "pg.ProductGroupOrdering, GroupName, GroupID, " & _
                      "pd.ProductDeptOrdering, DeptName, DeptID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals product redeems per product where both the group's and the department's print flags
    ''' are 1, mirroring GetSaleProductSummaryInSession.
    ''' </summary>
    Public Shared Function GetRedeemProductSummaryInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                            ByVal sessionComID As Integer, _
                                                          transStatus As String, _
                                                          langIDForProductGroupName As Integer, _
                                                          langIDForProductDeptName As Integer, _
                                                          langIDForProductName As Integer) As DataTable

        Dim sqlCmd As String
        Dim strDeptNameSQL As String
        Dim strSummaryByGroupName As String = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)
        strDeptNameSQL = StringForProductDeptNameInSQLStatement(langIDForProductDeptName)
        Dim strProductNameSQL As String = StringForProductNameInSQLStatement(langIDForProductName)

        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If

        sqlCmd = "Select " & strProductNameSQL & " as ProductName, " & strDeptNameSQL & " as DeptName,   " & _
                 "pd.ProductDeptID as DeptID, " & strSummaryByGroupName & " as GroupName,   " & _
                 "pg.ProductGroupID as GroupID, Sum(sd.Amount) as TotalAmount,   " & _
                 "Sum(sd.TotalPoint) as TotalPoint, pl.ProductLevelName as ShopName " & _
                 "From SessionRedeemOrderDetailTemp" & sessionComID & " sd, Products p, ProductDept pd,   " & _
                 "ProductGroup pg, ProductLevel pl " & _
                 "Where sd.ProductID = p.ProductID AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND   " & _
                 "sd.ShopID = pl.ProductLevelID AND pg.PrintDeptForSession = 1 AND pd.PrintProductForSession = 1 AND   " & _
                 "sd.IsCreateVoucherCoupon = " & IsFoodProduct.Product & whereSQL & _
                  " Group by pl.ProductLevelName, pg.ProductGroupName, pg.ProductGroupID, pd.ProductDeptName,   " & _
                 "pd.ProductDeptID, p.ProductName, p.ProductID, pg.ProductGroupOrdering,   " & _
                 "pd.ProductDeptOrdering, p.ProductOrdering " & _
                 "Order by ShopName, pg.ProductGroupOrdering, GroupName, GroupID, " & _
                 " pd.ProductDeptOrdering, DeptName, DeptID, " & _
                 "p.ProductOrdering, ProductName "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals product redeems per product for groups with PrintDeptForSession = 0 whose departments
    ''' have PrintProductForSession = 1. This complements GetRedeemProductSummaryInSession.
    ''' </summary>
    Public Shared Function GetRedeemProductSummaryDeptNotDisplayInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                                          ByVal sessionComID As Integer, _
                                                           transStatus As String, _
                                                           langIDForProductGroupName As Integer, _
                                                           langIDForProductName As Integer) As DataTable

        Dim sqlCmd As String
        Dim strSummaryByGroupName As String = StringForProductGroupNameInSQLStatement(langIDForProductGroupName)
        Dim strProductNameSQL As String = StringForProductNameInSQLStatement(langIDForProductName)

        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        sqlCmd = "Select " & strProductNameSQL & " as ProductName, " & _
                 strSummaryByGroupName & " as GroupName,   " & _
                 "pg.ProductGroupID as GroupID, Sum(sd.Amount) as TotalAmount,   " & _
                 "Sum(sd.TotalPoint) as TotalPoint, pl.ProductLevelName as ShopName " & _
                 "From SessionRedeemOrderDetailTemp" & sessionComID & " sd, Products p, ProductDept pd,   " & _
                 "ProductGroup pg, ProductLevel pl " & _
                 "Where sd.ProductID = p.ProductID AND p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND   " & _
                 "sd.ShopID = pl.ProductLevelID AND pg.PrintDeptForSession = 0 AND   " & _
                 "pd.PrintProductForSession = 1 AND sd.IsCreateVoucherCoupon = " & IsFoodProduct.Product & whereSQL & _
                  " Group by pl.ProductLevelName, pg.ProductGroupName, pg.ProductGroupID,   " & _
                 "p.ProductName, p.ProductID, pg.ProductGroupOrdering, p.ProductOrdering " & _
                 "Order by ShopName," & _
                 "pg.ProductGroupOrdering, GroupName, GroupID,  " & _
                 "p.ProductOrdering, ProductName "

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals sold lines per mapping type by linking each product group's code to
    ''' MappingSessionDataGroupCode. A group code listed under several mapping types is counted in
    ''' each of them. Lines whose group code is not mapped are left out.
    ''' </summary>
    Public Shared Function GetSaleSummaryInSessionFromMappingSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection,
                                                                     ByVal sessionComID As Integer, _
                                                                      ByVal transStatus As String, ByVal orderStatus As String, _
                                                                      ByVal isForOtherReceipt As Boolean) As DataTable
        Dim strGroupSQL As String

        Dim whereSQL As String = ""
        If transStatus <> "" Then
            whereSQL = " AND sd.TransactionStatusID IN (" & transStatus & ") "
        End If
        If orderStatus <> "" Then
            whereSQL = whereSQL & " AND sd.OrderStatusID IN (" & orderStatus & ") "
        End If
        ' isForOtherReceipt chooses whether the first grouping and ordering key is DocType or
        ' SaleMode.
        If isForOtherReceipt = True Then
            strGroupSQL = " sd.DocType, "
        Else
            strGroupSQL = " sd.SaleMode, "
        End If
        Dim sqlCmd As String
        sqlCmd = "Select " & strGroupSQL &
                " msct.DisplayName, msct.MappingTypeID, " & _
                " Sum(sd.Amount) as TotalAmount, Sum(sd.TotalPrice) as TotalSalePrice From SessionOrderDetailTemp" & sessionComID & " sd, " & _
                "Products p, ProductDept pd, ProductGroup pg, " & _
                " ProductLevel pl, MappingSessionDataGroupCode msc, MappingSessionDataGroupCodeType msct " & _
                "Where sd.ProductID = p.ProductID And p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND " & _
                " sd.ShopID = pl.ProductLevelID " & whereSQL & _
                " AND msc.MappingTypeID = msct.MappingTypeID AND " & _
                " msc.GroupCode = pg.ProductGroupCode  Group by " & _
                strGroupSQL & _
                " msct.DisplayName, msct.MappingTypeID " & _
                " Order by " & strGroupSQL & "MappingTypeID, DisplayName "

        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Totals other income per income type, optionally per SaleMode, for the transactions in the
    ''' working table. Incomes with status RejectBill or CancelIncome are excluded.
    ''' isGroupBySaleMode is a String compared with True, like in GetTransactionSummaryInSession.
    ''' </summary>
    Public Shared Function GetOtherIncomeInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                   ByVal dtOtherIncomeField As DataTable, ByVal sessionComID As Integer, _
                                                   ByVal transStatus As String, isGroupBySaleMode As String, _
                                                   noDecimalDigitForCalculatePrice As Integer) As DataTable
        Dim sqlCmd As String
        Dim strSaleModeSelectSQL As String
        Dim strWhereSQL As String

        Dim selectNoOrAmountOfOtherIncome As String

        If transStatus <> "" Then
            strWhereSQL = " AND ot.TransactionStatusID IN (" & transStatus & ") "
        Else
            strWhereSQL = " "
        End If
        If isGroupBySaleMode = True Then
            strSaleModeSelectSQL = "ot.SaleMode, "
        Else
            strSaleModeSelectSQL = " "
        End If

        ' When the income detail has an IncomeAmount column, IncomeCount is the summed quantity.
        ' Otherwise it is the number of income rows.
        If IsFieldNameExist(dtOtherIncomeField, "IncomeAmount") = True Then
            selectNoOrAmountOfOtherIncome = " Sum(oo.IncomeAmount) as IncomeCount "
        Else
            selectNoOrAmountOfOtherIncome = " Count(*) as IncomeCount "
        End If

        ' This exclusion is added whether or not a status filter was given, so strWhereSQL is
        ' never empty at this point.
        strWhereSQL = strWhereSQL & " AND oo.IncomeStatus NOT IN (" & _
                       CStr(IncomeStatus.RejectBill) & ", " & _
                       CStr(IncomeStatus.CancelIncome) & ") "

        sqlCmd = "Select " & strSaleModeSelectSQL & " t.IncomeTypeID, " & _
                "t.DisplayName, Sum(Round(oo.Income, " & noDecimalDigitForCalculatePrice & ")) as Income, " & _
                "Sum(Round(oo.IncomeVAT, " & noDecimalDigitForCalculatePrice & ")) as IncomeVAT, " & _
                selectNoOrAmountOfOtherIncome & _
                "From SessionTransactionDetailTemp" & sessionComID & " ot, OrderTransactionOtherIncomeDetail oo, OtherIncomeType t " & _
                "Where ot.TransactionID = oo.TransactionID AND " & _
                "ot.ComputerID = oo.ComputerID AND oo.IncomeTypeID = t.IncomeTypeID " & strWhereSQL & _
                 "Group by " & strSaleModeSelectSQL & " t.IncomeTypeID, t.DisplayName " & _
                "Order by " & strSaleModeSelectSQL & " t.IncomeTypeID, " & _
                 "t.DisplayName "

        Dim dtResult As DataTable
        ' Any query error yields an empty DataTable instead of an exception.
        Try
            dtResult = dbUtil.List(sqlCmd, objCnn)
        Catch ex As Exception
            dtResult = New DataTable
        End Try
        Return dtResult
    End Function

    ''' <summary>
    ''' Counts the answers given per question and option for the transactions in the working table.
    ''' transStatus is pasted in without an emptiness check, so it must be a non-empty list.
    ''' </summary>
    Public Shared Function GetQuestionDefineDataInSession(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                          ByVal sessionComID As Integer, _
                                                          ByVal transStatus As String) As DataTable
        Dim sqlCmd As String
        sqlCmd = " Select q.QDDID, qd.QDDName, qo.OptionName, q.OptionID, Count(*) as NoQuestion From SessionTransactionDetailTemp" & sessionComID & " ot, " & _
                 "QuestionDefineDetail q, QuestionDefineData qd, QuestionDefineOption qo Where ot.ComputerID = q.ComputerID AND " & _
                 "ot.TransactionID = q.TransactionID AND  " & _
                 "q.QDDID = qd.QDDID AND q.OptionID = qo.OptionID AND TransactionStatusID IN (" & transStatus & ") " & _
                          "Group By q.QDDID, qd.QDDName, qo.OptionName, q.OptionID Order by QDDName, OptionID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Adds up the value of open transactions in OrderTransactionFront for one shop and date. The
    ''' transaction-level charges are summed first, then the calculated line prices from
    ''' OrderDetailPriceCalculateTemp are added.
    ''' </summary>
    Public Shared Function GetTotalPriceForUnFinishTransaction(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                               ByVal sessionDate As String, ByVal shopID As Integer) As Decimal
        Dim sqlCmd As String
        sqlCmd = "Select Count(*) as TotalTransaction, " & _
            "Sum(TransactionExcludeVAT + ServiceCharge + ServiceChargeVAT) as TotalPrice From OrderTransactionFront Where SaleDate = " & sessionDate & _
                 " AND ShopID = " & shopID
        Dim dtTemp As DataTable
        dtTemp = dbUtil.List(sqlCmd, objCnn)
        Dim totalPrice As Decimal
        totalPrice = 0
        ' No rows, or a count of 0, means there are no open transactions, and 0 is returned
        ' without the second query.
        If dtTemp.Rows.Count = 0 Then
            Return 0
        End If
        If dtTemp.Rows(0)("TotalTransaction") = 0 Then
            Return 0
        End If
        totalPrice = dtTemp.Rows(0)("TotalPrice")
        sqlCmd = "Select Sum(CalculatePrice) as TotalSalePrice From OrderTransactionFront ot, OrderDetailFront od, OrderDetailPriceCalculateTemp op " & _
                 " Where ot.SaleDate = " & sessionDate & " AND ot.ShopID = " & shopID & " AND " & _
                " ot.ComputerID = od.ComputerID AND ot.TransactionID = od.TransactionID AND " & _
                " od.TransactionID = op.TransactionID AND od.ComputerID = op.ComputerID AND od.OrderDetailID = op.OrderID "
        dtTemp = dbUtil.List(sqlCmd, objCnn)
        ' If the line-price query finds nothing or sums to null, only the transaction-level total
        ' is returned.
        If dtTemp.Rows.Count = 0 Then
            Return totalPrice
        End If
        If IsDBNull(dtTemp.Rows(0)("TotalSalePrice")) = True Then
            Return totalPrice
        End If
        ' For example, charges of 50 plus line prices of 200 return 250.
        Return totalPrice + dtTemp.Rows(0)("TotalSalePrice")
    End Function

    ''' <summary>
    ''' Lists the bank account entries linked to the sessions in SessionDetailTemp, with the deposit
    ''' bank's details when there are any. Only main accounts (SubAccountID 0) with a non-zero
    ''' SessionAccountStatus are included. Distinct collapses an account linked to several of the
    ''' sessions.
    ''' </summary>
    Public Shared Function GetSessionBankAccountDetailFromSessionDetailTemp(ByVal dbUtil As CDBUtil, objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                          ByVal sessionComputerID As Integer) As DataTable
        Dim sqlCmd As String
        sqlCmd = "Select Distinct sbd.*, dA.BankName as AccountBankName, dA.BankAccountNo, dA.BankDesp " & _
                 "From SessionDetailTemp" & sessionComputerID & " sd INNER JOIN SessionBankAccountLink sl " & _
                 " ON sd.SessionID = sl.SessionID AND sd.ComputerID = sl.ComputerID " & _
                 "INNER JOIN SessionBankAccountDetail sbd  " & _
                    "ON sbd.AccountID = sl.AccountID AND sbd.AccountShopID = sl.AccountShopID AND sbd.SubAccountID = 0 " & _
                    "LEFT OUTER JOIN DepositBank dA ON sbd.AccountBankID = dA.BankID " & _
                 "Where sbd.SessionAccountStatus NOT IN (0) Order by sbd.AccountDate, sbd.AccountShopID, sbd.AccountID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Returns the CashAmount of the first SessionMelvilorDailyDetail row for the shop and date, or
    ''' 0 when there is none. sessionDate must be an SQL date literal.
    ''' </summary>
    Public Shared Function GetMelvilorCashAmount(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                               ByVal sessionDate As String, ByVal productLevelID As Integer) As Decimal
        Dim sqlCmd As String
        Dim dtResult As DataTable
        sqlCmd = "Select * From SessionMelvilorDailyDetail Where SessionDate = " & sessionDate & _
                  " AND ProductLevelID = " & productLevelID
        dtResult = dbUtil.List(sqlCmd, objCnn)
        If dtResult.Rows.Count = 0 Then
            Return 0
        End If
        Return dtResult.Rows(0)("CashAmount")
    End Function

    ''' <summary>
    ''' Returns the computer's RegistrationNumber, or an empty string when the computer is not found
    ''' or the value is null.
    ''' </summary>
    Public Shared Function GetComputerRegistrationNumber(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                       ByVal comID As Integer) As String
        Dim sqlCmd As String
        Dim dtTemp As DataTable
        sqlCmd = "Select RegistrationNumber From ComputerName Where ComputerID = " & comID
        dtTemp = dbUtil.List(sqlCmd, objCnn)
        If dtTemp.Rows.Count = 0 Then
            Return ""
        End If
        If IsDBNull(dtTemp.Rows(0)("RegistrationNumber")) = False Then
            Return dtTemp.Rows(0)("RegistrationNumber")
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Lists the staff recorded as ending the day for one shop and session date, joined to Staffs.
    ''' sessionDate must be an SQL date literal.
    ''' </summary>
    Public Shared Function GetEndDayStaffDetail(ByVal dbUtil As CDBUtil, ByVal objcnn As MySql.Data.MySqlClient.MySqlConnection, _
                                            ByVal shopID As Integer, sessionDate As String) As DataTable
        Dim sqlCmd = "Select s.StaffID, s.StaffCode, s.StaffFirstName, s.StaffLastName From SessionEndDayDetail sd, Staffs s " & _
                        "Where sd.EndDayStaffID = s.StaffID AND sd.ProductLevelID = " & shopID & " AND " & _
                        "SessionDate = " & sessionDate
        Return dbUtil.List(sqlCmd, objcnn)
    End Function
End Class
