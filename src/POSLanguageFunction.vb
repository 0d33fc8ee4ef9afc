' Loads a translation table from LangModuleRes.xml and looks up screen text in it, falling back to
' text the caller supplies. Both loaders fill the shared dtPOSLanguage with the first table of the
' XML file. One loader takes a given folder or the current directory; the other reads the folder
' from the database and also switches the language column. GetLanguageText filters that table by
' form and text IDs and reads the column named from POSLangID. Both fields are Shared, so one load
' serves every caller, and lookups made before any load, or after a failed one, return the default
' text.
Imports POSMySQL
Imports POSDBSQLFront

Class POSLanguageFunction
#Region "declare structure"

    ''' <summary>
    ''' Form IDs passed as formID to GetLanguageText; a text is only found when its row's FormID
    ''' value in the XML file equals one of these numbers.
    ''' </summary>
    Public Const LANG_MANAGEMANAGETRANSACTION_MAINANDTRANSACTIONMODULE = 1
    Public Const LANG_MANAGEMANAGETRANSACTION_MOVEORDER = 2
    Public Const LANG_MANAGEMANAGETRANSACTION_NOCOPY = 3
    Public Const LANG_FRONTUTIL = 4
    Public Const LANG_MANAGEORDER_MAINMODULE = 5
    Public Const LANG_MANAGEORDER_ADDFLEXIBLE = 6
    Public Const LANG_MANAGEORDER_ADDOTHERPRODUCT = 7
    Public Const LANG_MANAGEORDER_ADDPRODUCTAMOUNTSIZE = 8
    Public Const LANG_MANAGEORDER_REPRINTORDER = 9
    Public Const LANG_MANAGEORDER_CALCULATEDISCOUNT = 10
    Public Const LANG_MANAGEORDER_BONUSPRODUCT = 11
    Public Const LANG_MANAGEORDER_COUPONVOUCHERDISCOUNT = 12
    Public Const LANG_MANAGEORDER_FASTDISCOUNT = 13
    Public Const LANG_MANAGEORDER_MANAGEDISCOUNT = 14
    Public Const LANG_MANAGEORDER_MEMBERSTAFFDISCOUNT = 15
    Public Const LANG_MANAGEORDER_OTHERDISCOUNT = 16
    Public Const LANG_PAYMENT_MAINMODULE = 17
    Public Const LANG_PAYMENT_PAYMENT = 18
    Public Const LANG_PAYMENT_GROUPOFPAYMENT = 19
    Public Const LANG_PAYMENT_PAYBYCREDITCARD = 20
    Public Const LANG_PAYMENT_PAYBYCMANDOTHERPAYMENT = 21
    Public Const LANG_REPRINTVOID_MAINMODULE = 22
    Public Const LANG_REPRINTVOID_DISPLAYCOMPLETETRANSACTION = 23
    Public Const LANG_PRINTRECEIPT = 24
    Public Const LANG_PRINTJOBORDER = 25
    Public Const LANG_PRINTJOBORDER_FORM = 26
    Public Const LANG_SESSION_MAIN = 27
    Public Const LANG_SESSION_DISPLAYALLSESSION = 28
    Public Const LANG_SESSION_DISPLAYCOMPLETESESSION = 29
    Public Const LANG_SESSION_DISPLAYCURRENTSALE = 30
    Public Const LANG_SESSION_INSERTSESSIONAMOUNTANDCOPY = 31
    Public Const LANG_CASHINOUT_MAINANDPRINTRECEIPT = 32
    Public Const LANG_CASHINOUT_CASHOUNTTRANSACTION = 33
    Public Const LANG_CASHINOUT_DISPLAYCOMPLETECASHINOUT = 34
    Public Const LANG_FRONTREPORT_MAIN = 35
    Public Const LANG_FRONTREPORT_DISPLAYCURRENTORDER = 36
    Public Const LANG_FRONTREPORT_DISPLAYHISTORYORDER = 37
    Public Const LANG_FRONTREPORT_OPERATIONCODEDESCRIPTION = 38
    Public Const LANG_FRONTREPORT_DISPLAYORDERBOOKRECORD = 39
    Public Const LANG_FRONTREPORT_DISPLAYREPRINTBILL = 40
    Public Const LANG_FRONTREPORT_DISPLAYRETURNPRODUCT = 41
    Public Const LANG_FRONTREPORT_SALEBYPRODUCT = 42
    Public Const LANG_FRONTREPORT_DISPLAYSTOCKINSALE = 43
    Public Const LANG_REWARDREDEEM_MAIN = 44
    Public Const LANG_REWARDREDEEM_REDEEMTRANSACTION = 45
    Public Const LANG_MANAGEORDER_BUFFETEXTENTPRODUCT = 46
    Public Const LANG_FULLTAX_MAIN = 47
    Public Const LANG_FULLTAX_SEARCHCUSTOMERANDADDRESS = 48
    Public Const LANG_FULLTAX_SEARCHFULLTAX = 49
    Public Const LANG_FULLTAX_PRINTMODULE = 50
    Public Const LANG_FULLTAX_PRINTHALFA4FORM = 51
    Public Const LANG_FULLTAX_PRINTRECEIPTFORM = 52
    Public Const LANG_REWARDREDEEM_REPRINTVOIDREDEEM = 53
    Public Const LANG_REPRINTALLBILL_MAIN = 54
    Public Const LANG_AUTHORZIEWINDOW = 55
    Public Const LANG_RETURNPRODUCT = 56
    Public Const LANG_INVENTORYATFRONT = 57
    Public Const LANG_PAYMENT_EXCHANGERATE = 58
    Public Const LANG_FRONTREPORT_DEPOSITREPORT = 59
    Public Const LANG_SHOPEXPENSE_EXPENSETRANSACTION = 60
    Public Const LANG_SHOPEXPENSE_DISPLAYCOMPLETESHOPEXPENSE = 61
    Public Const LANG_PTTFEATURE_BLUECARD = 62
    Public Const LANG_PAYMENT_PREPAID = 63


    Private Const LANGUAGEXML_FILENAME = "LangModuleRes.xml"
    Private Const LANGUAGEXMLSCHEMA_FILENAME = "LangModuleRes.xsd"
    ''' <summary>
    ''' Selects the column GetLanguageText reads: value n reads column "Lang" &amp; n, so the
    ''' default 2 reads Lang2 and the tablet loader's 1 reads Lang1.
    ''' </summary>
    Public Shared POSLangID As Integer = 2
    Public Shared languagePath As String
    ''' <summary>
    ''' Replaced as a whole on each load, never merged with earlier contents.
    ''' </summary>
    Public Shared dtPOSLanguage As DataTable
#End Region

#Region "Language Configuration"
    ''' <summary>
    ''' Builds the path from xmlFolder, so folder C:\pos gives C:\pos\LangModuleRes.xml with the
    ''' Windows separator, and keeps only the file's first table. The table is reset before reading,
    ''' so a missing or unreadable file replaces earlier translations with an empty table instead of
    ''' keeping them, and nothing is raised or logged.
    ''' </summary>
    Public Shared Sub SetLanguageXMLFile(ByVal xmlFolder As String)
        Dim xml As New DataSet
        Dim fileName As String
        dtPOSLanguage = New DataTable
        Try
            fileName = xmlFolder & System.IO.Path.DirectorySeparatorChar & LANGUAGEXML_FILENAME
            If Trim(fileName) = "" Then
                dtPOSLanguage = New DataTable
            End If
            xml.ReadXml(fileName)
            If xml.Tables.Count = 0 Then
                dtPOSLanguage = New DataTable
            Else
                dtPOSLanguage = xml.Tables(0)
            End If
        Catch ex As Exception
            dtPOSLanguage = New DataTable
        End Try
    End Sub

    ''' <summary>
    ''' Uses the process working directory, which can differ from the folder holding the executable.
    ''' </summary>
    Public Shared Sub SetLanguageXMLFile()
        Dim currentPath As String
        currentPath = Environment.CurrentDirectory
        SetLanguageXMLFile(currentPath)
    End Sub

    ''' <summary>
    ''' Same load as SetLanguageXMLFile, but the folder comes from
    ''' BackOfficeReportSQL.GetTabletResourceFolder, and a failure is written through
    ''' POSUtilSQL.InsertErrorDetail with the exception text before the table is left empty.
    ''' </summary>
    Public Shared Sub SetLanguageXMLFileFromTabletWebService(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySql.Data.MySqlClient.MySqlConnection)
        Dim resourceFolder As String
        Dim xml As DataSet
        Dim fileName As String
        resourceFolder = Trim(BackOfficeReportSQL.GetTabletResourceFolder(dbUtil, conn))
        If resourceFolder = "" Then
            dtPOSLanguage = New DataTable
        End If
        xml = New DataSet
        dtPOSLanguage = New DataTable
        Try
            fileName = resourceFolder & System.IO.Path.DirectorySeparatorChar & LANGUAGEXML_FILENAME
            If Trim(fileName) = "" Then
                dtPOSLanguage = New DataTable
            End If

            xml.ReadXml(fileName)
            If xml.Tables.Count = 0 Then
                dtPOSLanguage = New DataTable
            Else
                dtPOSLanguage = xml.Tables(0)
            End If

            ' Reached only when ReadXml did not throw, so a failed load leaves POSLangID as it
            ' was; a file that yields no table still switches it to 1.
            POSLangID = 1 'set to tablet language

        Catch ex As Exception
            Dim strEx As String = ex.ToString
            POSUtilSQL.InsertErrorDetail(dbUtil, conn, "Tablet WebService Language Folder : Set Language Failed At " & strEx)
            dtPOSLanguage = New DataTable
        End Try
    End Sub

    ''' <summary>
    ''' Returns defaultText whenever no translation can be read: an empty table, no matching row, a
    ''' missing Lang column, or a cell that cannot become a string.
    ''' </summary>
    Public Shared Function GetLanguageText(ByVal formID As Integer, ByVal textID As Integer, ByVal defaultText As String) As String
        Dim r As String
        Dim rowFilter As String
        Dim dr() As DataRow

        If dtPOSLanguage Is Nothing Then
            dtPOSLanguage = New DataTable
        End If

        If dtPOSLanguage.Rows.Count = 0 Then
            r = defaultText
        Else

            ' For formID 5 and textID 3 the filter reads FormID = '5' AND TextID = '3'.
            rowFilter = "FormID = '" & formID & "' AND TextID = '" & textID & "'"

            Try
                Dim strLangID As String

                dr = dtPOSLanguage.Select(rowFilter)
                If dr.Length = 0 Then
                    r = defaultText
                    Return r
                End If

                strLangID = "Lang" & POSLangID

                Try
                    ' When several rows match, only the first is used; the inner Catch turns a
                    ' missing column into defaultText without leaving the function early.
                    r = dr(0).Item(strLangID)
                    Return r
                Catch ex As Exception
                    r = defaultText
                End Try

            Catch ex As Exception
                r = defaultText
            End Try

        End If

        Return r
    End Function

#End Region

End Class
