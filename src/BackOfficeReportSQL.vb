' Holds the SQL lookups the back-office report needs from the front database: pay types and their
' groups, language, staff, shop settings, reward point settings, deposit products, exchange-rate
' configuration, and the column lists of several tables. PayType columns are found at run time
' with SHOW FIELDS. Columns a database lacks are replaced by literal defaults, so one query text
' works across schemas that differ in which optional columns they have. ListAvailablePayment joins
' three SELECTs with UNION: ordinary pay types, other-receipt pay types, and one header row per
' pay type group. The three column lists must stay in the same order. Shop lookups go through
' ListForShop with a bound @shopID parameter, and the other lookups build their SQL text directly.
Imports System.Globalization
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Friend Class BackOfficeReportSQL

    ''' <summary>
    ''' Returns the optional PayType columns for the pay type SELECTs and, through strForPayGroup,
    ''' the matching list for the group-header SELECT. Each fragment starts with a comma and ends
    ''' with a space, so it can go straight after "EDCType " and before "From". Example: a table
    ''' with MinimumCanPayPrice but without MaximumCanPayPrice gives ", MinimumCanPayPrice , 0 as
    ''' MaximumCanPayPrice ...".
    ''' </summary>
    Private Shared Function StringForGetPayTypeNewField(ByVal DBUtil As CDBUtil, objcnn As MySqlConnection, ByRef strForPayGroup As String) As String
        Dim resultText As String = ""
        strForPayGroup = ""
        Dim sqlText As String = "Show Fields From PayType "
        ' SHOW FIELDS returns one row per column with its name in "Field", which the Select
        ' filters below test.
        Dim resultTable As DataTable = DBUtil.List(sqlText, objcnn)
        Dim foundRows() As DataRow
        foundRows = resultTable.Select("Field = 'MinimumCanPayPrice'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as MinimumCanPayPrice "
        Else
            resultText &= ", MinimumCanPayPrice "
        End If
        ' The group-header rows do not read PayType columns, so they always get the literal
        ' default. This keeps the same column count and order as the pay type SELECTs, which UNION
        ' needs.
        strForPayGroup &= ", 0 as MinimumCanPayPrice "

        foundRows = resultTable.Select("Field = 'MaximumCanPayPrice'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as MaximumCanPayPrice "
        Else
            resultText &= ", MaximumCanPayPrice "
        End If
        strForPayGroup &= ", 0 as MaximumCanPayPrice "

        foundRows = resultTable.Select("Field = 'NoPrintReceiptCopy'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as NoPrintReceiptCopy "
        Else
            resultText &= ", NoPrintReceiptCopy "
        End If
        strForPayGroup &= ", 0 as NoPrintReceiptCopy "

        foundRows = resultTable.Select("Field = 'IsVoidFromEDC'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as IsVoidFromEDC "
        Else
            resultText &= ", IsVoidFromEDC "
        End If
        strForPayGroup &= ", 0 as IsVoidFromEDC "

        foundRows = resultTable.Select("Field = 'PayTypeProperty'")
        If foundRows.Length = 0 Then
            ' This column defaults to an empty string rather than 0, in both lists.
            resultText &= ", '' as PayTypeProperty "
        Else
            resultText &= ", PayTypeProperty "
        End If
        strForPayGroup &= ", '' as PayTypeProperty "

        foundRows = resultTable.Select("Field = 'IsPrintOtherReceipt'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as IsPrintOtherReceipt "
        Else
            resultText &= ", IsPrintOtherReceipt "
        End If
        strForPayGroup &= ", 0 as IsPrintOtherReceipt "

        foundRows = resultTable.Select("Field = 'DefaultCreditCardType'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as DefaultCreditCardType "
        Else
            resultText &= ", DefaultCreditCardType "
        End If
        strForPayGroup &= ", 0 as DefaultCreditCardType "

        foundRows = resultTable.Select("Field = 'DefaultBankName'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as DefaultBankName "
        Else
            resultText &= ", DefaultBankName "
        End If
        strForPayGroup &= ", 0 as DefaultBankName "

        foundRows = resultTable.Select("Field = 'UseNoRoundingPrice'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as UseNoRoundingPrice "
        Else
            resultText &= ", UseNoRoundingPrice "
        End If
        strForPayGroup &= ", 0 as UseNoRoundingPrice "

        foundRows = resultTable.Select("Field = 'AdjustAmountToPayType'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as AdjustAmountToPayType "
        Else
            resultText &= ", AdjustAmountToPayType "
        End If
        strForPayGroup &= ", 0 as AdjustAmountToPayType "

        foundRows = resultTable.Select("Field = 'OtherReceiptSkipExcludeVATAndServiceCharge'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as OtherReceiptSkipExcludeVATAndServiceCharge "
        Else
            resultText &= ", OtherReceiptSkipExcludeVATAndServiceCharge "
        End If
        strForPayGroup &= ", 0 as OtherReceiptSkipExcludeVATAndServiceCharge "

        foundRows = resultTable.Select("Field = 'OtherReceiptHasCashInProductID'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as OtherReceiptHasCashInProductID "
        Else
            resultText &= ", OtherReceiptHasCashInProductID "
        End If
        strForPayGroup &= ", 0 as OtherReceiptHasCashInProductID "

        foundRows = resultTable.Select("Field = 'OtherReceiptPrinterID'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as OtherReceiptPrinterID "
        Else
            resultText &= ", OtherReceiptPrinterID "
        End If
        strForPayGroup &= ", 0 as OtherReceiptPrinterID "

        foundRows = resultTable.Select("Field = 'IsDisplayCashChange'")
        If foundRows.Length = 0 Then
            resultText &= ", 0 as IsDisplayCashChange "
        Else
            resultText &= ", IsDisplayCashChange "
        End If
        strForPayGroup &= ", 0 as IsDisplayCashChange "

        ' Any new optional column must be added to both lists at the same position, or the UNION
        ' in ListAvailablePayment will no longer line up.
        Return resultText
    End Function

    ''' <summary>
    ''' Parses a comma-separated ID list and writes it back in invariant form, so only plain
    ''' integers reach the IN (...) clauses. Example: " 3, 05,7" becomes "3,5,7". An empty string or
    ''' a non-numeric part such as "3,a" throws ArgumentException.
    ''' </summary>
    Private Shared Function ToIDListText(ByVal idList As String) As String
        Dim ids As New List(Of String)
        For Each part As String In idList.Split(","c)
            Dim id As Long
            ' NumberStyles.Integer accepts surrounding spaces and a leading sign, so "-1" passes
            ' while "1.5" and "" do not.
            If Not Long.TryParse(part.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, id) Then
                Throw New ArgumentException("Invalid pay type ID list.", "paymentType")
            End If
            ids.Add(id.ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", ids)
    End Function

    ''' <summary>
    ''' Lists the given pay types plus one header row per pay type group, as one ordered table.
    ''' viewPayType chooses which kinds of pay type are included, and langID chooses the language of
    ''' the group names.
    ''' </summary>
    Public Shared Function ListAvailablePayment(ByVal DBUtil As CDBUtil, objcnn As MySqlConnection, ByVal paymentType As String, langID As Integer, viewPayType As Integer) As DataTable
        ' A language ID of 0 is treated as language 1.
        If langID = 0 Then
            langID = 1
        End If

        ' Parsed before any SQL is built, so a bad list throws before the database is touched.
        Dim paymentTypeIDs As String = ToIDListText(paymentType)

        Dim payGroupFieldText As String = ""
        ' Also fills payGroupFieldText for the group-header SELECT.
        Dim payTypeNewFieldText As String = StringForGetPayTypeNewField(DBUtil, objcnn, payGroupFieldText)

        Dim hasNonOtherReceipt As Boolean
        Dim hasOtherReceipt As Boolean
        ' 1 or any unlisted value shows both kinds; 2 shows only pay types with IsOtherReceipt =
        ' 0; 3 shows only those with IsOtherReceipt = 1.
        Select Case viewPayType
            Case 1
                hasNonOtherReceipt = True
                hasOtherReceipt = True
            Case 2
                hasNonOtherReceipt = True
                hasOtherReceipt = False
            Case 3
                hasNonOtherReceipt = False
                hasOtherReceipt = True
            Case Else
                hasNonOtherReceipt = True
                hasOtherReceipt = True
        End Select

        Dim strCon As String = ""
        Dim sql As String = ""

        If hasNonOtherReceipt Then
            ' Ordinary pay types have no material document, so both document type IDs are 0.
            sql = "Select TypeID as PayTypeID, PayTypeCode, DisplayName, IsVAT, IsOtherReceipt, "
            sql &= "IsPrepaid, IsRequire,  IsOpenDrawer, PrepaidDiscountPercent, 0 as SaleDocumentTypeID, 0 as VoidDocumentTypeID, "
            sql &= "PayTypeGroupID,  DefaultPayPrice, IsFixPrice, MaxNoPayInTransaction, NotCheckSamePaymentDetail, "
            sql &= "IsDisplayNameByOriginalPayType, "
            sql &= " PayTypeFunction, 0 as IsReachMaxNoPayment, "
            sql &= " CanEditDeletePaymentInMultiple, PayTypeOrdering, ConvertPayTypeTo, EDCType "
            sql &= payTypeNewFieldText
            sql &= "From PayType Where TypeID IN ("
            sql &= paymentTypeIDs
            sql &= ") AND Deleted = 0 AND IsOtherReceipt = 0 "
            ' Each included pay type SELECT ends in UNION, because the group-header SELECT always
            ' follows. Plain UNION also drops identical rows.
            sql &= "UNION "
        End If
        If hasOtherReceipt Then
            ' Other-receipt pay types take their document type IDs from
            ' PaymentTypeMaterialDocument. A type with no row there is left out, and a type with
            ' several rows appears once per row.
            sql &= "Select pt.TypeID as PayTypeID, pt.PayTypeCode, pt.DisplayName, pt.IsVAT, pt.IsOtherReceipt, "
            sql &= " pt.IsPrepaid, pt.IsRequire, pt.IsOpenDrawer, pt.PrepaidDiscountPercent, pmd.SaleDocumentTypeID, pmd.VoidDocumentTypeID, "
            sql &= " pt.PayTypeGroupID, pt.DefaultPayPrice, pt.IsFixPrice, pt.MaxNoPayInTransaction, pt.NotCheckSamePaymentDetail, "
            sql &= " pt.IsDisplayNameByOriginalPayType, pt.PayTypeFunction, "
            sql &= " 0 as IsReachMaxNoPayment, "
            sql &= "pt.CanEditDeletePaymentInMultiple, pt.PayTypeOrdering, pt.ConvertPayTypeTo, pt.EDCType "
            sql &= payTypeNewFieldText
            sql &= "From PayType pt, PaymentTypeMaterialDocument pmd Where pt.TypeID IN ("
            sql &= paymentTypeIDs
            sql &= ") AND pt.Deleted = 0 AND  IsOtherReceipt = 1 AND pt.TypeID = pmd.PayTypeID "
            sql &= "UNION "
        End If

        ' Limits the group headers to groups that hold at least one pay type of the kind being
        ' shown.
        If hasNonOtherReceipt And hasOtherReceipt Then
            strCon = ""
        ElseIf hasNonOtherReceipt And hasOtherReceipt = False Then
            strCon = " AND pt.IsOtherReceipt = 0 "
        ElseIf hasNonOtherReceipt = False And hasOtherReceipt Then
            strCon = " AND pt.IsOtherReceipt = 1 "
        End If

        ' Header rows have PayTypeID -1 and an empty code, and carry the group's name in the
        ' DisplayName position. DISTINCT gives one header per group even when several listed pay
        ' types share it.
        sql &= "Select Distinct -1 as PayTypeID, '' as PayTypeCode, ptg.PayTypeGroupName, 0 as IsVAT, " &
                " 0 as IsOtherReceipt, " &
                "0 as IsPrepaid, 0 as IsRequire, 0 as IsOpenDrawer, 0 as PrepaidDiscountPercent, " &
                " 0 as SaleDocumentTypeID, 0 as VoidDocumentTypeID, " &
                "ptg.PayTypeGroupID,  0 as DefaultPayPrice, 0 as IsFixPrice, 0 as MaxNoPayInTransaction, 0 as NotCheckSamePaymentDetail, " &
                " 0 as IsDisplayNameByOriginalPayType, " &
                "0 as PayTypeFunction, " &
                " 0 as IsReachMaxNoPayment, " &
                "0 as CanEditDeletePaymentInMultiple, 0 as PayTypeOrdering, 0 as ConvertPayTypeTo, 0 as EDCType "
        sql &= payGroupFieldText
        sql &= "From PayType pt, PayTypeGroup ptg Where pt.TypeID IN ("
        sql &= paymentTypeIDs
        ' Pay types with PayTypeGroupID 0 get no header row. A group with no PayTypeGroup row in
        ' this language also gets none.
        sql &= ") AND pt.Deleted = 0 AND pt.PayTypeGroupID <> 0 AND " &
                " pt.PayTypeGroupID = ptg.PayTypeGroupID AND ptg.LangID = " & langID &
                strCon
        ' Applies to the whole UNION and uses the column names of the first SELECT. The rows of a
        ' group stay together, and a header (ordering 0, ID -1) comes before that group's pay
        ' types that have a higher ordering, or the same ordering and a higher ID.
        sql &= " Order by PayTypeGroupID, PayTypeOrdering, PayTypeID, DisplayName "
        Return DBUtil.List(sql, objcnn)
    End Function

    ''' <summary>
    ''' All Language columns for one language; the table is empty when the ID has no row.
    ''' </summary>
    Public Shared Function GetLanugageDetail(ByVal DBUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal langID As Integer) As DataTable
        Dim sql As String = "Select * From Language Where LangID = " & langID
        Return DBUtil.List(sql, objCnn)
    End Function

    ''' <summary>
    ''' Reads the text value of one fixed ProgramPropertyValue entry. Returns "" when the row is
    ''' missing or its PropertyTextValue is NULL, so callers never get DBNull.
    ''' </summary>
    Public Shared Function GetTabletResourceFolder(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As String
        Dim sql As String = "Select * From ProgramPropertyValue Where ProgramTypeID = 2 AND PropertyID = " & 9 & " AND KeyID = 1 "
        Dim tb As DataTable = dbUtil.List(sql, objCnn)
        If tb.Rows.Count = 0 Then
            Return ""
        End If
        If IsDBNull(tb.Rows(0)("PropertyTextValue")) Then
            Return ""
        Else
            Return CStr(tb.Rows(0)("PropertyTextValue"))
        End If
    End Function

    ''' <summary>
    ''' ComputerID of the first ComputerAccess row for the shop, or 0 when the shop has none.
    ''' </summary>
    Public Shared Function GetComputerIDFromComputerAccess(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer) As Integer
        Dim sql As String = "Select * FROM ComputerAccess Where ProductLevelID = " & shopID
        Dim tb As DataTable = dbUtil.List(sql, objCnn)
        If tb.Rows.Count = 0 Then
            Return 0
        Else
            Return CInt(tb.Rows(0)("ComputerID"))
        End If
    End Function

    ''' <summary>
    ''' Staff columns are renamed for callers (GroupID, FirstName, LastName, GroupName). The inner
    ''' join with StaffRole and the Deleted = 0 test give an empty table for a deleted staff member,
    ''' an unknown ID, or a role missing from StaffRole.
    ''' </summary>
    Public Shared Function GetStaffDetail(ByVal DBUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer) As DataTable
        Dim sql As String = "Select s.StaffID, s.StaffRoleID as GroupID, s.StaffFirstName as FirstName, " &
                        " s.StaffLastName as LastName, s.Activated, s.LastUseDate, s.StaffCode, sr.StaffRoleName as GroupName" &
                        " From Staffs s, StaffRole sr" &
                        " Where s.StaffID = " & staffID & " AND s.StaffRoleID = sr.StaffRoleID ANd s.Deleted = 0"
        Return DBUtil.List(sql, objCnn)
    End Function

    ''' <summary>
    ''' saleDate is pasted into the SQL as is, so it must already be a quoted SQL date literal or
    ''' expression. True when at least one activated setting has started by that date and has either
    ''' no end time or ends on or after it.
    ''' </summary>
    Public Shared Function HasRewardPointFeature(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal saleDate As String) As Boolean
        Dim sql As String = "Select * From RewardPointSetting " &
                                "Where Activated = 1" &
                                " AND StartPointTime <= " & saleDate &
                                " AND  ((EndPointTime IS NULL) OR (EndPointTime >= " & saleDate & "))"
        Dim rewardPointSettingTable As DataTable = dbUtil.List(sql, objCnn)
        If rewardPointSettingTable.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the column lists (SHOW FIELDS) of six front transaction tables. Five come back
    ''' through the ByRef tables and OrderTransactionFront is the return value. A caller can then
    ''' test which columns exist, the same way StringForGetPayTypeNewField does for PayType.
    ''' </summary>
    Public Shared Function GetTransactionFieldData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection,
                                             ByRef dtOrderDetailField As DataTable,
                                             ByRef dtOrderProductLinkField As DataTable,
                                             ByRef dtPayDetailField As DataTable,
                                             ByRef dtPayByVoucherField As DataTable,
                                             ByRef dtOtherIncomeField As DataTable) As DataTable
        Dim sql As String = "Show Fields From OrderDetailFront "
        dtOrderDetailField = dbUtil.List(sql, objCnn)

        sql = "Show Fields From OrderProductSetLinkDetailFront "
        dtOrderProductLinkField = dbUtil.List(sql, objCnn)

        sql = "Show Fields From PayDetailFront "
        dtPayDetailField = dbUtil.List(sql, objCnn)

        sql = "Show Fields From PayByVoucherFront "
        dtPayByVoucherField = dbUtil.List(sql, objCnn)

        sql = "Show Fields From OrderTransactionOtherIncomeDetailFront "
        dtOtherIncomeField = dbUtil.List(sql, objCnn)

        sql = "Show Fields From OrderTransactionFront "
        Return dbUtil.List(sql, objCnn)
    End Function

    ''' <summary>
    ''' Column lists of the product tables: ProductGroup and ProductDept through ByRef, Products as
    ''' the return value.
    ''' </summary>
    Public Shared Function GetProductFieldData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection,
                                         ByRef dtProductGroupField As DataTable, ByRef dtProductDeptField As DataTable) As DataTable
        Dim sql As String = "Show Fields From ProductGroup "
        dtProductGroupField = dbUtil.List(sql, objCnn)

        sql = "Show Fields From ProductDept "
        dtProductDeptField = dbUtil.List(sql, objCnn)

        sql = "Show Fields From Products "
        Return dbUtil.List(sql, objCnn)
    End Function

    ''' <summary>
    ''' Deposit product settings with the names of both products they link. A setting whose deposit
    ''' product or target product is missing from Products is left out by the join.
    ''' </summary>
    Public Shared Function GetDepositProductID(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        Dim retDT As DataTable
        Dim sql As String = "Select d.*, p1.ProductName as DepositProductName, p2.ProductName as DepositToProductName" &
                            " From DepositProductSetting d, Products p1, Products p2" &
                            " Where d.DepositProductID = p1.ProductID AND d.DepositToProductID = p2.ProductID "

        ' Any query error gives an empty DataTable with no columns, so callers see no rows instead
        ' of an exception.
        Try
            retDT = dbUtil.List(sql, objCnn)
        Catch ex As Exception
            retDT = New DataTable
        End Try

        Return retDT

    End Function

    ''' <summary>
    ''' Runs a query whose one value, the shop ID, is passed as the parameter @shopID.
    ''' </summary>
    Private Shared Function ListForShop(ByVal objCnn As MySqlConnection, ByVal sql As String, ByVal shopID As Integer) As DataTable
        Dim resultTable As New DataTable
        ' Using disposes the command and the adapter even if Fill throws.
        Using command As New MySqlCommand(sql, objCnn)
            command.Parameters.AddWithValue("@shopID", shopID)
            Using adapter As New MySqlDataAdapter(command)
                ' Fill opens the connection if it is closed and closes it again afterwards, so
                ' this works whether or not the caller has opened objCnn.
                adapter.Fill(resultTable)
            End Using
        End Using
        Return resultTable
    End Function

    ''' <summary>
    ''' The shop's row of ProductLevel, which also holds the shop's report settings.
    ''' </summary>
    Public Shared Function GetShopProperty(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer) As DataTable
        Return ListForShop(objCnn, "Select * From ProductLevel Where ProductLevelID = @shopID", shopID)
    End Function

    ''' <summary>
    ''' One row per sale mode set up for the shop, in ascending order.
    ''' </summary>
    Public Shared Function GetShopSaleMode(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer) As DataTable
        Return ListForShop(objCnn, "Select SaleMode From ShopSaleMode Where ShopID = @shopID Order By SaleMode", shopID)
    End Function

    ''' <summary>
    ''' The front program's properties of the shop: ProgramTypeID 1, keyed by the shop ID.
    ''' </summary>
    Public Shared Function GetShopProgramProperty(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer) As DataTable
        Return ListForShop(objCnn, "Select PropertyID, PropertyValue, PropertyTextValue From ProgramPropertyValue Where ProgramTypeID = 1 AND KeyID = @shopID", shopID)
    End Function

    ''' <summary>
    ''' Whole exchange-rate configuration. Errors are swallowed as in GetDepositProductID, and an
    ''' empty table is returned.
    ''' </summary>
    Public Shared Function GetExchangeCurrencyConfig(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        Dim retDT As DataTable
        Dim sql As String = "Select * From ExchangeRate_Config "

        Try
            retDT = dbUtil.List(sql, objCnn)
        Catch ex As Exception
            retDT = New DataTable
        End Try

        Return retDT
    End Function

End Class
