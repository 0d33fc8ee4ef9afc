''' <summary>
''' Defines two plain total records: SessionSummary per sale mode, with amount, price and discount,
''' and SessionProductGroupSummary per product group. The group record's shared helpers build an
''' entry and fold a new amount and price into a list, so a list built only through them holds one
''' entry per group ID.
''' </summary>
Friend Class SessionSummary
    Public SaleMode As Integer
    Public SummaryAmount As Decimal
    Public SummaryPrice As Decimal
    Public SummaryDiscount As Decimal
End Class

Friend Class SessionProductGroupSummary
    Public ProductGroupID As Integer
    Public ProductGroupName As String
    Public SummaryAmount As Decimal
    Public SummaryPrice As Decimal

    Public Shared Function NewProductGroupSummary(ByVal groupID As Integer, ByVal groupName As String, ByVal summAmount As Decimal, ByVal summPrice As Decimal) As SessionProductGroupSummary
        Dim newSummary As New SessionProductGroupSummary
        newSummary.ProductGroupID = groupID
        newSummary.ProductGroupName = groupName
        newSummary.SummaryAmount = summAmount
        newSummary.SummaryPrice = summPrice
        Return newSummary
    End Function

    ''' <summary>
    ''' Adds the figures to the entry whose ProductGroupID matches and keeps that entry's stored
    ''' name, or appends a new entry when none matches. For example, adding 3 and 30 to a group
    ''' holding 2 and 20 gives 5 and 50.
    ''' </summary>
    Public Shared Sub UpdateProductGroupSummaryInList(ByRef groupSummaryList As List(Of SessionProductGroupSummary), _
                                                       ByVal groupID As Integer, ByVal groupName As String, ByVal summAmount As Decimal, ByVal summPrice As Decimal)
        Dim foundGroup As Boolean = False
        For Each groupSumm As SessionProductGroupSummary In groupSummaryList
            If groupSumm.ProductGroupID = groupID Then
                With groupSumm
                    .SummaryAmount += summAmount
                    .SummaryPrice += summPrice
                End With
                foundGroup = True
                ' The loop stops at the first match, so only that entry is updated.
                Exit For
            End If
        Next
        If foundGroup = False Then
            groupSummaryList.Add(NewProductGroupSummary(groupID, groupName, summAmount, summPrice))
        End If
    End Sub

End Class
