''' <summary>Opening a slot of CT01 for blocking: the page's details and the free end times.</summary>
Public Class OpenSlotTests
    ''' <summary>
    ''' Every test opens for blocking; the date and slot are appended per test.
    ''' </summary>
    Private Const Page As String = "/Radiology/BlockRadioAppointment.aspx?Equipment=CT01&AE=B&Schedule=1"

    Public Sub New()
        ' Deletes the blocks of both test dates, so that earlier tests leave no block that would
        ' cut the end times.
        Site.ClearBlocks()
    End Sub

    <Fact>
    Public Sub OpensASlotWithTheFreeEndTimesUpToTheAppointment()
        Dim sHtml As String = Site.SignedIn("HO1").Open(Page & "&Date=18/02/2013&Time=09:30-09:45")

        Assert.Equal("18/02/2013", Site.Text(sHtml, "lblAppDate"))
        Assert.Equal("09:30", Site.Text(sHtml, "lblAppStartTime"))
        Assert.Equal("Ct Scanner One", Site.Text(sHtml, "lblAppDocName"))
        ' With 15-minute slots, 09:45 ends the opened slot itself, and the list stops at 10:15.
        Assert.Equal({"09:45", "10:00", "10:15"}, Site.EndAt(sHtml))
        ' 09:30 to 09:45, the first End at time, gives 15 minutes.
        Assert.Equal("15 Minutes", Site.Text(sHtml, "lblAppDuration"))
        Assert.Equal("Block Slot", Site.Text(sHtml, "btnSaveAppointment"))
    End Sub

    <Fact>
    Public Sub ChangingEndAtShowsTheDuration()
        Dim objSite As Site = Site.SignedIn("HO1")
        Dim sHtml As String = objSite.Open(Page & "&Date=18/02/2013&Time=09:30-09:45")

        ' Using End at itself as the event target posts back as changing the selection does; 09:30
        ' to 10:15 gives 45 minutes.
        sHtml = objSite.PostBack(sHtml, "cmbSlotTimeTo", "cmbSlotTimeTo", "10:15")

        Assert.Equal("45 Minutes", Site.Text(sHtml, "lblAppDuration"))
    End Sub

    <Fact>
    Public Sub WithoutASessionTheSessionHasExpired()
        ' Without SignedIn there is no session cookie.
        Dim objSite As New Site
        Dim sHtml As String = objSite.Open(Page & "&Date=18/02/2013&Time=09:30-09:45")

        ' Address holds the final address after any redirect.
        Assert.Contains("/Radiology/ErrorForm.aspx", objSite.Address)
        Assert.Contains("Session Expired.", sHtml)
    End Sub

    <Fact>
    Public Sub FreeEndTimesStopAtTheScheduleBreakAndLiveBlocks()
        Dim objSite As Site = Site.SignedIn("HO1")
        Assert.Equal({"12:00", "12:15", "12:30", "12:45", "13:00"}, Site.EndAt(objSite.Open(Page & "&Date=18/02/2013&Time=11:45-12:00")))
        ' A slot starting at 10:45 offers only 11:00, whereas one starting at 11:45 offers five
        ' times up to 13:00.
        Assert.Equal({"11:00"}, Site.EndAt(objSite.Open(Page & "&Date=18/02/2013&Time=10:45-11:00")))

        ' The cancelled block (09:30 to 09:45) must not limit the list, while the live block
        ' (10:00 to 10:30) must.
        Site.Query("INSERT INTO EQ_BLOCK (EQ_CODE, EQ_TYPE_CODE, EQ_BLOCK_DATE, EQ_BLOCKFROMTIME, EQ_BLOCKTOTIME, REMARKS, USER_CODE, BLOCK_CANCEL) VALUES " &
                   "('CT01', 'CT', '2013-02-19', '09:30', '09:45', 'Cancelled', 'TESTER', 'Y'), ('CT01', 'CT', '2013-02-19', '10:00', '10:30', 'Live', 'TESTER', 'N')")
        ' From 09:15, the ends stop at 09:45, before the live block; the cancelled one is ignored.
        Assert.Equal({"09:30", "09:45"}, Site.EndAt(objSite.Open(Page & "&Date=19/02/2013&Time=09:15-09:30")))

        ' Signed in at HO2, the same slot offers no end times at all.
        Assert.Empty(Site.EndAt(Site.SignedIn("HO2").Open(Page & "&Date=18/02/2013&Time=09:30-09:45")))
    End Sub
End Class
