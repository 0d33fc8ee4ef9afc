Imports System.Data.Odbc
Imports POSBackOfficeReportFromFront.General
Imports pRoMiSeUtil.General
Imports pRoMiSeProgramProperty.General

Partial Module SessionReportModule
#Region "GetSessionPrintDiffAmountType"

    ''' <summary>
    ''' Determine mode of compare amount between custom voucher amount counted by staff and the amount of income transactions recorded in POS system 
    ''' </summary>
    Friend Function GetSessionPrintDiffAmountType() As SessionReportGlobal.PrintDiffAmountType
        ' Program property 5, 1 from the POS property list selects how the report prints the
        ' counted-versus-recorded difference.
        Select Case pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(clsUtilDataForBackOffice.POSProgramPropertyList, 5, 1)
            Case 0
                Return SessionReportGlobal.PrintDiffAmountType.NoPrintDiffAmount
            Case 1
                Return SessionReportGlobal.PrintDiffAmountType.PrintDiffAmount
            Case 2
                Return SessionReportGlobal.PrintDiffAmountType.PrintDiffAmountAndAlwaysPrintShortOver
            ' Any unrecognised setting value falls back to printing the difference, the same as 1.
            Case Else
                Return SessionReportGlobal.PrintDiffAmountType.PrintDiffAmount
        End Select
    End Function

#End Region
    End Module
