-- Sample day for the example: shop 1 with terminal 1 and staff 1, two sessions on 2026-12-14,
-- a Dine In bill paid in cash, a Take Away bill with a discount paid by credit card,
-- a voided bill and a stock-only (non-sale) bill.
INSERT INTO ProductLevel (ProductLevelID, ProductLevelCode, ProductLevelName, ShopType, ShopVAT, PrintStockOnlyInSession)
    VALUES (1, 'S01', 'Main Shop', 1, 7, 1);
INSERT INTO ShopSaleMode (ShopID, SaleMode) VALUES (1, 1), (1, 2);
INSERT INTO ComputerName (ComputerID, ComputerName, RegistrationNumber, PayTypeAvailable) VALUES (1, 'POS 1', 'REG-001', ',1,2,3,');
INSERT INTO ComputerAccess (ComputerID, ProductLevelID) VALUES (1, 1);
INSERT INTO StaffRole (StaffRoleID, StaffRoleName) VALUES (1, 'Manager');
INSERT INTO Staffs (StaffID, StaffRoleID, StaffCode, StaffFirstName, StaffLastName, Activated) VALUES (1, 1, 'M01', 'Anna', 'Lee', 1);
INSERT INTO Language (LangID, LangCultureString) VALUES (1, 'en-US');
INSERT INTO ReceiptHeaderFooter (ShopID, HeaderFooterType, LineOrder, TextInLine) VALUES (1, 8, 1, 'MAIN SHOP'), (1, 28, 1, 'Thank you');
INSERT INTO DocumentType (DocumentTypeID, ShopID, ComputerID, LangID, DocumentTypeHeader) VALUES (1, 0, 0, 1, 'R'), (3, 0, 0, 1, 'ST');
INSERT INTO PayType (TypeID, PayTypeCode, PayType, DisplayName) VALUES (1, 'CA', 'Cash', 'Cash'), (2, 'CC', 'Credit Card', 'Credit Card'), (3, 'SM', 'Staff Meal', 'Staff Meal');
INSERT INTO PaymentTypeMaterialDocument (PayTypeID, SaleDocumentTypeID) VALUES (3, 3);
INSERT INTO CreditCardType (CCTypeID, CreditCardType) VALUES (1, 'Visa');
INSERT INTO BankName (BankNameID, BankName) VALUES (1, 'City Bank');
INSERT INTO ProductGroup (ProductGroupID, ProductGroupCode, ProductGroupName, ProductGroupOrdering, PrintDeptForSession) VALUES (1, 'FD', 'Food', 1, 1);
INSERT INTO ProductDept (ProductDeptID, ProductGroupID, ProductDeptName, ProductDeptOrdering, PrintProductForSession) VALUES (1, 1, 'Main Dishes', 1, 1);
INSERT INTO Products (ProductID, ProductDeptID, ProductName, ProductOrdering) VALUES (1, 1, 'Fried Rice', 1), (2, 1, 'Noodles', 2), (3, 1, 'Rice Bag', 3);

INSERT INTO Session (SessionID, ComputerID, ProductLevelID, SessionDate, OpenSessionDateTime, CloseSessionDateTime, OpenSessionAmount, CloseSessionAmount, OpenStaffID, CloseStaffID, IsEndDaySession)
    VALUES (1, 1, 1, '2026-12-14', '2026-12-14 08:00:00', '2026-12-14 14:00:00', 500, 700, 1, 1, 0),
           (2, 1, 1, '2026-12-14', '2026-12-14 14:00:00', '2026-12-14 22:00:00', 0, 0, 1, 1, 1);
INSERT INTO SessionEndDayDetail (ProductLevelID, SessionDate, EndDayStaffID) VALUES (1, '2026-12-14', 1);

-- Bill 1: Dine In, 2 Fried Rice (120) + 1 Noodles (80), cash 200.
-- Bill 2: Take Away, 2 Noodles (160) less a 16 discount, credit card 144.
-- Bill 3: voided Dine In bill, 1 Fried Rice (60).
-- Bill 4: stock-only bill (status 11, document type 3), 5 Rice Bags (50), paid as Staff Meal.
INSERT INTO OrderTransaction (TransactionID, ComputerID, ShopID, SessionID, CloseComputerID, PaidStaffID, TransactionStatusID, SaleMode, DocType, ReceiptYear, ReceiptMonth, ReceiptID, NoCustomer, OtherPercentDiscount, TransactionVATable, TransactionVAT, ReceiptPayPrice, ReceiptSalePrice, ReceiptDiscount)
    VALUES (1, 1, 1, 1, 1, 1, 2, 1, 1, 2026, 12, 1, 2, 0, 200, 13.08, 200, 200, 0),
           (2, 1, 1, 2, 1, 1, 2, 2, 1, 2026, 12, 2, 1, 10, 144, 9.42, 144, 144, 16),
           (3, 1, 1, 2, 1, 1, 5, 1, 1, 2026, 12, 3, 1, 0, 60, 3.93, 60, 60, 0),
           (4, 1, 1, 2, 1, 1, 11, 1, 3, 2026, 12, 1, 0, 0, 0, 0, 50, 50, 0);
INSERT INTO OrderDetail (TransactionID, ComputerID, OrderDetailID, ProductID, Amount, SaleMode, OrderStatusID)
    VALUES (1, 1, 1, 1, 2, 1, 1), (1, 1, 2, 2, 1, 1, 1), (2, 1, 1, 2, 2, 2, 1), (3, 1, 1, 1, 1, 1, 1), (4, 1, 1, 3, 5, 1, 1);
INSERT INTO OrderDiscountDetail (TransactionID, ComputerID, OrderDetailID, TotalRetailPrice, TotalPrice, SalePrice, OtherPercentDiscount)
    VALUES (1, 1, 1, 120, 120, 120, 0), (1, 1, 2, 80, 80, 80, 0), (2, 1, 1, 160, 160, 144, 16), (3, 1, 1, 60, 60, 60, 0), (4, 1, 1, 50, 50, 50, 0);
INSERT INTO PayDetail (TransactionID, ComputerID, PayTypeID, Amount, CreditCardType, BankName)
    VALUES (1, 1, 1, 200, 0, 0), (2, 1, 2, 144, 1, 1), (3, 1, 1, 60, 0, 0), (4, 1, 3, 50, 0, 0);
