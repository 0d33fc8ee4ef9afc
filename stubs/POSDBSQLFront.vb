' Stand-in for the maker's POSDBSQLFront library (POSUtilSQL, POSProductSQL): front queries on the POS database of
' db/schema.sql. Values reach the SQL as MySqlParameter.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSDBSQLFront
    Public Class POSUtilSQL
        Friend Shared Function ListWithParameters(ByVal sqlText As String, ByVal conn As MySqlConnection, ByVal ParamArray parameters() As MySqlParameter) As DataTable
            Dim table As New DataTable
            Using command As New MySqlCommand(sqlText, conn)
                command.Parameters.AddRange(parameters)
                Using adapter As New MySqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
            End Using
            Return table
        End Function

        Public Shared Function GetComputerProperty(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal computerID As Integer) As DataTable
            Return ListWithParameters("Select * From ComputerName Where ComputerID = @computerID", conn, New MySqlParameter("@computerID", computerID))
        End Function

        Public Shared Function GetMainProperty(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection) As DataTable
            Return dbUtil.List("Select * From Property", conn)
        End Function

        Public Shared Function IsStaffHasThisPermission(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal staffID As Integer, ByVal permissionName As String) As Boolean
            Dim table As DataTable = ListWithParameters("Select sp.PermissionName From Staffs s, StaffPermission sp " &
                                                        "Where s.StaffID = @staffID AND s.StaffRoleID = sp.StaffRoleID AND sp.PermissionName = @permissionName",
                                                        conn, New MySqlParameter("@staffID", staffID), New MySqlParameter("@permissionName", permissionName))
            Return table.Rows.Count > 0
        End Function

        Public Shared Sub InsertErrorDetail(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal errorMessage As String)
            Using command As New MySqlCommand("Insert INTO ErrorDetail (ErrorDateTime, ErrorMessage) VALUES (Now(), @errorMessage)", conn)
                command.Parameters.AddWithValue("@errorMessage", errorMessage)
                command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>The lines of one header or footer set of the shop, in line order.</summary>
        Public Shared Function GetReceiptHeaderOrFooter(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByVal headerFooterType As Integer) As DataTable
            Return ListWithParameters("Select TextInLine From ReceiptHeaderFooter Where ShopID = @shopID AND HeaderFooterType = @headerFooterType Order By LineOrder",
                                      conn, New MySqlParameter("@shopID", shopID), New MySqlParameter("@headerFooterType", headerFooterType))
        End Function

        Public Shared Function GetServerCurrentDateTime(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection) As Date
            Return CDate(dbUtil.List("Select Now() as CurrentDateTime", conn).Rows(0)("CurrentDateTime"))
        End Function

        ''' <summary>Pay types whose comma-separated PayTypeProperty lists the property ID.</summary>
        Public Shared Function ListPaymentThatSetThisPropertyID(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal propertyID As Integer) As DataTable
            Return ListWithParameters("Select TypeID, PayTypeCode, DisplayName From PayType Where Deleted = 0 AND FIND_IN_SET(@propertyID, PayTypeProperty) > 0",
                                      conn, New MySqlParameter("@propertyID", CStr(propertyID)))
        End Function

        ''' <summary>The columns of a table, one row each with the column name in Field.</summary>
        Public Shared Function GetTableInfo(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal tableName As String) As DataTable
            Return ListWithParameters("Select COLUMN_NAME as Field, COLUMN_TYPE as Type From information_schema.COLUMNS " &
                                      "Where TABLE_SCHEMA = DATABASE() AND TABLE_NAME = @tableName Order By ORDINAL_POSITION",
                                      conn, New MySqlParameter("@tableName", tableName))
        End Function

        ''' <summary>True when a column list from SHOW FIELDS or GetTableInfo names the field.</summary>
        Public Shared Function HasFieldInDataTable(ByVal fieldTable As DataTable, ByVal fieldName As String) As Boolean
            If fieldTable Is Nothing OrElse Not fieldTable.Columns.Contains("Field") Then Return False
            For Each row As DataRow In fieldTable.Rows
                If String.Equals(CStr(row("Field")), fieldName, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Public Shared Function IsFieldNameExist(ByVal fieldTable As DataTable, ByVal fieldName As String) As Boolean
            Return HasFieldInDataTable(fieldTable, fieldName)
        End Function

        Public Shared Function IsFieldNameExist(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal tableName As String, ByVal fieldName As String) As Boolean
            Return HasFieldInDataTable(GetTableInfo(dbUtil, conn, tableName), fieldName)
        End Function
    End Class

    Public Class POSProductSQL
        Public Shared Function GetProductGroupDetail(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal productGroupID As Integer) As DataTable
            Return POSUtilSQL.ListWithParameters("Select * From ProductGroup Where ProductGroupID = @id", conn, New MySqlParameter("@id", productGroupID))
        End Function

        Public Shared Function GetProductDeptDetail(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal productDeptID As Integer) As DataTable
            Return POSUtilSQL.ListWithParameters("Select * From ProductDept Where ProductDeptID = @id", conn, New MySqlParameter("@id", productDeptID))
        End Function

        Public Shared Function GetProductDetail(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal productID As Integer) As DataTable
            Return POSUtilSQL.ListWithParameters("Select * From Products Where ProductID = @id", conn, New MySqlParameter("@id", productID))
        End Function

        ''' <summary>The product group name column of alias pg; with a language ID its translation when not empty.</summary>
        Public Shared Function StringForProductGroupNameInSQLStatement(ByVal langID As Integer) As String
            Return NameInLanguage("pg.ProductGroupName", langID)
        End Function

        Public Shared Function StringForProductDeptNameInSQLStatement(ByVal langID As Integer) As String
            Return NameInLanguage("pd.ProductDeptName", langID)
        End Function

        Public Shared Function StringForProductNameInSQLStatement(ByVal langID As Integer) As String
            Return NameInLanguage("p.ProductName", langID)
        End Function

        Private Shared Function NameInLanguage(ByVal column As String, ByVal langID As Integer) As String
            If langID = 0 Then Return column
            Return "IF(IFNULL(" & column & langID & ", '') = '', " & column & ", " & column & langID & ")"
        End Function
    End Class
End Namespace
