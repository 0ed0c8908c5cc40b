' Does a point-of-sale program's part: opens the connection, creates the CDBUtil and calls each
' job of ClsCashInOut once. Run scripts/start-db first; CASHINOUT_DB overrides the connection.
Module Program

    Sub Main()
        ' The CASHINOUT_DB environment variable wins when it is set. Otherwise the local default
        ' on port 3307 is used, because the two-argument If returns its first value unless that
        ' value is Nothing.
        Dim cs As String = If(Environment.GetEnvironmentVariable("CASHINOUT_DB"), "Server=127.0.0.1;Port=3307;Database=cashinout;Uid=cashinout;Pwd=cashinout;CharSet=utf8mb4")
        Using cnn As New MySqlConnection(cs)
            cnn.Open()
            Dim db As New POSMySQL.POSControl.CDBUtil
            ' This predicts the ID that the first InsertCashDept below will receive, since new IDs
            ' are one above the highest existing one. The ifnull turns an empty table into 0. So
            ' on empty tables the max is 0 and inID is 1.
            Dim dt As DataTable = db.List("select ifnull(max(productdeptid),0) as id from cashoutproductdept", cnn)
            Dim inID As Integer = dt.Rows(0)("id") + 1
            Dim result As String = ""
            Console.WriteLine("InsertCashDept (in): " & ClsCashInOut.InsertCashDept(db, cnn, 1, 1, "IN", "Float", 1))
            Console.WriteLine("InsertCashDept (out): " & ClsCashInOut.InsertCashDept(db, cnn, -1, -1, "OUT", "Petty cash", 2))
            ' An ID of -1 together with a movement of 0 lists every undeleted category.
            Show("ListCashDept", ClsCashInOut.ListCashDept(db, cnn, -1, 0))
            Console.WriteLine("UpdateCash: " & ClsCashInOut.UpdateCash(db, cnn, inID, 1, "IN", "Opening float", 1))
            ' This is taken after the categories exist, so itemID is the ID the first sub-item
            ' (Coins) will get, and itemID + 1 is the ID of Notes.
            dt = db.List("select ifnull(max(productid),0) as id from cashoutproducts", cnn)
            Dim itemID As Integer = dt.Rows(0)("id") + 1
            ' The result string is only written when the insert fails.
            Console.WriteLine("InsertCashSubDept: " & ClsCashInOut.InsertCashSubDept(db, cnn, inID, "C1", "Coins", 1, 1, "coins for change", result))
            Console.WriteLine("InsertCashSubDept: " & ClsCashInOut.InsertCashSubDept(db, cnn, inID, "N1", "Notes", 1, 2, "notes for change", result))
            Show("ListCashSubDept", ClsCashInOut.ListCashSubDept(db, cnn, inID, -1))
            Console.WriteLine("UpdateCashSubDept: " & ClsCashInOut.UpdateCashSubDept(db, cnn, inID, itemID, "C1", "Coins and rolls", 1, "coins for change"))
            ' This soft-deletes Notes, so the second listing shows Coins only.
            Console.WriteLine("DeletedCashSubDept: " & ClsCashInOut.DeletedCashSubDept(db, cnn, itemID + 1))
            Show("ListCashSubDept", ClsCashInOut.ListCashSubDept(db, cnn, inID, -1))
            ' This hides the OUT category (inID + 1), leaving only the float in the final listing.
            Console.WriteLine("DeleteCash: " & ClsCashInOut.DeleteCash(db, cnn, inID + 1))
            Show("ListCashDept", ClsCashInOut.ListCashDept(db, cnn, -1, 0))
        End Using
    End Sub

    ''' <summary>
    ''' Each row's values are joined with " | ". A DBNull prints as an empty string.
    ''' </summary>
    Private Sub Show(title As String, dt As DataTable)
        Console.WriteLine(title & ": " & dt.Rows.Count & " rows")
        For Each row As DataRow In dt.Rows
            Console.WriteLine("  " & String.Join(" | ", row.ItemArray))
        Next
    End Sub

End Module
