Imports System.Drawing
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
''' <summary>
''' Wraps MySQL access for the Windows Forms screens. Instance methods share one connection, one
''' command and one adapter held in fields, and may show message boxes for confirmation, success or
''' errors. The Shared methods open and dispose their own connection for each call. Both kinds build
''' the connection string the same way: they read the text file "stream.cmd" from the current
''' directory and pass its contents through DecryptText.
''' </summary>
Public Class DBClass
    ''' <summary>
    ''' SQL text handed from DBfetch to command; it is only valid between those two calls.
    ''' </summary>
    Dim sqlquery As String
    ''' <summary>
    ''' Shared by every instance method. DBConnection resets its connection string before each use,
    ''' and each method opens and closes it. The exception is exec, which keeps it open while a
    ''' transaction is active.
    ''' </summary>
    Dim conn As New MySqlConnection
    ''' <summary>
    ''' Adapter reused by data and report_data; each call points its SelectCommand at the shared cmd
    ''' before filling.
    ''' </summary>
    Dim da As New MySqlDataAdapter
    Dim ds As New DataSet
    ''' <summary>
    ''' Command reused by every instance query. execute, command and exec each overwrite its text,
    ''' connection and parameters, so it holds the state of the last call only.
    ''' </summary>
    Dim cmd As New MySqlCommand
    Dim user_code As String
    ''' <summary>
    ''' XOR key that DecryptText applies to the contents of "stream.cmd". It is Shared, so all
    ''' instances and the Shared methods use the same key.
    ''' </summary>
    Public Shared passwordInput As String = "<decryption-key>"
    ''' <summary>
    ''' Shared holder for the raw Base64 file contents. Every method that builds a connection string
    ''' overwrites it before decrypting.
    ''' </summary>
    Public Shared encryptedText As String = ""
    Dim user_code1 As String
    ''' <summary>
    ''' Prefix for success messages. With MsgText "Customer" and msgKey " Updated", msg shows
    ''' "Customer Updated Successfully." and uses "Customer Updated" as the title.
    ''' </summary>
    Public MsgText As String
    ''' <summary>
    ''' Suffix set by each insert, update or delete just before msg is called, and read only by msg.
    ''' </summary>
    Dim msgKey As String = ""
    ''' <summary>
    ''' When False, msg shows nothing. The insert and update builders also check it before calling
    ''' msg. Once timepreoid sets it to False it stays False for this instance.
    ''' </summary>
    Public msgShow As Boolean = True
    ''' <summary>
    ''' When True, delete11 and delete(sql) ask Yes/No before running. The other delete methods
    ''' never ask.
    ''' </summary>
    Public confirmDelete As Boolean = True
    ''' <summary>
    ''' Set to 1 by execute or exist when the exception message matches the unreachable-host text
    ''' exactly. While it is 1, execute and exist return at once without touching the database, and
    ''' so does data. Any other error sets it to 0.
    ''' </summary>
    Public resp As Integer
    Public user_name, pass, server_name, db_name As String
    ''' <summary>
    ''' Transaction begun by exec. It is used only while inTxn is True.
    ''' </summary>
    Dim tx As MySqlTransaction = Nothing
    ''' <summary>
    ''' True from an exec of START TRANSACTION, BEGIN or BEGIN WORK until an exec of COMMIT or
    ''' ROLLBACK. While it is True, exec leaves the connection open between calls.
    ''' </summary>
    Dim inTxn As Boolean = False
    ''' <summary>
    ''' Exposes inTxn so callers can tell whether an exec COMMIT or ROLLBACK is still pending.
    ''' </summary>
    Public ReadOnly Property IsInTransaction As Boolean
        Get
            Return inTxn
        End Get
    End Property
    ''' <summary>
    ''' Reverses the encoding of the connection-string file. The text is Base64-decoded to bytes,
    ''' the bytes are read as UTF-8, and then each character is XORed with a key character. A
    ''' malformed Base64 input makes FromBase64String throw, and no exception is caught here.
    ''' </summary>
    Private Shared Function DecryptText(ByVal encrypted As String, ByVal password As String) As String
        ' Convert base64 string back to bytes
        Dim cipherBytes As Byte() = System.Convert.FromBase64String(encrypted)

        ' Convert byte array to Unicode string (UTF8 encoding)
        Dim cipher As String = System.Text.Encoding.UTF8.GetString(cipherBytes)

        ' Iterate through each character of the encrypted string
        Dim decryptedText As New System.Text.StringBuilder()
        ' The key repeats cyclically. With a 3-character key, character 4 is XORed with key
        ' character 4 Mod 3 = 1.
        For i As Integer = 0 To cipher.Length - 1

            ' Perform bitwise exclusive OR operation using a character from the password string
            Dim c As Char = ChrW(AscW(cipher(i)) Xor AscW(password(i Mod password.Length)))

            ' Append character to the decrypted string
            decryptedText.Append(c)
        Next

        ' Return decrypted string
        Return decryptedText.ToString()
    End Function

    Public Sub New()
    End Sub

    Sub delete11(ByVal tbl As String, ByVal col As String, ByVal val As String)
        If confirmDelete = True Then
            Dim response = MessageBox.Show("Confirm Delete ?", "Delete Confirmation", _
             MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If response = Windows.Forms.DialogResult.Yes Then
                execute("delete from " & tbl & " where " & col & "=@p0", New String() {val})
                msgKey = " Deleted"
                msg()
            End If
        Else
            execute("delete from " & tbl & " where " & col & "=@p0", New String() {val})
            msgKey = " Deleted"
            msg()
        End If
    End Sub

    ''' <summary>
    ''' Sets the message prefix and stores empname in user_code, which is separate from the
    ''' user_code parameter that timepreoid takes.
    ''' </summary>
    Public Sub New(ByVal MsgText As String, ByVal empname As String)
        Me.MsgText = MsgText
        user_code = empname
    End Sub
    '''''''''''''''''''''''''''Shared Functions'''''''''''''''''''
    Public Shared Sub UpdateExistingUserdata(ByVal username As String, ByVal ID As String, ByVal BioDataISO1() As Byte, ByVal BioDataANSII1 As Byte(), ByVal BioDataISO2() As Byte, ByVal BioDataANSII2() As Byte, ByVal BioDataISO3() As Byte, ByVal BioDataANSII3() As Byte, ByVal BioDataISO4() As Byte, ByVal BioDataANSII4() As Byte, ByVal BioDataISO5() As Byte, ByVal BioDataANSII5() As Byte)
        ' Writes all ten fingerprint template blobs (ISO and ANSI, slots 1 to 5) for the user_acc
        ' row whose username matches. It opens its own connection, independent of the instance
        ' fields. A missing "stream.cmd" throws FileNotFoundException to the caller.
        Dim strCon As String

        ' Retrieve connection string from encrypted file
        Using fs As New System.IO.FileStream("stream.cmd", System.IO.FileMode.Open, System.IO.FileAccess.Read)

            Using sr As New System.IO.StreamReader(fs)
                encryptedText = sr.ReadToEnd

            End Using

        End Using

        ' The decrypted text is used directly as the MySQL connection string.
        strCon = DecryptText(encryptedText, passwordInput)
        ' Using disposes the connection even if ExecuteNonQuery throws; the explicit Close below
        ' runs only on success.
        Using conn As New MySql.Data.MySqlClient.MySqlConnection(strCon)
            conn.Open()
            ' The parameter names in the SQL must match the Add calls below. Their order in the
            ' Parameters collection does not matter, because MySQL binds by name.
            Using cmd As New MySqlCommand("update user_acc SET  BioDataANSII1=@BioDataANSII1,BioDataISO1 = @BioDataISO1,BioDataANSII2=@BioDataANSII2,BioDataISO2 = @BioDataISO2,BioDataANSII3=@BioDataANSII3,BioDataISO3 = @BioDataISO3,BioDataANSII4=@BioDataANSII4,BioDataISO4 = @BioDataISO4,BioDataANSII5=@BioDataANSII5,BioDataISO5 = @BioDataISO5 where username =@username", conn)
                cmd.Parameters.Add("@BioDataISO1", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO1
                cmd.Parameters.Add("@BioDataANSII1", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII1
                cmd.Parameters.Add("@BioDataISO2", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO2
                cmd.Parameters.Add("@BioDataANSII2", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII2
                cmd.Parameters.Add("@BioDataISO3", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO3
                cmd.Parameters.Add("@BioDataANSII3", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII3
                cmd.Parameters.Add("@BioDataISO4", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO4
                cmd.Parameters.Add("@BioDataANSII4", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII4
                cmd.Parameters.Add("@BioDataISO5", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO5
                cmd.Parameters.Add("@BioDataANSII5", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII5
                ' Every row whose username equals this value is updated. If none match, nothing
                ' changes and no error is raised.
                cmd.Parameters.Add("@username", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = username
                cmd.ExecuteNonQuery()
            End Using
            conn.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Same blob update as UpdateExistingUserdata, but on cust_bio_matric. The row is matched by
    ''' both acc_no and app_code, and update_dt is stamped with the given date.
    ''' </summary>
    Public Shared Sub UpdateExistingCustdata(ByVal acc_no As String, ByVal app_code As String, ByVal BioDataISO1() As Byte, ByVal BioDataANSII1 As Byte(), ByVal BioDataISO2() As Byte, ByVal BioDataANSII2() As Byte, ByVal BioDataISO3() As Byte, ByVal BioDataANSII3() As Byte, ByVal BioDataISO4() As Byte, ByVal BioDataANSII4() As Byte, ByVal BioDataISO5() As Byte, ByVal BioDataANSII5() As Byte, ByVal updt As Date)
        Dim strCon As String

        ' Retrieve connection string from encrypted file
        Using fs As New System.IO.FileStream("stream.cmd", System.IO.FileMode.Open, System.IO.FileAccess.Read)

            Using sr As New System.IO.StreamReader(fs)
                encryptedText = sr.ReadToEnd

            End Using

        End Using

        strCon = DecryptText(encryptedText, passwordInput)
        Using conn As New MySql.Data.MySqlClient.MySqlConnection(strCon)
            conn.Open()
            Using cmd As New MySqlCommand("update cust_bio_matric SET  BioDataANSII1=@BioDataANSII1,BioDataISO1 = @BioDataISO1,BioDataANSII2=@BioDataANSII2,BioDataISO2 = @BioDataISO2,BioDataANSII3=@BioDataANSII3,BioDataISO3 = @BioDataISO3,BioDataANSII4=@BioDataANSII4,BioDataISO4 = @BioDataISO4,BioDataANSII5=@BioDataANSII5,BioDataISO5 = @BioDataISO5,update_dt=@updt where acc_no =@acc_no and app_code=@app_code", conn)
                cmd.Parameters.Add("@BioDataISO1", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO1
                cmd.Parameters.Add("@BioDataANSII1", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII1
                cmd.Parameters.Add("@BioDataISO2", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO2
                cmd.Parameters.Add("@BioDataANSII2", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII2
                cmd.Parameters.Add("@BioDataISO3", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO3
                cmd.Parameters.Add("@BioDataANSII3", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII3
                cmd.Parameters.Add("@BioDataISO4", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO4
                cmd.Parameters.Add("@BioDataANSII4", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII4
                cmd.Parameters.Add("@BioDataISO5", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO5
                cmd.Parameters.Add("@BioDataANSII5", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII5
                cmd.Parameters.Add("@acc_no", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = acc_no.ToString
                cmd.Parameters.Add("@app_code", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = app_code.ToString
                ' The date goes in as a "yyyy-MM-dd" string, so any time part of updt is dropped.
                ' For example, 5 March at 14:30 is stored as that day only.
                cmd.Parameters.Add("@updt", MySql.Data.MySqlClient.MySqlDbType.Date).Value = updt.ToString("yyyy-MM-dd")
                cmd.ExecuteNonQuery()
            End Using
            conn.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Inserts a new cust_bio_matric row with the ten blobs and update_dt. It uses the same
    ''' file-based connection string and its own connection. A duplicate key or a missing column
    ''' surfaces as a MySqlException to the caller.
    ''' </summary>
    Public Shared Sub insertNewUserdata(ByVal acc_no As String, ByVal app_code As String, ByVal BioDataISO1() As Byte, ByVal BioDataANSII1 As Byte(), ByVal BioDataISO2() As Byte, ByVal BioDataANSII2() As Byte, ByVal BioDataISO3() As Byte, ByVal BioDataANSII3() As Byte, ByVal BioDataISO4() As Byte, ByVal BioDataANSII4() As Byte, ByVal BioDataISO5() As Byte, ByVal BioDataANSII5() As Byte, ByVal updt As Date)
        Dim strCon As String

        ' Retrieve connection string from encrypted file
        Using fs As New System.IO.FileStream("stream.cmd", System.IO.FileMode.Open, System.IO.FileAccess.Read)

            Using sr As New System.IO.StreamReader(fs)
                encryptedText = sr.ReadToEnd

            End Using

        End Using

        strCon = DecryptText(encryptedText, passwordInput)
        Using conn As New MySql.Data.MySqlClient.MySqlConnection(strCon)
            conn.Open()
            ' The columns are listed in a different order from the parameters added below. This is
            ' harmless because each value is bound by name.
            Using sqlcmd As New MySql.Data.MySqlClient.MySqlCommand("INSERT INTO `cust_bio_matric`( `acc_no`, `app_code`, `BioDataISO1`, `BioDataISO2`, `BioDataISO3`, `BioDataISO4`, `BioDataISO5`, `BioDataANSII1`, `BioDataANSII2`, `BioDataANSII3`, `BioDataANSII4`, `BioDataANSII5`, `update_dt`) VALUES(@acc_no,@app_code,@BioDataISO1,@BioDataISO2,@BioDataISO3,@BioDataISO4,@BioDataISO5,@BioDataANSII1,@BioDataANSII2,@BioDataANSII3,@BioDataANSII4,@BioDataANSII5,@updt)", conn)

                sqlcmd.Parameters.Add("@BioDataISO1", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO1
                sqlcmd.Parameters.Add("@BioDataANSII1", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII1
                sqlcmd.Parameters.Add("@BioDataISO2", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO2
                sqlcmd.Parameters.Add("@BioDataANSII2", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII2
                sqlcmd.Parameters.Add("@BioDataISO3", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO3
                sqlcmd.Parameters.Add("@BioDataANSII3", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII3
                sqlcmd.Parameters.Add("@BioDataISO4", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO4
                sqlcmd.Parameters.Add("@BioDataANSII4", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII4
                sqlcmd.Parameters.Add("@BioDataISO5", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataISO5
                sqlcmd.Parameters.Add("@BioDataANSII5", MySql.Data.MySqlClient.MySqlDbType.Blob).Value = BioDataANSII5
                sqlcmd.Parameters.Add("@acc_no", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = acc_no.ToString
                sqlcmd.Parameters.Add("@app_code", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = app_code.ToString
                sqlcmd.Parameters.Add("@updt", MySql.Data.MySqlClient.MySqlDbType.Date).Value = updt.ToString("yyyy-MM-dd")
                sqlcmd.ExecuteNonQuery()
            End Using
            conn.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Loads every user_acc row into a new list of UserData. An empty table returns an empty list,
    ''' not Nothing.
    ''' </summary>
    Public Shared Function GetAllUserdata() As List(Of UserData)
        Dim userList As New List(Of UserData)
        Dim strcon As String

        ' Retrieve connection string from encrypted file
        Using fs As New System.IO.FileStream("stream.cmd", System.IO.FileMode.Open, System.IO.FileAccess.Read)

            Using sr As New System.IO.StreamReader(fs)
                encryptedText = sr.ReadToEnd

            End Using

        End Using

        strcon = DecryptText(encryptedText, passwordInput)
        Using conn As New MySql.Data.MySqlClient.MySqlConnection(strcon)
            conn.Open()

            Dim sqlcmd = New MySql.Data.MySqlClient.MySqlCommand("select * from user_acc ", conn)
            Dim sdr = sqlcmd.ExecuteReader()
            ' HasRows only skips the loop. The reader is closed when the connection is closed and
            ' disposed.
            If sdr.HasRows Then

                While sdr.Read()
                    Dim UserDatas As New UserData()
                    ' The "no" column goes through ToString and then Convert.ToInt32, so a NULL or
                    ' non-numeric value throws FormatException out of this function.
                    UserDatas.ID = Convert.ToInt32(sdr.Item("no").ToString)
                    UserDatas.FullName = sdr.Item("username").ToString
                    ' TryCast gives Nothing for a DBNull column, so an empty slot becomes a
                    ' Nothing array instead of an exception.
                    UserDatas.BioDataISO1 = TryCast(sdr.Item("BioDataISO1"), Byte())
                    UserDatas.BioDataISO2 = TryCast(sdr.Item("BioDataISO2"), Byte())
                    UserDatas.BioDataISO3 = TryCast(sdr.Item("BioDataISO3"), Byte())
                    UserDatas.BioDataISO4 = TryCast(sdr.Item("BioDataISO4"), Byte())
                    UserDatas.BioDataISO5 = TryCast(sdr.Item("BioDataISO5"), Byte())
                    UserDatas.BioDataANSII1 = TryCast(sdr.Item("BioDataANSII1"), Byte())
                    UserDatas.BioDataANSII2 = TryCast(sdr.Item("BioDataANSII2"), Byte())
                    UserDatas.BioDataANSII3 = TryCast(sdr.Item("BioDataANSII3"), Byte())
                    UserDatas.BioDataANSII4 = TryCast(sdr.Item("BioDataANSII4"), Byte())
                    UserDatas.BioDataANSII5 = TryCast(sdr.Item("BioDataANSII5"), Byte())
                    userList.Add(UserDatas)
                End While
            End If
            conn.Close()
        End Using
        Return userList
    End Function

    ''' <summary>
    ''' Constructor that sets only the message prefix, leaving user_code unset.
    ''' </summary>
    Public Sub New(ByVal MsgText As String)
        Me.MsgText = MsgText
    End Sub
    ''' <summary>
    ''' Stores the four arguments in the public fields of the same names. The connection string used
    ''' by this class still comes from "stream.cmd" via DBConnection.
    ''' </summary>
    Sub get_value(ByVal user_name1 As String, ByVal pass1 As String, ByVal server_name1 As String, ByVal db_name1 As String)
        server_name = server_name1
        pass = pass1
        user_name = user_name1
        db_name = db_name1
    End Sub

    ''' <summary>
    ''' Returns True only if the file reads, decrypts and the shared connection opens. Any exception
    ''' in those steps, such as a missing file, bad Base64 or an unreachable server, is caught and
    ''' turned into False.
    ''' </summary>
    Public Function TestConnection() As Boolean
        Dim strcon As String
        Try
            ' Retrieve connection string from encrypted file
            Using fs As New System.IO.FileStream("stream.cmd", System.IO.FileMode.Open, System.IO.FileAccess.Read)

                Using sr As New System.IO.StreamReader(fs)
                    encryptedText = sr.ReadToEnd

                End Using

            End Using

            strcon = DecryptText(encryptedText, passwordInput)
            ' The connection string is set on the shared conn, so later instance calls reuse it.
            conn.ConnectionString = strcon
            conn.Open()
            conn.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the shared connection string from "stream.cmd" and is called at the start of every
    ''' instance query. Errors are caught and ignored, so on failure conn keeps whatever connection
    ''' string it had before.
    ''' </summary>
    Public Sub DBConnection()
        Dim strcon As String
        Try
            ' Retrieve connection string from encrypted file
            Using fs As New System.IO.FileStream("stream.cmd", System.IO.FileMode.Open, System.IO.FileAccess.Read)

                Using sr As New System.IO.StreamReader(fs)
                    encryptedText = sr.ReadToEnd

                End Using

            End Using

            strcon = DecryptText(encryptedText, passwordInput)
            ' A connection string can only be changed while the connection is closed, and the
            ' instance methods close conn after each use.
            conn.ConnectionString = strcon

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' First step of the DBfetch then command pair that loads SQL into the shared cmd.
    ''' </summary>
    Private Sub DBfetch(ByVal sql As String)
        sqlquery = sql
    End Sub
    ''' <summary>
    ''' Copies the SQL staged by DBfetch into cmd and binds cmd to conn. Parameters are not touched
    ''' here.
    ''' </summary>
    Private Sub command()
        cmd.CommandText = sqlquery
        cmd.Connection = conn
    End Sub

    ''' <summary>
    ''' Runs SQL with no parameters through the parameterized overload.
    ''' </summary>
    Private Sub execute(ByVal sql As String)
        execute(sql, New String() {})
    End Sub

    Private Sub execute(ByVal sql As String, ByVal values As String())
        ' Skipped entirely once a previous call recorded an unreachable server. No exception is
        ' raised and nothing runs.
        If resp = 1 Then Exit Sub
        Try
            DBConnection()
            DBfetch(sql)
            command()
            ' Clearing is needed because cmd is shared; otherwise parameters from an earlier call
            ' would stay attached.
            cmd.Parameters.Clear()
            For i As Integer = 0 To values.Length - 1
                ' Parameter names follow the array index, so values {"A", Nothing} bind @p0 = "A"
                ' and @p1 = "" (Nothing is replaced by an empty string). The SQL must use exactly
                ' these names.
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), String.Empty))
            Next
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
        Catch ex As Exception
            conn.Close()
            ' The unreachable-host case is detected by comparing the full exception message text,
            ' so any other wording leaves resp at 0.
            If ex.Message = "Unable to connect to any of the specified MySQL hosts." Then
                resp = 1
            Else
                resp = 0
            End If
            ' The exception is rethrown after resp is set, so callers of insert, update and delete
            ' see the failure, and their success message is never reached.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the first column of the first row of the query is a number above 0, as
    ''' with a "select count(*) ..." query. It shows an error box and returns False on any
    ''' exception, and returns False without running when resp is 1.
    ''' </summary>
    Public Function exist(ByVal sql As String) As Boolean
        ' Exit Function here returns the Boolean default, False.
        If resp = 1 Then Exit Function
        Try
            DBConnection()
            DBfetch(sql)
            command()
            conn.Open()
            ' ExecuteScalar gives Nothing or DBNull when there are no rows; Convert.ToInt64 turns
            ' both into 0, so the result is False. A non-numeric first column throws and lands in
            ' the Catch.
            Dim recids As Integer = CInt(Convert.ToInt64(cmd.ExecuteScalar()))
            conn.Close()
            If recids > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            conn.Close()
            If ex.Message = "Unable to connect to any of the specified MySQL hosts." Then
                resp = 1
                MessageBox.Show("Server Can not be found", "Server Can not be found", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show("Database Can not be detected", "Database Can not be detected", MessageBoxButtons.OK, MessageBoxIcon.Error)
                resp = 0
            End If
            Return False
        End Try
    End Function

    'Sub for save time period for login 

    Sub timepreoid(ByVal user_code As String)
        ' Turns off messages for this instance from here on, so later insert and update calls on
        ' it stay silent as well.
        msgShow = False
        Dim flds = {"datetime"}
        ' Records the current local time in MySQL DATETIME text form in the session row for this
        ' username.
        Dim vals = {Now.ToString("yyyy-MM-dd HH:mm:ss")}
        update("session", flds, vals, "username", user_code)
    End Sub

    ''' <summary>
    ''' Runs a SELECT and returns its rows in a fresh DataSet, which also replaces the shared ds.
    ''' When resp is 1 it returns Nothing.
    ''' </summary>
    Public Function data(ByVal sql As String) As DataSet
        If resp = 1 Then Exit Function
        ' execute opens, runs and closes the SQL, leaving cmd loaded with it; the Fill below then
        ' runs the same command again through the adapter. If execute throws, Fill is never
        ' reached.
        execute(sql)
        ds = New DataSet
        ' The adapter reuses the shared cmd exactly as execute left it, including its text and
        ' connection.
        da.SelectCommand = cmd
        resp = 0
        ' Fill opens the closed connection itself and closes it again afterwards.
        da.Fill(ds)
        Return ds
    End Function

    ''insert
    Overloads Sub insert(ByVal tbl As String, ByVal col As String(), ByVal val As String())
        ' Builds a parameterized INSERT from parallel arrays. With columns {"name","age"} the SQL
        ' is "insert into t(name,age) values(@p0,@p1)" and the values bind in the same order. If
        ' the arrays differ in length nothing runs and no message is shown.
        Dim insert_statement As String
        insert_statement = "insert into " & tbl & "("
        If col.Length = val.Length Then
            For i As Integer = 0 To col.Length - 1
                If i = 0 Then
                    insert_statement = insert_statement & col(i)
                Else
                    insert_statement = insert_statement & "," & col(i)
                End If
            Next
            ' The values list reuses the index of each column, so value i always lines up with
            ' column i.
            insert_statement = insert_statement & ") values("
            For i As Integer = 0 To val.Length - 1
                If i = 0 Then
                    insert_statement = insert_statement & "@p" & i
                Else
                    insert_statement = insert_statement & ",@p" & i
                End If
            Next
            insert_statement = insert_statement & ")"
            execute(insert_statement, val)
            msgKey = " Entry Done"
            If msgShow = True Then
                msg()
            End If

        End If
    End Sub
    ''insert
    Overloads Sub insert(ByVal sql As String)
        ' Runs a complete INSERT statement as given, with no parameters, then shows the entry
        ' message if msgShow is True.
        execute(sql)
        msgKey = " Entry Done"
        If msgShow = True Then
            msg()
        End If
    End Sub

    ''update     
    Overloads Sub update(ByVal tbl As String, ByVal col As String(), ByVal val As String(), ByVal clause_col As String, ByVal clause_val As String)
        ' Builds a parameterized UPDATE with one WHERE condition. With columns {"a","b"} the SQL
        ' is "update t set a=@p0,b=@p1 where id=@p2", and clause_val is appended as the third
        ' value. If the array lengths differ nothing runs.
        Dim update_statement As String
        update_statement = "update " & tbl & " set "
        If col.Length = val.Length Then
            For i As Integer = 0 To col.Length - 1
                If i = 0 Then
                    update_statement = update_statement & col(i) & "=@p" & i
                Else
                    update_statement = update_statement & "," & col(i) & "=@p" & i
                End If
            Next
            ' The WHERE parameter index equals the number of SET columns, so it follows right
            ' after the last SET parameter.
            update_statement = update_statement & " where " & clause_col & "=@p" & col.Length
            ' Copies val so that appending clause_val does not change the caller's array.
            Dim values As New List(Of String)(val)
            values.Add(clause_val)
            execute(update_statement, values.ToArray())
            msgKey = " Updated"
            If msgShow = True Then
                msg()
            End If
        End If
    End Sub


    Overloads Sub update2(ByVal tbl As String, ByVal col As String(), ByVal val As String(), ByVal clause_col As String, ByVal clause_val As String, ByVal clause_col2 As String, ByVal clause_val2 As String)
        Dim update_statement As String
        update_statement = "update " & tbl & " set "
        If col.Length = val.Length Then
            For i As Integer = 0 To col.Length - 1
                If i = 0 Then
                    update_statement = update_statement & col(i) & "=@p" & i
                Else
                    update_statement = update_statement & "," & col(i) & "=@p" & i
                End If
            Next
            ' The condition indexes continue after the SET parameters, at col.Length and
            ' col.Length + 1, matching the order of the values appended below.
            update_statement = update_statement & " where " & clause_col & "=@p" & col.Length & " and " & clause_col2 & "=@p" & (col.Length + 1)
            Dim values As New List(Of String)(val)
            values.Add(clause_val)
            values.Add(clause_val2)

            execute(update_statement, values.ToArray())
            msgKey = " Updated"
            If msgShow = True Then
                msg()
            End If
        End If
        ' Either branch leaves resp at the value execute gave it.
        If resp = 1 Then
            Exit Sub
        Else
            resp = 0
        End If

    End Sub
    ''update 3
    Overloads Sub update3(ByVal tbl As String, ByVal col As String(), ByVal val As String(), ByVal clause_col As String, ByVal clause_val As String, ByVal clause_col2 As String, ByVal clause_val2 As String, ByVal clause_col3 As String, ByVal clause_val3 As String)
        ' Same as update2 with a third ANDed condition. With n SET columns, the conditions bind
        ' @pn, @p(n+1) and @p(n+2) to the three clause values in order.
        Dim update_statement As String
        update_statement = "update " & tbl & " set "
        If col.Length = val.Length Then
            For i As Integer = 0 To col.Length - 1
                If i = 0 Then
                    update_statement = update_statement & col(i) & "=@p" & i
                Else
                    update_statement = update_statement & "," & col(i) & "=@p" & i
                End If
            Next
            update_statement = update_statement & " where " & clause_col & "=@p" & col.Length & " and " & clause_col2 & "=@p" & (col.Length + 1) & " and " & clause_col3 & "=@p" & (col.Length + 2)
            Dim values As New List(Of String)(val)
            values.Add(clause_val)
            values.Add(clause_val2)
            values.Add(clause_val3)
            execute(update_statement, values.ToArray())
            msgKey = " Updated"
            If msgShow = True Then
                msg()
            End If
        End If

    End Sub
    ''update 1
    Overloads Sub update(ByVal sql As String)
        ' Runs a complete UPDATE statement as given, with no parameters, then shows the update
        ' message if msgShow is True.
        execute(sql)
        msgKey = " Updated"
        If msgShow = True Then
            msg()
        End If
    End Sub

    ''delete
    Overloads Sub delete(ByVal tbl As String, ByVal col As String, ByVal val As String)
        ' Deletes without confirmation, whatever confirmDelete says. The message still depends on
        ' msgShow, which msg checks.
        execute("delete from " & tbl & " where " & col & "=@p0", New String() {val})
        msgKey = " Deleted"
        msg()
    End Sub

    ''delete 3
    Overloads Sub delete3(ByVal tbl As String, ByVal col As String, ByVal val As String, ByVal col1 As String, ByVal val1 As String)
        ' Two-condition delete: val binds @p0 and val1 binds @p1, joined with AND, with no
        ' confirmation.
        execute("delete from " & tbl & " where " & col & "=@p0 and " & col1 & "=@p1", New String() {val, val1})
        msgKey = " Deleted"
        msg()
    End Sub

    Overloads Sub delete4(ByVal tbl As String, ByVal col As String, ByVal val As String, ByVal col1 As String, ByVal val1 As String, ByVal col2 As String, ByVal val2 As String)
        ' Three-condition delete with no confirmation; the values bind @p0 to @p2 in argument
        ' order.
        execute("delete from " & tbl & " where " & col & "=@p0 and " & col1 & "=@p1 and " & col2 & "=@p2", New String() {val, val1, val2})
        msgKey = " Deleted"
        msg()
    End Sub
    'delete 1
    Overloads Sub delete1(ByVal tbl As String, ByVal col As String, ByVal val As String)
        ' Silent delete: msgKey is set but msg is not called, so no box appears even when msgShow
        ' is True.
        execute("delete from " & tbl & " where " & col & "=@p0", New String() {val})
        msgKey = " Deleted"
    End Sub
    Overloads Sub delete2(ByVal tbl As String, ByVal col As String, ByVal val As String, ByVal col1 As String, ByVal val1 As String)
        ' Silent two-condition delete, the same as delete3 but without calling msg.
        execute("delete from " & tbl & " where " & col & "=@p0 and " & col1 & "=@p1", New String() {val, val1})
        msgKey = " Deleted"
    End Sub

    Overloads Sub delete(ByVal sql As String)

        ' Only a Yes answer runs the SQL. No or closing the box returns without deleting and
        ' without a message.
        If confirmDelete Then
            Dim response = MessageBox.Show("Confirm Delete ?", "Delete Confirmation", _
             MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If response = Windows.Forms.DialogResult.Yes Then
                execute(sql)
                msgKey = " Deleted"
                msg()
            End If
        Else

            execute(sql)
            msgKey = " Deleted"
            msg()

        End If
    End Sub
    ''' <summary>
    ''' Runs a raw delete statement without confirmation, then reports through msg.
    ''' </summary>
    Overloads Sub delete7(ByVal sql As String)

        execute(sql)
        msgKey = " Deleted"
        msg()

    End Sub
    Private Sub msg()
        If msgShow = True Then
            ' Shows the success box, whose text ends in " Successfully." and whose title is the
            ' prefix and key alone.
            MessageBox.Show(MsgText + msgKey + " Successfully.", MsgText + msgKey, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    'this methode is use for bill report only
    Public Function report_data(ByVal sql As String, ByVal tbl As String) As DataSet
        ' These three calls are repeated inside execute below, which performs the same connection
        ' rebuild, staging and binding.
        DBConnection()
        DBfetch(sql)
        command()
        ' execute runs the SQL once and leaves cmd loaded, with no parameters, for the adapter.
        execute(sql)
        Dim ds As New DataSet
        da.SelectCommand = cmd
        ' The result table takes the name given in tbl, so report bindings can look it up by that
        ' name.
        da.Fill(ds, tbl)

        Return ds
    End Function
    ''' <summary>
    ''' Encodes the picture box image as PNG bytes and stores them in the photo column of the row
    ''' matching app_code. It also sets acc_no on that row. Database errors are shown in a message
    ''' box; errors before opening, such as an empty image, are caught silently.
    ''' </summary>
    Public Sub photoinsert(ByVal PbPicture As PictureBox, ByVal str As String, ByVal acc_no As String, ByVal table As String)
        Try
            DBConnection()
            Dim filename = "fdsvfdgvd.jpg"
            Dim FileSize As UInt32
            Dim fs As New System.IO.MemoryStream
            ' The image is saved in PNG format whatever its source format was, so the stored bytes
            ' are always PNG.
            PbPicture.Image.Save(fs, System.Drawing.Imaging.ImageFormat.Png)
            Dim rawData As Byte() = fs.ToArray()
            FileSize = fs.Length
            Dim mycomm As New MySqlCommand
            fs.Close()
            ' Only @File, @acc_no and @app_code appear in this SQL. The table name is joined into
            ' the text.
            Dim update_statement = "update " & table & " set photo =@File,acc_no=@acc_no where app_code=@app_code"
            Try
                conn.Open()
                With mycomm
                    .CommandText = update_statement
                    .Connection = conn
                    .Parameters.AddWithValue("@FileName", filename)
                    .Parameters.AddWithValue("@FileSize", FileSize)
                    .Parameters.AddWithValue("@File", rawData)
                    .Parameters.AddWithValue("@acc_no", acc_no)
                    .Parameters.AddWithValue("@app_code", str)
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
                ' Shows the database error text; the Finally still closes the shared connection.
                MsgBox(ex.Message)
            Finally
                conn.Close()
            End Try

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as photoinsert but writes the PNG bytes to the sign column.
    ''' </summary>
    Public Sub signinsert(ByVal Pbsign As PictureBox, ByVal str As String, ByVal acc_no As String, ByVal table As String)
        Try
            DBConnection()
            Dim filename = "fdsvfdgvd.jpg"
            Dim FileSize As UInt32
            Dim fs As New System.IO.MemoryStream
            Pbsign.Image.Save(fs, System.Drawing.Imaging.ImageFormat.Png)
            Dim rawData As Byte() = fs.ToArray()
            FileSize = fs.Length
            Dim mycomm As New MySqlCommand
            fs.Close()
            Dim update_statement = "update " & table & " set sign =@File,acc_no=@acc_no where app_code=@app_code"
            Try
                conn.Open()
                With mycomm
                    .CommandText = update_statement
                    .Connection = conn
                    .Parameters.AddWithValue("@FileName", filename)
                    .Parameters.AddWithValue("@FileSize", FileSize)
                    .Parameters.AddWithValue("@File", rawData)
                    .Parameters.AddWithValue("@acc_no", acc_no)
                    .Parameters.AddWithValue("@app_code", str)
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                conn.Close()
            End Try

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Looks up a file name stored in the photo column for the given code and loads that file from
    ''' the P: drive into the picture box. When no row matches, the Rows(0) access throws and the
    ''' empty Catch leaves the picture box unchanged. The same happens when the file is missing.
    ''' </summary>
    Public Sub photofetch(ByVal PbPicture As PictureBox, ByVal code As String, ByVal acc_no As String, ByVal table As String)
        Try
            DBConnection()
            Dim dt As New DataTable
            ' The filter PHOTO<>'' skips rows whose photo column is an empty string.
            Dim selescom_sch As New MySqlDataAdapter("select photo from " & table & " where code=@code AND PHOTO<>''", conn)
            selescom_sch.SelectCommand.Parameters.AddWithValue("@code", code.ToString)
            selescom_sch.Fill(dt)
            ' The column must hold text; the value is treated as a path relative to "p:\".
            Dim photstr As String = dt.Rows(0)("photo")
            ' A stored value of "img\123.jpg", for example, resolves to "p:\img\123.jpg".
            Dim file As String = "p:\" & photstr
            Dim FS As IO.FileStream = New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
            PbPicture.Image = Image.FromStream(FS)
            FS.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' General version of photofetch in which tablec names the column to read. Files are looked up
    ''' under "p:\application\" instead of "p:\".
    ''' </summary>
    Public Sub othfetch(ByVal PbPicture As PictureBox, ByVal code As String, ByVal acc_no As String, ByVal table As String, ByVal tablec As String)
        Try
            DBConnection()

            Dim dt As New DataTable
            ' Both the table and column names are joined into the SQL text; only code is a
            ' parameter.
            Dim selescom_sch As New MySqlDataAdapter("select " & tablec & " from " & table & " where code=@code and " & tablec & "<>''", conn)
            selescom_sch.SelectCommand.Parameters.AddWithValue("@code", code.ToString)
            selescom_sch.Fill(dt)

            Dim photstr As String = dt.Rows(0)(tablec)
            ' A stored value of "x.png" becomes "p:\application\x.png".
            Dim file As String = "p:\application\" & photstr
            Dim FS As IO.FileStream = New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
            PbPicture.Image = Image.FromStream(FS)
            FS.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as photofetch but reads the sign column, with file names relative to "p:\".
    ''' </summary>
    Public Sub signfetch(ByVal PbPicture As PictureBox, ByVal code As String, ByVal acc_no As String, ByVal table As String)
        Try
            DBConnection()

            Dim dt As New DataTable
            Dim selescom_sch As New MySqlDataAdapter("select sign from " & table & " where code=@code and sign<>''", conn)
            selescom_sch.SelectCommand.Parameters.AddWithValue("@code", code.ToString)
            selescom_sch.Fill(dt)

            Dim photstr As String = dt.Rows(0)("sign")
            Dim file As String = "p:\" & photstr
            Dim FS As IO.FileStream = New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
            PbPicture.Image = Image.FromStream(FS)
            FS.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as photofetch but matches the row on emp_id instead of code.
    ''' </summary>
    Public Sub photofetch_user(ByVal PbPicture As PictureBox, ByVal code As String, ByVal acc_no As String, ByVal table As String)
        Try
            DBConnection()
            Dim dt As New DataTable
            Dim selescom_sch As New MySqlDataAdapter("select photo from " & table & " where emp_id=@code AND PHOTO<>''", conn)
            selescom_sch.SelectCommand.Parameters.AddWithValue("@code", code.ToString)
            selescom_sch.Fill(dt)
            Dim photstr As String = dt.Rows(0)("photo")
            Dim file As String = "p:\" & photstr
            Dim FS As IO.FileStream = New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
            PbPicture.Image = Image.FromStream(FS)
            FS.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as photofetch but matches the row on cif_no.
    ''' </summary>
    Public Sub photofetch_shg(ByVal PbPicture As PictureBox, ByVal code As String, ByVal acc_no As String, ByVal table As String)
        Try
            DBConnection()
            Dim dt As New DataTable
            Dim selescom_sch As New MySqlDataAdapter("select photo from " & table & " where cif_no=@code AND PHOTO<>''", conn)
            selescom_sch.SelectCommand.Parameters.AddWithValue("@code", code.ToString)
            selescom_sch.Fill(dt)
            Dim photstr As String = dt.Rows(0)("photo")
            Dim file As String = "p:\" & photstr
            Dim FS As IO.FileStream = New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
            PbPicture.Image = Image.FromStream(FS)
            FS.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as signfetch but matches the row on cif_no.
    ''' </summary>
    Public Sub signfetch_shg(ByVal PbPicture As PictureBox, ByVal code As String, ByVal acc_no As String, ByVal table As String)
        Try
            DBConnection()

            Dim dt As New DataTable
            Dim selescom_sch As New MySqlDataAdapter("select sign from " & table & " where cif_no=@code and sign<>''", conn)
            selescom_sch.SelectCommand.Parameters.AddWithValue("@code", code.ToString)
            selescom_sch.Fill(dt)

            Dim photstr As String = dt.Rows(0)("sign")
            Dim file As String = "p:\" & photstr
            Dim FS As IO.FileStream = New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
            PbPicture.Image = Image.FromStream(FS)
            FS.Close()
        Catch ex As Exception

        End Try
    End Sub 'for shg
    ''' <summary>
    ''' Asks the user for permission to proceed and returns 1 for Yes or 0 for anything else.
    ''' </summary>
    Function ynmessage()
        Dim response As Object = 0
        If MessageBox.Show("Do You Want to Procced?", "Proccessing Permission", _
                     MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            response = 1
        Else
            response = 0
        End If

        ' The result is returned as a boxed Integer, so callers compare it with 1 or 0.
        Return response
    End Function

    ''' <summary>
    ''' Runs raw SQL with support for a transaction that spans several calls. START TRANSACTION,
    ''' BEGIN or BEGIN WORK begins one on the shared connection, later statements join it, and
    ''' COMMIT or ROLLBACK ends it and closes the connection. Outside a transaction, each statement
    ''' opens and closes the connection itself. Blank input does nothing.
    ''' </summary>
    Public Sub exec(ByVal sql As String)
        If String.IsNullOrWhiteSpace(sql) Then Return
        ' Called on every exec, including while a transaction holds the connection open.
        ' DBConnection absorbs any error from resetting the connection string.
        DBConnection()

        Dim sqlTrim As String = sql.Trim()
        Dim cmdUpper As String = sqlTrim.ToUpperInvariant()

        Try

            ' BEGIN and BEGIN WORK must match the trimmed text exactly, while START TRANSACTION is
            ' a prefix match. "begin;" becomes "BEGIN;", fails both tests and is sent to the
            ' server as a plain statement.
            If cmdUpper.StartsWith("START TRANSACTION") OrElse cmdUpper = "BEGIN" OrElse cmdUpper = "BEGIN WORK" Then
                If conn.State <> ConnectionState.Open Then conn.Open()
                ' A second begin while a transaction is active is ignored, so transactions never
                ' nest.
                If Not inTxn Then
                    tx = conn.BeginTransaction(IsolationLevel.ReadCommitted)
                    inTxn = True
                End If
                cmd.Connection = conn
                cmd.Transaction = tx
                Return
            End If
            ' Prefix match, so "commit;" also commits. Without an active transaction it only
            ' resets the state and closes the connection.
            If cmdUpper.StartsWith("COMMIT") Then
                If inTxn AndAlso tx IsNot Nothing Then tx.Commit()
                tx = Nothing : inTxn = False
                If conn.State = ConnectionState.Open Then conn.Close()
                Return
            End If
            ' Rolls back and closes the connection. Like COMMIT, it is harmless when no
            ' transaction is active.
            If cmdUpper.StartsWith("ROLLBACK") Then
                If inTxn AndAlso tx IsNot Nothing Then tx.Rollback()
                tx = Nothing : inTxn = False
                If conn.State = ConnectionState.Open Then conn.Close()
                Return
            End If


            ' Opens only if needed, because inside a transaction the connection is already open
            ' from the begin step.
            If conn.State <> ConnectionState.Open Then conn.Open()
            cmd.Connection = conn
            ' Statements outside a transaction detach any leftover transaction from the shared
            ' cmd.
            cmd.Transaction = If(inTxn, tx, Nothing)
            cmd.CommandText = sqlTrim
            cmd.Parameters.Clear()
            cmd.ExecuteNonQuery()


            ' Inside a transaction the connection stays open so that the next exec joins the same
            ' transaction.
            If Not inTxn AndAlso conn.State = ConnectionState.Open Then conn.Close()

        Catch
            ' On failure inside a transaction the connection and tx are kept, so the caller can
            ' still send ROLLBACK. The error is always rethrown.
            If Not inTxn Then conn.Close()
            Throw
        End Try
    End Sub

End Class
