''' <summary>
''' Checks that DBClass writes each of ten fingerprint templates to its own slot, with ISO and ANSII
''' interleaved per finger as Columns lists them. The user test passes Nothing for the fifth
''' template and expects that slot alone to come back empty, so a missing template shifts no other.
''' The customer test inserts the templates in order, then updates the same account with them
''' reversed, reading the row back directly each time and checking the update time column too.
''' </summary>
Public Class FingerprintTests
    ''' <summary>
    ''' Template i holds the bytes i and i+100, e.g. the first is {1, 101}, so the ten arrays all
    ''' differ and any swapped slot fails the comparison.
    ''' </summary>
    Private Shared ReadOnly Templates As Byte()() = Enumerable.Range(1, 10).Select(Function(i) New Byte() {CByte(i), CByte(i + 100)}).ToArray()

    ' The columns in the order of the methods' parameters: ISO1, ANSII1, ISO2, ANSII2 ... ISO5, ANSII5.
    Private Shared ReadOnly Columns As String() = Enumerable.Range(1, 5).SelectMany(Function(i) {"BioDataISO" & i, "BioDataANSII" & i}).ToArray()

    <Fact>
    Sub UserTemplatesAreListedEachInItsOwnSlot()
        Run("DELETE FROM user_acc WHERE username = 'fp_user'", "INSERT INTO user_acc (username) VALUES ('fp_user')")
        DBClass.UpdateExistingUserdata("fp_user", "1", Templates(0), Templates(1), Templates(2), Templates(3), Nothing,
                                       Templates(5), Templates(6), Templates(7), Templates(8), Templates(9))
        Dim user = DBClass.GetAllUserdata().Single(Function(u) u.FullName = "fp_user")
        Dim slots = {user.BioDataISO1, user.BioDataANSII1, user.BioDataISO2, user.BioDataANSII2, user.BioDataISO3,
                     user.BioDataANSII3, user.BioDataISO4, user.BioDataANSII4, user.BioDataISO5, user.BioDataANSII5}
        ' Index 4 is the fifth template, the one passed as Nothing above.
        Assert.Equal(Templates.Select(Function(t, i) If(i = 4, Nothing, t)), slots)
    End Sub

    <Fact>
    Sub CustomerTemplatesAreInsertedAndUpdatedEachInItsOwnColumn()
        Run("DELETE FROM cust_bio_matric WHERE acc_no = 'FP1'")
        Dim t = Templates
        DBClass.insertNewUserdata("FP1", "APP1", t(0), t(1), t(2), t(3), t(4), t(5), t(6), t(7), t(8), t(9), #2026-01-02#)
        Dim inserted = Query("select * from cust_bio_matric where acc_no = 'FP1'").Rows.Cast(Of DataRow).Single()
        Assert.Equal(Templates, Columns.Select(Function(c) inserted(c)))
        Assert.Equal(#2026-01-02#, inserted("update_dt"))
        t = Templates.Reverse().ToArray()
        DBClass.UpdateExistingCustdata("FP1", "APP1", t(0), t(1), t(2), t(3), t(4), t(5), t(6), t(7), t(8), t(9), #2026-03-04#)
        Dim updated = Query("select * from cust_bio_matric where acc_no = 'FP1'").Rows.Cast(Of DataRow).Single()
        Assert.Equal(t, Columns.Select(Function(c) updated(c)))
        Assert.Equal(#2026-03-04#, updated("update_dt"))
    End Sub
End Class
