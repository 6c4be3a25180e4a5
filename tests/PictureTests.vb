''' <summary>
''' Checks that pictures go into blob columns as PNG bytes and that the fetch methods load the image
''' file a table row names. Each picture has its own width, so the loaded size shows which file a
''' fetch picked. The fetch test writes three files named by one row, calls each fetch through
''' AssertFetch with a code that exists and one that does not, and deletes the files afterwards.
''' </summary>
Public Class PictureTests
    ''' <summary>
    ''' Dialogs are switched off so the calls run unattended; the row tests turn them on where they
    ''' count them.
    ''' </summary>
    Private ReadOnly db As New DBClass("Pictures") With {.msgShow = False}

    Private Shared Function Picture(ByVal width As Integer) As Bitmap
        Dim bmp As New Bitmap(width, 3)
        ' The red pixel at (1, 2) lets the fetch checks confirm the content survived the PNG round
        ' trip, not just the size.
        bmp.SetPixel(1, 2, Color.Red)
        Return bmp
    End Function

    <Fact>
    Sub PhotoAndSignInsertStorePngOfThePictureOnTheRowWithThatCode()
        Run("DROP TABLE IF EXISTS t_pic", "CREATE TABLE t_pic (app_code VARCHAR(10), acc_no VARCHAR(10), photo LONGBLOB, sign LONGBLOB)",
            "INSERT INTO t_pic (app_code) VALUES ('A1'), ('A2')")
        db.photoinsert(New PictureBox With {.Image = Picture(4)}, "A1", "ACC1", "t_pic")
        db.signinsert(New PictureBox With {.Image = Picture(5)}, "A1", "ACC1", "t_pic")
        Dim rows = Query("select acc_no, photo, sign from t_pic order by app_code").Rows
        Assert.Equal("ACC1", rows(0)("acc_no"))
        For Each col In {"photo", "sign"}
            Dim png As New IO.MemoryStream
            ' A fresh picture of the same width is encoded to compare byte for byte with the
            ' stored blob.
            Picture(If(col = "photo", 4, 5)).Save(png, Imaging.ImageFormat.Png)
            Assert.Equal(png.ToArray(), rows(0)(col))
        Next
        ' The A2 row keeps nulls in all three columns, so each insert touched only the row with
        ' its app code.
        Assert.Equal({DBNull.Value, DBNull.Value, DBNull.Value}, rows(1).ItemArray)
    End Sub

    ' Fetches with the code of the row ("1") and with a code that has none ("9").
    Private Shared Sub AssertFetch(ByVal width As Integer, ByVal fetch As Action(Of PictureBox, String))
        ' Two separate boxes keep the image loaded for the found code from hiding a box left empty
        ' for the missing one.
        Dim found As New PictureBox, missing As New PictureBox
        fetch(found, "1")
        fetch(missing, "9")
        Dim bmp = DirectCast(found.Image, Bitmap)
        Assert.Equal(New Size(width, 3), bmp.Size)
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(1, 2).ToArgb())
        Assert.Null(missing.Image)
    End Sub

    <Fact>
    Sub FetchesShowTheFileTheRowNames()
        Run("DROP TABLE IF EXISTS t_file", "CREATE TABLE t_file (code VARCHAR(10), emp_id VARCHAR(10), cif_no VARCHAR(10), photo VARCHAR(40), sign VARCHAR(40), other VARCHAR(40))",
            "INSERT INTO t_file VALUES ('C1', 'E1', 'S1', 'ph.png', 'sg.png', 'ot.png')")
        ' The third file sits in an application subfolder, the place the "other" column's name
        ' must be resolved under.
        Dim files = {"p:\ph.png", "p:\sg.png", "p:\application\ot.png"}
        For i = 0 To 2
            Picture(4 + i).Save(files(i), Imaging.ImageFormat.Png)
        Next
        Try
            ' The prefixes match the values in code, emp_id and cif_no, so "1" finds the single
            ' row and "9" finds none.
            AssertFetch(4, Sub(pb, code) db.photofetch(pb, "C" & code, "", "t_file"))
            AssertFetch(5, Sub(pb, code) db.signfetch(pb, "C" & code, "", "t_file"))
            AssertFetch(6, Sub(pb, code) db.othfetch(pb, "C" & code, "", "t_file", "other"))
            AssertFetch(4, Sub(pb, code) db.photofetch_user(pb, "E" & code, "", "t_file"))
            AssertFetch(4, Sub(pb, code) db.photofetch_shg(pb, "S" & code, "", "t_file"))
            AssertFetch(5, Sub(pb, code) db.signfetch_shg(pb, "S" & code, "", "t_file"))
        Finally
            ' The files are deleted even when an assertion fails, so the next run starts without
            ' them.
            For Each file In files
                IO.File.Delete(file)
            Next
        End Try
    End Sub
End Class
