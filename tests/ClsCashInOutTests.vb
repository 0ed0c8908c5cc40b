' The jobs of ClsCashInOut against the MariaDB of scripts/start-db, each test from empty tables.
Public Class ClsCashInOutTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test opens its own connection here and
    ''' closes it in Dispose.
    ''' </summary>
    Private ReadOnly cnn As New MySqlConnection(If(Environment.GetEnvironmentVariable("CASHINOUT_DB"), "Server=127.0.0.1;Port=3307;Database=cashinout;Uid=cashinout;Pwd=cashinout;CharSet=utf8mb4"))
    Private ReadOnly db As New POSMySQL.POSControl.CDBUtil
    ''' <summary>
    ''' This starts with a known value, so a test can see whether InsertCashSubDept wrote to it.
    ''' </summary>
    Private result As String = "untouched"

    Public Sub New()
        cnn.Open()
        ' Both tables are emptied before every test, so the first category and the first item in
        ' each test get ID 1.
        Scalar("truncate table cashoutproductdept; truncate table cashoutproducts")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cnn.Dispose()
    End Sub

    Private Function Scalar(sql As String, Optional value As Object = Nothing) As Object
        Using cmd As New MySqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@v", value)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Row order is kept, so comparing against an array checks both the IDs and the sort order.
    ''' </summary>
    Private Function Ids(dt As DataTable, column As String) As Integer()
        Return dt.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(column))).ToArray()
    End Function

    ''' <summary>
    ''' The accepted window runs from one second before the call to one second after now. This
    ''' tolerates a stored time that differs by up to a second.
    ''' </summary>
    Private Sub AssertNow(value As Object, since As Date)
        Assert.InRange(CDate(value), since.AddSeconds(-1), Date.Now.AddSeconds(1))
    End Sub

    ''' <summary>
    ''' The orderings 2, 1, 3 sort the rows as IDs 2, 1, 3. Movement -1 and movement 1 each get a
    ''' label, and movement 0 gets none, so the label is DBNull.
    ''' </summary>
    <Fact>
    Public Sub ListCashDept_ListsUndeletedCategoriesByOrderingWithTheirLabels()
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN", "Float", 2)
        ClsCashInOut.InsertCashDept(db, cnn, -1, -1, "OUT", "Petty cash", 1)
        ClsCashInOut.InsertCashDept(db, cnn, 0, 0, "ZERO", "Other", 3)
        Dim dt As DataTable = ClsCashInOut.ListCashDept(db, cnn, -1, 0)
        Assert.Equal({2, 1, 3}, Ids(dt, "ProductDeptID"))
        Assert.Equal("เงินออก", CStr(dt.Rows(0)("CashTypeName")))
        Assert.Equal("เงินเข้า", CStr(dt.Rows(1)("CashTypeName")))
        Assert.True(IsDBNull(dt.Rows(2)("CashTypeName")))
    End Sub

    ''' <summary>
    ''' An ID of -1 means any ID, and a movement of 0 means any movement. The two filters combine,
    ''' so asking for ID 2 with movement 1 finds nothing, because category 2 moves -1.
    ''' </summary>
    <Fact>
    Public Sub ListCashDept_FiltersByIdAndByMovement()
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN", "Float", 1)
        ClsCashInOut.InsertCashDept(db, cnn, -1, -1, "OUT", "Petty cash", 2)
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN2", "Tips", 3)
        Assert.Equal({2}, Ids(ClsCashInOut.ListCashDept(db, cnn, 2, 0), "ProductDeptID"))
        Assert.Equal({1, 3}, Ids(ClsCashInOut.ListCashDept(db, cnn, -1, 1), "ProductDeptID"))
        Assert.Equal({2}, Ids(ClsCashInOut.ListCashDept(db, cnn, -1, -1), "ProductDeptID"))
        Assert.Empty(Ids(ClsCashInOut.ListCashDept(db, cnn, 2, 1), "ProductDeptID"))
    End Sub

    <Fact>
    Public Sub InsertCashDept_StoresTheCategory()
        Assert.True(ClsCashInOut.InsertCashDept(db, cnn, -1, -1, "OUT", "เบิกเงิน", 4))
        Dim row As DataRow = ClsCashInOut.ListCashDept(db, cnn, 1, 0).Rows(0)
        Assert.Equal("OUT", CStr(row("ProductDeptCode")))
        Assert.Equal("เบิกเงิน", CStr(row("ProductDeptName")))
        Assert.Equal(-1, CInt(row("CashMovement")))
        Assert.Equal(4, CInt(row("ProductDeptOrdering")))
    End Sub

    ''' <summary>
    ''' A = 1 and B = 2. Deleting 2 only hides it, so C gets max(2) + 1 = 3, not 2. The sub-items
    ''' follow the same rule.
    ''' </summary>
    <Fact>
    Public Sub NewIdsAreOneAboveTheHighestCountingDeletedRows()
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "A", "A", 1)
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "B", "B", 2)
        ClsCashInOut.DeleteCash(db, cnn, 2)
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "C", "C", 3)
        Assert.Equal({1, 3}, Ids(ClsCashInOut.ListCashDept(db, cnn, -1, 0), "ProductDeptID"))
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "a", "a", 1, 1, "", result)
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "b", "b", 1, 2, "", result)
        ClsCashInOut.DeletedCashSubDept(db, cnn, 2)
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "c", "c", 1, 3, "", result)
        Assert.Equal({1, 3}, Ids(ClsCashInOut.ListCashSubDept(db, cnn, 1, -1), "ProductID"))
    End Sub

    ''' <summary>
    ''' The value holds a quote, doubled quotes and backslashes. The round trip through both the
    ''' insert path and the update path shows each one is stored unchanged.
    ''' </summary>
    <Fact>
    Public Sub QuotesAndBackslashesAreStoredAsTyped()
        Const typed As String = "it's C:\till\ ''"
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, typed, typed, 1)
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "B", "B", 2)
        ClsCashInOut.UpdateCash(db, cnn, 2, 1, typed, typed, 2)
        For Each row As DataRow In ClsCashInOut.ListCashDept(db, cnn, -1, 0).Rows
            Assert.Equal(typed, CStr(row("ProductDeptCode")))
            Assert.Equal(typed, CStr(row("ProductDeptName")))
        Next
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, typed, typed, 1, 1, typed, result)
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "b", "b", 1, 2, "b", result)
        ClsCashInOut.UpdateCashSubDept(db, cnn, 1, 2, typed, typed, 2, typed)
        For Each row As DataRow In ClsCashInOut.ListCashSubDept(db, cnn, 1, -1).Rows
            Assert.Equal(typed, CStr(row("ProductCode")))
            Assert.Equal(typed, CStr(row("ProductName")))
            Assert.Equal(typed, CStr(row("ProductDesp")))
        Next
    End Sub

    <Fact>
    Public Sub UpdateCash_ChangesCodeNameOrderingAndMovement()
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN", "Float", 1)
        Assert.True(ClsCashInOut.UpdateCash(db, cnn, 1, -1, "OUT", "Payout", 7))
        Dim row As DataRow = ClsCashInOut.ListCashDept(db, cnn, 1, 0).Rows(0)
        Assert.Equal("OUT", CStr(row("ProductDeptCode")))
        Assert.Equal("Payout", CStr(row("ProductDeptName")))
        Assert.Equal(7, CInt(row("ProductDeptOrdering")))
        Assert.Equal("เงินออก", CStr(row("CashTypeName")))
    End Sub

    ''' <summary>
    ''' Deleted is set to 1 while the row stays in the table. Rewriting the row with UpdateCash
    ''' leaves Deleted as it was.
    ''' </summary>
    <Fact>
    Public Sub DeleteCash_KeepsTheRowButHidesIt_AndUpdateCashDoesNotBringItBack()
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN", "Float", 1)
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN2", "Tips", 2)
        Assert.True(ClsCashInOut.DeleteCash(db, cnn, 1))
        Assert.Equal(1, CInt(Scalar("select Deleted from cashoutproductdept where ProductDeptID=@v", 1)))
        Assert.Equal({2}, Ids(ClsCashInOut.ListCashDept(db, cnn, -1, 0), "ProductDeptID"))
        Assert.True(ClsCashInOut.UpdateCash(db, cnn, 1, 1, "IN", "Float", 1))
        Assert.Equal({2}, Ids(ClsCashInOut.ListCashDept(db, cnn, -1, 0), "ProductDeptID"))
    End Sub

    <Fact>
    Public Sub InsertCashSubDept_StoresTheItemWithBothDatesNow_AndLeavesResultText()
        Dim since As Date = Date.Now
        Assert.True(ClsCashInOut.InsertCashSubDept(db, cnn, 5, "C1", "เหรียญ", -1, 3, "coins", result))
        Assert.Equal("untouched", result)
        Dim row As DataRow = ClsCashInOut.ListCashSubDept(db, cnn, 5, -1).Rows(0)
        Assert.Equal("เหรียญ", CStr(row("ProductName")))
        Assert.Equal(-1, CInt(row("CashoutType")))
        Assert.Equal("coins", CStr(row("ProductDesp")))
        AssertNow(row("InsertDate"), since)
        AssertNow(row("UpdateDate"), since)
    End Sub

    ''' <summary>
    ''' A second argument of -1 lists every item in the category. Any other value selects that one
    ''' item ID. Items 3 and 1 come back ordered by ProductOrdering 1 then 2, and item 2 belongs to
    ''' category 2, so it is never listed.
    ''' </summary>
    <Fact>
    Public Sub ListCashSubDept_ListsOneCategorysItemsByOrdering()
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "a", "a", 1, 2, "", result)
        ClsCashInOut.InsertCashSubDept(db, cnn, 2, "b", "b", 1, 1, "", result)
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "c", "c", 1, 1, "", result)
        Assert.Equal({3, 1}, Ids(ClsCashInOut.ListCashSubDept(db, cnn, 1, -1), "ProductID"))
        Assert.Equal({1}, Ids(ClsCashInOut.ListCashSubDept(db, cnn, 1, 1), "ProductID"))
        Assert.Empty(Ids(ClsCashInOut.ListCashSubDept(db, cnn, 1, 2), "ProductID"))
    End Sub

    <Fact>
    Public Sub UpdateCashSubDept_ChangesTheItemAndUpdateDate_KeepsInsertDate()
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "a", "a", 1, 1, "", result)
        ' Both dates are set to a fixed past value. This makes a kept InsertDate distinguishable
        ' from one reset to now.
        Scalar("update cashoutproducts set InsertDate=@v, UpdateDate=@v", New Date(2020, 1, 2, 3, 4, 5))
        Dim since As Date = Date.Now
        Assert.True(ClsCashInOut.UpdateCashSubDept(db, cnn, 1, 1, "b", "Bee", 9, "desc"))
        Dim row As DataRow = ClsCashInOut.ListCashSubDept(db, cnn, 1, 1).Rows(0)
        Assert.Equal("Bee", CStr(row("ProductName")))
        Assert.Equal(9, CInt(row("ProductOrdering")))
        Assert.Equal("desc", CStr(row("ProductDesp")))
        Assert.Equal(New Date(2020, 1, 2, 3, 4, 5), CDate(row("InsertDate")))
        AssertNow(row("UpdateDate"), since)
    End Sub

    <Fact>
    Public Sub DeletedCashSubDept_HidesTheItem()
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "a", "a", 1, 1, "", result)
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "b", "b", 1, 2, "", result)
        Assert.True(ClsCashInOut.DeletedCashSubDept(db, cnn, 1))
        Assert.Equal({2}, Ids(ClsCashInOut.ListCashSubDept(db, cnn, 1, -1), "ProductID"))
    End Sub

    ''' <summary>
    ''' The 300-character name is too long for the column. A failed write returns False instead of
    ''' throwing. Only InsertCashSubDept puts the database's message into result.
    ''' </summary>
    <Fact>
    Public Sub AFailedWriteReturnsFalse_AndInsertCashSubDeptTellsWhy()
        Dim tooLong As New String("x"c, 300)
        Assert.False(ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN", tooLong, 1))
        Assert.Empty(Ids(ClsCashInOut.ListCashDept(db, cnn, -1, 0), "ProductDeptID"))
        Assert.False(ClsCashInOut.InsertCashSubDept(db, cnn, 1, "a", tooLong, 1, 1, "", result))
        Assert.Contains("Data too long", result)
        ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN", "Float", 1)
        ClsCashInOut.InsertCashSubDept(db, cnn, 1, "a", "a", 1, 1, "", result)
        Assert.False(ClsCashInOut.UpdateCash(db, cnn, 1, 1, "IN", tooLong, 1))
        Assert.False(ClsCashInOut.UpdateCashSubDept(db, cnn, 1, 1, "a", tooLong, 1, ""))
        ' With the connection closed, both delete methods fail and return False.
        cnn.Close()
        Assert.False(ClsCashInOut.DeleteCash(db, cnn, 1))
        Assert.False(ClsCashInOut.DeletedCashSubDept(db, cnn, 1))
    End Sub

End Class
