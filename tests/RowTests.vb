''' <summary>
''' Exercises DBClass's row operations on scratch tables built by NewTable and read back through the
''' helper's own connection. Where a method shows dialogs, the test runs it inside Answering and
''' asserts the captions to count them and to supply Yes, No or OK. Update and delete tests seed
''' rows that differ from each other in one key at a time, so which rows changed shows whether every
''' key was matched.
''' </summary>
Public Class RowTests
    Private ReadOnly db As New DBClass("Rows") With {.msgShow = False}

    <Fact>
    Sub TestConnectionNeedsTheSettingsFile()
        Assert.True(db.TestConnection())
        Dim workDir = Environment.CurrentDirectory
        ' The temp folder lacks the settings file, so the check must fail there; Finally restores
        ' the directory so later tests can connect.
        Environment.CurrentDirectory = IO.Path.GetTempPath()
        Try
            Assert.False(db.TestConnection())
        Finally
            Environment.CurrentDirectory = workDir
        End Try
    End Sub

    <Fact>
    Sub InsertStoresValuesAndShowsOneSuccessDialogEach()
        NewTable("t_insert")
        ' Turned on so each successful insert shows one dialog, which Answering closes with OK and
        ' records.
        db.msgShow = True
        Dim captions = Answering(DialogResult.OK, Sub()
                                                      ' The apostrophe checks that the column-and-value
                                                      ' overload stores a quote intact.
                                                      db.insert("t_insert", {"k1", "v"}, {"a", "it's"})
                                                      db.insert("insert into t_insert (k1, v) values ('b', 'plain')")
                                                  End Sub)
        Assert.Equal({"Rows Entry Done", "Rows Entry Done"}, captions)
        Assert.Equal("a:it's,b:plain", Column("select concat(k1, ':', v) from t_insert order by k1"))
    End Sub

    <Fact>
    Sub UpdatesChangeOnlyRowsMatchingEveryKeyAfterAFailedOne()
        ' Sorted by k1, k2, k3 the rows are (a,x,1), (a,x,2), (a,y,1), (b,x,1), so the expected
        ' result u4,u3,u2,u1 means each update below hit exactly its own row.
        NewTable("t_update", "'a','x','1','-'", "'a','x','2','-'", "'a','y','1','-'", "'b','x','1','-'")
        ' The failing statement runs first to show later updates still work after an error.
        Assert.Throws(Of MySqlException)(Sub() db.update("update no_such_table set v = 'u0'"))
        db.update("t_update", {"v"}, {"u1"}, "k1", "b")
        db.update2("t_update", {"v"}, {"u2"}, "k1", "a", "k2", "y")
        db.update3("t_update", {"v"}, {"u3"}, "k1", "a", "k2", "x", "k3", "2")
        db.update("update t_update set v = 'u4' where k1 = 'a' and k2 = 'x' and k3 = '1'")
        Assert.Equal("u4,u3,u2,u1", Column("select v from t_update order by k1, k2, k3"))
    End Sub

    <Fact>
    Sub DeletesRemoveOnlyRowsMatchingEveryKey()
        ' Each "r" row is the target of one delete; each "keep" row shares the leading keys but
        ' differs in the last one the call checks.
        NewTable("t_delete", "'d0',null,null,'r0'", "'d1',null,null,'r1'", "'d2','x',null,'r2'", "'d2','y',null,'keep2'",
                 "'d3','x',null,'r3'", "'d3','y',null,'keep3'", "'d4','x','1','r4'", "'d4','x','2','keep4'", "'d7',null,null,'r7'")
        db.delete("t_delete", "k1", "d0")
        db.delete1("t_delete", "k1", "d1")
        db.delete2("t_delete", "k1", "d2", "k2", "x")
        db.delete3("t_delete", "k1", "d3", "k2", "x")
        db.delete4("t_delete", "k1", "d4", "k2", "x", "k3", "1")
        db.delete7("delete from t_delete where k1 = 'd7'")
        Assert.Equal("keep2,keep3,keep4", Column("select v from t_delete order by v"))
    End Sub

    <Fact>
    Sub ConfirmedDeletesDeleteOnlyOnYes()
        NewTable("t_confirm", "'a',null,null,'r1'", "'b',null,null,'r2'")
        ' Answering No to both confirmations must leave both rows in place.
        Dim asked = Answering(DialogResult.No, Sub()
                                                   db.delete11("t_confirm", "k1", "a")
                                                   db.delete("delete from t_confirm where k1 = 'b'")
                                               End Sub)
        Assert.Equal({"Delete Confirmation", "Delete Confirmation"}, asked)
        Assert.Equal("r1,r2", Column("select v from t_confirm order by v"))
        Answering(DialogResult.Yes, Sub() db.delete11("t_confirm", "k1", "a"))
        Assert.Equal("r2", Column("select v from t_confirm"))
        Answering(DialogResult.Yes, Sub() db.delete("delete from t_confirm where k1 = 'b'"))
        Assert.Equal("", Column("select v from t_confirm"))
    End Sub

    <Fact>
    Sub ExistCountsRowsAndGivesFalseOnBadSqlOnly()
        NewTable("t_exist", "'a',null,null,'r1'")
        Assert.True(db.exist("select count(*) from t_exist where k1 = 'a'"))
        Assert.False(db.exist("select count(*) from t_exist where k1 = 'b'"))
        Dim found = True
        ' A bad table gives False with one dialog; the next check shows a valid query opens none.
        Dim captions = Answering(DialogResult.OK, Sub() found = db.exist("select count(*) from no_such_table"))
        Assert.False(found)
        Assert.Equal({"Database Can not be detected"}, captions)
        Assert.Empty(Answering(DialogResult.OK, Sub() found = db.exist("select count(*) from t_exist")))
        Assert.True(found)
    End Sub

    <Fact>
    Sub DataAndReportDataReadRows()
        NewTable("t_data", "'a',null,null,'r1'", "'b',null,null,'r2'")
        Dim rows = db.data("select v from t_data order by v").Tables(0).Rows
        Assert.Equal({"r1", "r2"}, rows.Cast(Of DataRow).Select(Function(row) row("v").ToString()))
        ' The second argument names the table inside the returned set.
        Dim report = db.report_data("select v from t_data where k1 = 'b'", "bill")
        Assert.Equal("r2", report.Tables("bill").Rows(0)("v"))
        Assert.Throws(Of MySqlException)(Function() db.data("select v from no_such_table"))
    End Sub

    <Fact>
    Sub TimepreoidSetsTheLoginTimeOfThatUserOnly()
        Run("DELETE FROM session WHERE username IN ('tp1', 'tp2')", "INSERT INTO session (username) VALUES ('tp1'), ('tp2')")
        db.timepreoid("tp1")
        Dim times = Query("select username, datetime from session where username in ('tp1', 'tp2') order by username").Rows
        ' Only tp1 gets a login time, within a minute of now; tp2 stays null.
        Assert.InRange(CDate(times(0)("datetime")), Now.AddMinutes(-1), Now.AddMinutes(1))
        Assert.Equal(DBNull.Value, times(1)("datetime"))
    End Sub

    <Fact>
    Sub ExecRollsBackOrCommitsTheTransaction()
        NewTable("t_exec")
        db.exec("START TRANSACTION")
        Assert.True(db.IsInTransaction)
        db.exec("insert into t_exec (v) values ('rolled back')")
        db.exec("ROLLBACK")
        Assert.False(db.IsInTransaction)
        Assert.Equal("", Column("select v from t_exec"))
        db.exec("START TRANSACTION")
        db.exec("insert into t_exec (v) values ('committed')")
        db.exec("COMMIT")
        Assert.False(db.IsInTransaction)
        Assert.Equal("committed", Column("select v from t_exec"))
        ' The value inserted after the failed statement must be visible on the helper's separate
        ' connection, so the failure leaves no transaction holding it back.
        Assert.Throws(Of MySqlException)(Sub() db.exec("insert into no_such_table (v) values ('x')"))
        db.insert("t_exec", {"v"}, {"after a failure"})
        Assert.Equal("after a failure,committed", Column("select v from t_exec order by v"))
    End Sub

    <Fact>
    Sub YnmessageGivesOneForYesAndZeroForNo()
        Dim answer As Object = Nothing
        ' Yes must give 1 and No 0, each after one dialog with this caption.
        Assert.Equal({"Proccessing Permission"}, Answering(DialogResult.Yes, Sub() answer = db.ynmessage()))
        Assert.Equal(1, answer)
        Answering(DialogResult.No, Sub() answer = db.ynmessage())
        Assert.Equal(0, answer)
    End Sub
End Class
