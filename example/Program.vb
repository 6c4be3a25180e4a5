' A host of the library in a terminal: writes rows of its own table through DBClass and reads them back.
Module Program
    Sub Main()
        Dim db As New DBClass.DBClass("Example")
        db.msgShow = False
        If Not db.TestConnection() Then
            Console.WriteLine("No connection: check stream.cmd in the working directory.")
            Environment.Exit(1)
        End If
        db.exec("CREATE TABLE IF NOT EXISTS example_item (code VARCHAR(10), name VARCHAR(50), qty INT)")
        db.delete7("delete from example_item")
        db.insert("example_item", {"code", "name", "qty"}, {"A1", "Pen", "10"})
        db.insert("example_item", {"code", "name", "qty"}, {"A2", "Ink", "5"})
        db.update("example_item", {"qty"}, {"12"}, "code", "A1")
        For Each row As DataRow In db.data("select code, name, qty from example_item order by code").Tables(0).Rows
            Console.WriteLine(row("code") & " " & row("name") & " " & row("qty"))
        Next
    End Sub
End Module
