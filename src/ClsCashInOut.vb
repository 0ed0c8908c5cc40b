' Maintains two tables of cash in/out codes: departments in cashoutproductdept and the items under
' them in cashoutproducts. Each method builds SQL text by concatenation and runs it on the
' caller's connection through objDB, using List for reads and sqlExecute for writes. Reads skip
' rows with Deleted=1, and deletes set that flag rather than removing rows. Inserts compute the
' next id as max+1 in a separate query before inserting. Write methods turn any exception into a
' False result.
Imports System.Data
Imports MySql.Data.MySqlClient

Public Class ClsCashInOut

    ''' <summary>
    ''' A ProductDeptID of -1 or below and a CashType of 0 each drop their filter, so passing -1 and
    ''' 0 returns every non-deleted department. CashTypeName labels CashMovement -1 and 1, and any
    ''' other value yields NULL.
    ''' </summary>
    Public Shared Function ListCashDept(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ProductDeptID As Integer, ByVal CashType As Integer) As DataTable


        Dim strSQL As String = ""
        strSQL = "Select ProductDeptID,ProductDeptCode,ProductDeptName,CashMovement,ProductDeptOrdering,Case CashMovement When -1 then 'เงินออก' When 1 then 'เงินเข้า' End as CashTypeName From cashoutproductdept Where Deleted=0"

        If ProductDeptID > -1 Then
            strSQL = strSQL & " And ProductDeptID=" & ProductDeptID
        End If

        If CashType <> 0 Then
            strSQL = strSQL & " And CashMovement=" & CashType
        End If


        strSQL = strSQL & " order by ProductDeptOrdering"


        Return objDB.List(strSQL, objCnn)


    End Function
    ''' <summary>
    ''' Returns True whenever sqlExecute does not throw. Any exception from the max query or the
    ''' insert becomes False, and its details are discarded.
    ''' </summary>
    Public Shared Function InsertCashDept(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                ByVal cashType As Integer, ByVal cashMovement As Integer, ByVal CashDeptcode As String, ByVal cashDeptName As String, ByVal cashDeptOrder As Integer) As Boolean

        Try

            Dim dtId As DataTable
            Dim maxID As Integer

            ' The max has no Deleted filter, so ids of soft-deleted departments are never reused.
            dtId = objDB.List("select max(productdeptid)as maxid from cashoutproductdept", objCnn)

            ' MAX over an empty table returns one row holding NULL, so numbering starts at 1.
            ' Otherwise a max of 7 gives 8.
            If IsDBNull(dtId.Rows(0)("maxid")) Then
                maxID = 1
            Else
                maxID = dtId.Rows(0)("maxid") + 1
            End If

            Dim strSQL As String

            ' Backslashes and single quotes are doubled so they stay literal inside MySQL quoted
            ' strings, e.g. O'Neil becomes O''Neil.
            strSQL = "insert into cashoutproductdept(productdeptid,productdeptcode,productdeptname,cashmovement,productdeptordering)values(" & maxID & ",'" & CashDeptcode.Replace("\", "\\").Replace("'", "''") & "','" & cashDeptName.Replace("\", "\\").Replace("'", "''") & "'," & cashMovement & "," & cashDeptOrder & ")"
            objDB.sqlExecute(strSQL, objCnn)
            Return True

        Catch e As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Only the department row is flagged, and its items in cashoutproducts keep their Deleted
    ''' value.
    ''' </summary>
    Public Shared Function DeleteCash(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal DeptID As Integer) As Boolean

        Try
            Dim strSQL As String
            strSQL = "update cashoutproductdept set deleted=1 where productdeptid=" & DeptID

            objDB.sqlExecute(strSQL, objCnn)
            Return True

        Catch e As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Overwrites code, name, ordering and movement for DeptID. The matched row count is not
    ''' checked, so an unknown DeptID still returns True.
    ''' </summary>
    Public Shared Function UpdateCash(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal DeptID As Integer, ByVal cashMovement As Integer, ByVal CashDeptcode As String, ByVal cashDeptName As String, ByVal cashDeptOrder As Integer) As Boolean

        Try

            Dim strSQL As String
            strSQL = "update cashoutproductdept set productdeptcode='" & CashDeptcode.Replace("\", "\\").Replace("'", "''") & "',productdeptname='" & cashDeptName.Replace("\", "\\").Replace("'", "''") & "',productdeptordering=" & cashDeptOrder & ",cashmovement=" & cashMovement & " where productdeptid=" & DeptID
            objDB.sqlExecute(strSQL, objCnn)
            Return True

        Catch e As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Uses the same max+1 numbering as InsertCashDept over cashoutProducts. On failure resultText
    ''' receives the full exception text, and on success it is left untouched.
    ''' </summary>
    Public Shared Function InsertCashSubDept(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal ProductDeptID As Integer, ByVal ProductCode As String, ByVal ProductName As String, ByVal CashType As Integer, ByVal Ordering As Integer, ByVal ProductDesp As String, ByRef resultText As String) As Boolean


        Dim dtid As DataTable
        Dim maxid As Integer
        Dim strSQL As String = ""

        Try

            dtid = objDB.List("Select max(ProductID)as maxid From cashoutProducts", objCnn)

            If IsDBNull(dtid.Rows(0)("maxid")) Then
                maxid = 1
            Else
                maxid = dtid.Rows(0)("maxid") + 1
            End If

            ' FormatDateTime output is placed unquoted, so it must form a complete SQL value.
            ' InsertDate and UpdateDate come from two separate Date.Now reads.
            strSQL = "Insert Into cashoutproducts(ProductID,ProductDeptID,ProductCode,ProductName,CashoutType,InsertDate,UpdateDate,ProductOrdering,ProductDesp)Values(" & maxid & "," & ProductDeptID & ",'" & ProductCode.Replace("\", "\\").Replace("'", "''") & "','" & ProductName.Replace("\", "\\").Replace("'", "''") & "'," & CashType & "," & DbUtilsModule.DbUtils.FormatDateTime(Date.Now) & "," & DbUtilsModule.DbUtils.FormatDateTime(Date.Now) & "," & Ordering & ",'" & ProductDesp.Replace("\", "\\").Replace("'", "''") & "')"

            objDB.sqlExecute(strSQL, objCnn)

            Return True

        Catch e As Exception

            resultText = e.ToString

            Return False

        End Try


    End Function

    ''' <summary>
    ''' The department filter always applies. A ProductID above -1 narrows the result to that single
    ''' item.
    ''' </summary>
    Public Shared Function ListCashSubDept(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal ProductDeptID As Integer, ByVal ProductID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "Select ProductID,ProductDeptID,ProductCode,ProductName,CashoutType,InsertDate,UpdateDate,ProductOrdering,ProductDesp From cashoutProducts Where deleted=0 And ProductDeptID=" & ProductDeptID

        If ProductID > -1 Then
            strSQL = strSQL & " And ProductID=" & ProductID
        End If

        strSQL = strSQL & " Order by ProductOrdering"

        Return objDB.List(strSQL, objCnn)

    End Function

    Public Shared Function UpdateCashSubDept(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal ProductDeptID As Integer, ByVal ProductID As Integer, ByVal ProductCode As String, ByVal ProductName As String, ByVal Ordering As Integer, ByVal ProductDesp As String) As Boolean

        Try

            Dim strSQL As String


            ' Only ProductID selects the row. UpdateDate is refreshed, while InsertDate and
            ' CashoutType keep their stored values.
            strSQL = "Update cashoutproducts set ProductCode='" & ProductCode.Replace("\", "\\").Replace("'", "''") & "',ProductName='" & ProductName.Replace("\", "\\").Replace("'", "''") & "',ProductOrdering=" & Ordering & ",ProductDesp='" & ProductDesp.Replace("\", "\\").Replace("'", "''") & "',UpdateDate=" & DbUtilsModule.DbUtils.FormatDateTime(Date.Now) & " Where ProductID=" & ProductID
            objDB.sqlExecute(strSQL, objCnn)

            Return True

        Catch e As Exception

            Return False

        End Try


    End Function

    ''' <summary>
    ''' Sets Deleted=1 so ListCashSubDept no longer returns the item. The row itself stays in the
    ''' table.
    ''' </summary>
    Public Shared Function DeletedCashSubDept(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal ProductID As Integer) As Boolean

        Try

            Dim strSQL As String

            strSQL = "Update cashoutproducts Set Deleted=1 Where ProductID=" & ProductID

            objDB.sqlExecute(strSQL, objCnn)

            Return True

        Catch e As Exception

            Return False

        End Try

    End Function

End Class
