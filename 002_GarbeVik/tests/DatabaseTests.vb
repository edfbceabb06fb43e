Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports GarbeVik
Imports Xunit

''' <summary>
''' clsMyAppParent's database helpers against the SQL Server stand-in (stubs/TdsServer) that
''' tests/run.sh starts with 002_GarbeVik/src/sql/schema.sql; GARBEVIK_SQL_SERVER holds its "host,port".
''' </summary>
Public Class DatabaseTests
    ''' <summary>
    ''' The same server feeds both the main connection and the K3 connection, so both paths reach
    ''' one database.
    ''' </summary>
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("GARBEVIK_SQL_SERVER")
    ' Rows of this run carry this mark, so runs against the same database do not meet.
    Private Shared ReadOnly Mark As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Builds a fresh app with a live connection. The adapter, command and builder are set here
    ''' because later steps use these glb objects; UpdateDataset hooks RowUpdated on this very
    ''' adapter. The Assert stops the test at once if the connection cannot be opened.
    ''' </summary>
    Private Function Connected() As clsMyAppParent
        Dim app As New clsMyAppParent With {.glbDatabaseServer = Server, .glbDatabaseName = "GarbeVik",
            .glbDatabaseUser = "sa", .glbDatabasePassword = "GarbeVik",
            .glbDataAdapter = New SqlDataAdapter, .glbCommand = New SqlCommand, .glbBuilder = New SqlCommandBuilder}
        Assert.True(app.SQLOpenConn())
        Return app
    End Function

    ''' <summary>
    ''' Round trip on one new row. It inserts Unicode text, gets the row's key back through
    ''' SQLGetLastID, updates by that key, then reads the row through each read helper, and ends
    ''' with the failure and no-connection cases.
    ''' </summary>
    <Fact>
    Public Sub ConnectAndQuery()
        Dim app = Connected()
        Assert.Equal("Server=" & Server & ";Database=GarbeVik;User ID=sa;Password=GarbeVik;Trusted_Connection=False;", app.SQLConnString())
        ' The N'' literal keeps the Vietnamese characters intact. The 1 is the count of rows the
        ' statement affected.
        Assert.Equal(1, app.SQLExecuteSQL("INSERT INTO SYSPARA (Code, VELNONEXString) VALUES (N'Q" & Mark & "', N'Hà Nội')"))
        ' The key of the row just inserted becomes the filter for every later read in this test.
        Dim id As Long = app.SQLGetLastID("SYSPARA")
        Assert.Equal(1, app.SQLExecuteSQL("UPDATE SYSPARA SET VELNONEXNumber = 2.5 WHERE SYSPARAID = " & id))
        Dim where As String = " FROM SYSPARA WHERE SYSPARAID = " & id
        Assert.Equal("Hà Nội", app.SQLOpenDataSet("SELECT *" & where, "P").Tables("P").Rows(0)("VELNONEXString"))
        Dim dt = app.SQLOpenDataTable("SELECT *" & where, "P")
        Assert.Equal("P", dt.TableName)
        Assert.Equal(2.5, dt.Rows(0)("VELNONEXNumber"))
        Assert.Equal("Q" & Mark, app.SQLOpenFirstDataRow("SELECT Code" & where, "P")("Code"))
        ' A query that matches nothing yields Nothing here rather than an empty row or an error.
        Assert.Null(app.SQLOpenFirstDataRow("SELECT Code FROM SYSPARA WHERE 1 = 0", "P"))
        Assert.Equal(id, CLng(app.SQLExecuteScalar("SELECT SYSPARAID FROM SYSPARA WHERE Code = 'Q" & Mark & "'")))

        ' Failing returns the call's result and leaves in shown the text the assertions then
        ' check. For a failed SQLExecuteSQL that text must name the method and carry the SQL, and
        ' the result is -1.
        Dim shown As String = Nothing
        Assert.Equal(-1, Failing(Function() app.SQLExecuteSQL("UPDATE NoTable SET x = 1"), shown))
        Assert.Contains("SQLExecuteSQL", shown)
        Assert.Contains("UPDATE NoTable SET x = 1", shown)
        ' Both table-returning helpers give Nothing on failure rather than an empty object.
        Assert.Null(Failing(Function() app.SQLOpenDataSet("SELECT * FROM NoTable", "P"), shown))
        Assert.Null(Failing(Function() app.SQLOpenDataTable("SELECT * FROM NoTable", "P"), shown))
        Assert.Contains("SQLOpenDataTable", shown)
        ' the placeholder object, as the comment in SQLExecuteScalar says
        Assert.Equal(GetType(Object), Failing(Function() app.SQLExecuteScalar("SELECT x FROM NoTable"), shown).GetType())

        ' This app never opened a connection. Each helper must still return a neutral value (0,
        ' Nothing or 0L) instead of throwing.
        Dim idle As New clsMyAppParent
        Assert.Equal(0, idle.SQLExecuteSQL("UPDATE SYSPARA SET Code = Code"))
        Assert.Null(idle.SQLOpenDataSet("SELECT * FROM SYSPARA", "P"))
        Assert.Null(idle.SQLOpenDataTable("SELECT * FROM SYSPARA", "P"))
        Assert.Null(idle.SQLExecuteScalar("SELECT 1"))
        Assert.Equal(0L, idle.SQLGetLastID("SYSPARA"))
    End Sub

    ''' <summary>
    ''' The filter Code matches no row yet, so the fill yields an empty table with the schema and
    ''' Rows.Add becomes an insert. The second pass edits the loaded row, so it becomes an update.
    ''' Each call writes one row.
    ''' </summary>
    <Fact>
    Public Sub UpdateDataset_InsertUpdateAndNewIdentity()
        Dim app = Connected()
        Dim sql As String = "SELECT * FROM SYSPARA WHERE Code = 'U" & Mark & "'"
        Dim ds = app.SQLOpenDataSet(sql, "SYSPARA")
        ds.Tables(0).Rows.Add()
        ds.Tables(0).Rows(0)("Code") = "U" & Mark
        ds.Tables(0).Rows(0)("VELNONEXString") = "một"
        ' The SELECT that filled ds is handed back with the table name; the returned 1 is the
        ' number of rows written.
        Assert.Equal(1, app.SQLUpdateDataset(sql, "SYSPARA", ds))
        ds = app.SQLOpenDataSet(sql, "SYSPARA")
        Assert.Equal("một", ds.Tables(0).Rows(0)("VELNONEXString"))
        ds.Tables(0).Rows(0)("VELNONEXString") = "hai"
        Assert.Equal(1, app.SQLUpdateDataset(sql, "SYSPARA", ds))
        Assert.Equal("hai", app.SQLExecuteScalar("SELECT VELNONEXString FROM SYSPARA WHERE Code = 'U" & Mark & "'"))

        sql = "SELECT * FROM SYSPARA WHERE Code = 'I" & Mark & "'"
        ds = app.SQLOpenDataSet(sql, "SYSPARA")
        Dim row = ds.Tables(0).Rows.Add()
        row("Code") = "I" & Mark
        ' another session inserts a row between this insert and its identity lookup
        Dim other = Connected()
        Dim insertElsewhere As SqlRowUpdatedEventHandler = Sub() other.SQLExecuteSQL("INSERT INTO SYSPARA (Code) VALUES ('O" & Mark & "')")
        AddHandler CType(app.glbDataAdapter, SqlDataAdapter).RowUpdated, insertElsewhere
        Assert.Equal(1, app.SQLUpdateDatasetGetID(sql, "SYSPARA", ds))
        ' Unhooked so that later updates through the same adapter insert nothing extra.
        RemoveHandler CType(app.glbDataAdapter, SqlDataAdapter).RowUpdated, insertElsewhere
        Assert.Equal(CInt(app.SQLExecuteScalar("SELECT SYSPARAID FROM SYSPARA WHERE Code = 'I" & Mark & "'")), row("SYSPARAID"))
        ' Once the key is written back the row is accepted, so a further update would not insert
        ' it a second time.
        Assert.Equal(DataRowState.Unchanged, row.RowState)
        ' an updated row keeps its key
        sql = "SELECT * FROM SYSPARA WHERE Code = 'U" & Mark & "'"
        ds = app.SQLOpenDataSet(sql, "SYSPARA")
        ' Captured before the update so the update path can be shown to leave the existing key
        ' untouched.
        Dim id As Object = ds.Tables(0).Rows(0)("SYSPARAID")
        ds.Tables(0).Rows(0)("VELNONEXString") = "ba"
        Assert.Equal(1, app.SQLUpdateDatasetGetID(sql, "SYSPARA", ds))
        Assert.Equal(id, ds.Tables(0).Rows(0)("SYSPARAID"))
    End Sub

    ''' <summary>
    ''' All four TypeExecuteSQL modes run inside one transaction on the app's own connection. The
    ''' closing rollback proves the insert lived only inside it, and the bad query checks each
    ''' mode's failure value and the log.
    ''' </summary>
    <Fact>
    Public Sub ExecuteWithTransaction_FourModesAndErrors()
        Dim app = Connected()
        Dim conn = CType(app.glbConn, SqlConnection)
        Dim tx = conn.BeginTransaction()
        ' Each call gets a new command bound to tx and a new adapter, so no state carries over
        ' between modes.
        Dim Run = Function(sql As String, mode As clsMyAppParent.TypeExecuteSQL) _
            app.SQLExecuteWithTransaction(sql, mode, New SqlCommand With {.Transaction = tx}, New SqlDataAdapter, conn)
        Dim count As String = "SELECT COUNT(*) FROM SYSPARA WHERE Code = 'T" & Mark & "'"
        Assert.Equal(1, Run("INSERT INTO SYSPARA (Code) VALUES ('T" & Mark & "')", clsMyAppParent.TypeExecuteSQL.ExecuteNonQuery))
        Assert.Equal(1, CInt(Run(count, clsMyAppParent.TypeExecuteSQL.ExecuteScalar)))
        ' Both table modes return a single cell holding COUNT(*), here 1.
        Assert.Equal(1, CType(Run(count, clsMyAppParent.TypeExecuteSQL.ExecuteReturnDataset), DataSet).Tables(0).Rows(0)(0))
        Assert.Equal(1, CType(Run(count, clsMyAppParent.TypeExecuteSQL.ExecuteReturnDatatable), DataTable).Rows(0)(0))

        ' Mark in the table name lets the log search find this run's own error line.
        Dim bad As String = "SELECT * FROM NoTable" & Mark
        ' The two execute modes report failure as -1, while the dataset and datatable modes return
        ' Nothing.
        Assert.Equal(-1, Run(bad, clsMyAppParent.TypeExecuteSQL.ExecuteNonQuery))
        Assert.Equal(-1, Run(bad, clsMyAppParent.TypeExecuteSQL.ExecuteScalar))
        Assert.Null(Run(bad, clsMyAppParent.TypeExecuteSQL.ExecuteReturnDataset))
        Assert.Null(Run(bad, clsMyAppParent.TypeExecuteSQL.ExecuteReturnDatatable))
        ' A Nothing command in scalar mode returns Nothing instead of throwing.
        Assert.Null(app.SQLExecuteWithTransaction(count, clsMyAppParent.TypeExecuteSQL.ExecuteScalar, Nothing, New SqlDataAdapter, conn))
        ' After rollback, the count through the non-transactional helper is 0.
        tx.Rollback()
        Assert.Equal(0, CInt(app.SQLExecuteScalar(count)))
        ' Failed queries are appended to GARBEVIKLOG.txt in the current directory, with the SQL
        ' text and the fixed error heading.
        Dim log As String = File.ReadAllText(Path.Combine(Environment.CurrentDirectory, "GARBEVIKLOG.txt"))
        Assert.Contains(bad, log)
        Assert.Contains("Lỗi thực hiện truy vấn", log)
    End Sub

    ''' <summary>
    ''' The K3 connection uses its own glb…K3 settings and needs only an adapter.
    ''' </summary>
    <Fact>
    Public Sub K3Connection()
        Dim app As New clsMyAppParent With {.glbDatabaseServerK3 = Server, .glbDatabaseNameK3 = "GarbeVik",
            .glbDatabaseUserK3 = "sa", .glbDatabasePasswordK3 = "GarbeVik", .glbDataAdapterK3 = New SqlDataAdapter}
        Assert.True(app.SQLOpenConnK3())
        ' a query may come first
        Dim shown As String = Nothing
        ' A dataset read on K3 before any execute call succeeds, giving an empty table named K3,
        ' and no error text is shown.
        Assert.Equal(0, Failing(Function() app.SQLOpenDataSetK3("SELECT * FROM SYSPARA WHERE Code = 'K" & Mark & "'", "K3"), shown).Tables("K3").Rows.Count)
        Assert.Null(shown)
        Assert.Equal(1, app.SQLExecuteSQLK3("INSERT INTO SYSPARA (Code, VELNONEXNumber) VALUES ('K" & Mark & "', 3)"))
        Dim ds = app.SQLOpenDataSetK3("SELECT * FROM SYSPARA WHERE Code = 'K" & Mark & "'", "K3")
        ' The integer 3 inserted into VELNONEXNumber comes back as the Double 3.0.
        Assert.Equal(3.0, ds.Tables("K3").Rows(0)("VELNONEXNumber"))
    End Sub

    <Fact>
    Public Sub SysPara_SetThenGet()
        Dim app = Connected()
        ' The first value contains a single quote. After the second Set, Get sees only the second
        ' value.
        app.SetSYSPARA_String("S" & Mark, "Công ty 'A'")
        app.SetSYSPARA_String("S" & Mark, "Công ty B")
        Assert.Equal("Công ty B", app.GetSYSPARA_String("S" & Mark))
        ' A code with no row reads as an empty string, not Nothing.
        Assert.Equal("", app.GetSYSPARA_String("none" & Mark))
        ' Numbers are passed as strings and come back as Double, for example "12.5" as 12.5.
        app.SetSYSPARA_Number("N" & Mark, "12.5")
        Assert.Equal(12.5, app.GetSYSPARA_Number("N" & Mark))
        app.SetSYSPARA_Number("N" & Mark, "7")
        Assert.Equal(7.0, app.GetSYSPARA_Number("N" & Mark))
        ' the second Set of each code updated its row
        Assert.Equal(2, CInt(app.SQLExecuteScalar("SELECT COUNT(*) FROM SYSPARA WHERE Code IN ('S" & Mark & "', 'N" & Mark & "')")))

        ' A shared row (no MA_DV) serves every company until one sets its own value.
        app.Key_MADN = "A" & Mark
        ' Inserted with no MA_DV, so it is the shared row.
        app.SQLExecuteSQL("INSERT INTO SYSPARA (Code, VELNONEXString) VALUES ('D" & Mark & "', N'chung')")
        Assert.Equal("chung", app.GetSYSPARA_String_ByDN("D" & Mark))
        ' Setting by company takes over the shared row: its MA_DV becomes company A's key, so
        ' company B then reads "".
        app.SetSYSPARA_String_ByDN("D" & Mark, "riêng")
        Assert.Equal("riêng", app.GetSYSPARA_String_ByDN("D" & Mark))
        Assert.Equal("A" & Mark, app.SQLExecuteScalar("SELECT MA_DV FROM SYSPARA WHERE Code = 'D" & Mark & "'"))
        app.Key_MADN = "B" & Mark
        Assert.Equal("", app.GetSYSPARA_String_ByDN("D" & Mark))
        ' A code with no row at all is created for the current company.
        app.SetSYSPARA_String_ByDN("E" & Mark, "mới")
        Assert.Equal("mới", app.GetSYSPARA_String_ByDN("E" & Mark))
    End Sub

    <Fact>
    Public Sub Configs_Log_AndReIndex()
        Dim app = Connected()
        app.Key_MADN = "M" & Mark
        ' Column order is key, prefix, secret, maximum count and system code. The Load copies them
        ' into the glb fields, with the count as Long.
        app.SQLExecuteSQL("INSERT INTO DCONFIG_XACTHUC VALUES ('M" & Mark & "', 'ABC', N'bí mật', 25, 'SYS1')")
        app.LoadHoaDonXacThucConfig()
        Assert.Equal(("ABC", "bí mật", 25L, "SYS1"), (app.glbPRE_SYSTEMCODE, app.glbCHUOI_BAO_MAT, app.glbMaxInvoiceTransaction, app.EVTARO_SYSTEMCODE))

        ' The mail password is stored as Base64 of its ASCII bytes; the Load decodes it and
        ' returns the port as the string "587".
        app.SQLExecuteSQL("INSERT INTO SERVERMAIL VALUES ('M" & Mark & "', 'smtp.example.com', 'hd@example.com', '" & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("p@ss")) & "', 587)")
        app.LoadMailServerConfig()
        Assert.Equal(("smtp.example.com", "hd@example.com", "p@ss", "587"), (app.glbHost_Mail, app.glbServerMailName, app.glbServerMailPass, app.glbHost_Port))
        ' With no config row for this key the fields keep their earlier values, so the prefix
        ' stays ABC.
        app.Key_MADN = "none" & Mark
        app.LoadHoaDonXacThucConfig()
        Assert.Equal("ABC", app.glbPRE_SYSTEMCODE)
        ' a row without a prefix keeps the current one
        app.Key_MADN = "P" & Mark
        ' A NULL prefix keeps ABC while the system code still moves to SYS2.
        app.SQLExecuteSQL("INSERT INTO DCONFIG_XACTHUC VALUES ('P" & Mark & "', NULL, N'', 5, 'SYS2')")
        app.LoadHoaDonXacThucConfig()
        Assert.Equal(("ABC", "SYS2"), (app.glbPRE_SYSTEMCODE, app.EVTARO_SYSTEMCODE))
        ' The P key has no mail row, and unlike the authentication config the mail fields are
        ' reset to "".
        app.LoadMailServerConfig()
        Assert.Equal(("", "", "", ""), (app.glbHost_Mail, app.glbServerMailName, app.glbServerMailPass, app.glbHost_Port))

        ' The session ID is the handle used to find the log row written next.
        app.glbSessionID = "L" & Mark
        ' The argument order differs from the column order. The first argument lands in ThaoTac
        ' and the second in Username, and the quotes in the values must survive into the row.
        app.LogActionUser("THEM_HD", "Nguyễn Văn A", "Hóa đơn 'số 1'", "", "Chứng từ", "O'Brien ghi chú")
        Dim row = app.SQLOpenFirstDataRow("SELECT * FROM sysuserlog WHERE SessionID = 'L" & Mark & "'", "log")
        Assert.Equal({"Nguyễn Văn A", "THEM_HD", "Hóa đơn 'số 1'", "Chứng từ", "O'Brien ghi chú"},
                     {CStr(row("Username")), CStr(row("ThaoTac")), CStr(row("MucViec")), CStr(row("ChungTu")), CStr(row("GhiChu"))})
        ' ThoiGian is stamped at write time, so it falls within a minute of now.
        Assert.InRange(CDate(row("ThoiGian")), Now.AddMinutes(-1), Now.AddMinutes(1))

        Dim message As String = Nothing
        ' The handler reads the message box and clicks OK, so ToiUuCSDL's completion box closes
        ' and the call returns.
        Using WhenOpen(Of frmMsgBox)(Sub(f)
                                         message = f.lblMsg.Text
                                         f.cmdOK.PerformClick()
                                     End Sub)
            app.ToiUuCSDL()
        End Using
        Assert.Equal("Đã thực hiện xong", message)
    End Sub
End Class
