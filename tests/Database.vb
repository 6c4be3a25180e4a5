' Helpers of the tests: the local database read and written directly, and the dialogs answered.
Module Database
    ''' <summary>
    ''' The helpers reach the local server directly, not through DBClass, so the tests check what
    ''' the library stored rather than what it reports.
    ''' </summary>
    Const ConnectionString = "server=127.0.0.1;user id=backend;password=backend;database=backend"

    ''' <summary>
    ''' The adapter opens and closes its own connection, so each call stands alone.
    ''' </summary>
    Function Query(ByVal sql As String) As DataTable
        Dim table As New DataTable
        Using adapter As New MySqlDataAdapter(sql, ConnectionString)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    ' The first column of each row, joined by commas.
    Function Column(ByVal sql As String) As String
        ' Rows 'r1' and 'r2' give "r1,r2"; no rows give an empty string, which the tests use to
        ' assert an empty table.
        Return String.Join(",", Query(sql).Rows.Cast(Of DataRow).Select(Function(row) row(0).ToString()))
    End Function

    ''' <summary>
    ''' The statements run in order on one connection; the first that fails throws and skips the
    ''' rest.
    ''' </summary>
    Sub Run(ByVal ParamArray sqls As String())
        Using conn As New MySqlConnection(ConnectionString)
            conn.Open()
            For Each statement In sqls
                Using cmd As New MySqlCommand(statement, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Sub NewTable(ByVal name As String, ByVal ParamArray rows As String())
        ' The row strings are pasted verbatim into a VALUES list, so text must carry its own
        ' quotes, e.g. "'a','x','1','-'".
        Run("DROP TABLE IF EXISTS " & name, "CREATE TABLE " & name & " (k1 VARCHAR(10), k2 VARCHAR(10), k3 VARCHAR(10), v VARCHAR(40))")
        For Each row In rows
            Run("INSERT INTO " & name & " VALUES (" & row & ")")
        Next
    End Sub

    ' Runs the action, giving each dialog it opens the answer; returns the dialogs' captions.
    Function Answering(ByVal answer As DialogResult, ByVal action As Action) As List(Of String)
        Dim captions As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        ' A Windows Forms timer ticks on the UI thread, so its ticks still arrive while a modal
        ' dialog pumps messages, and setting DialogResult closes that dialog.
        AddHandler timer.Tick, Sub()
                                   For Each form In Application.OpenForms.Cast(Of Form).ToList()
                                       ' Only forms with no result yet are recorded, so a dialog
                                       ' still open across two ticks is counted once.
                                       If form.DialogResult = DialogResult.None Then
                                           captions.Add(form.Text)
                                           form.DialogResult = answer
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            ' Disposing stops the timer, so no dialog shown later is answered by it.
            timer.Dispose()
        End Try
        Return captions
    End Function
End Module
