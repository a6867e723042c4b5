''' <summary>Blocking a slot of CT01 on 18/02/2013 and unblocking it again.</summary>
Public Class BlockSlotTests
    ''' <summary>
    ''' The helpers append Time and AE to this address: B opens a slot for blocking, and U opens an
    ''' existing block.
    ''' </summary>
    Private Const Page As String = "/Radiology/BlockRadioAppointment.aspx?Equipment=CT01&Date=18/02/2013&Schedule=1"
    ''' <summary>
    ''' The page returns this script only when a save succeeds, so its presence shows that the
    ''' dialog closed.
    ''' </summary>
    Private Const DialogClose As String = "window.parent.$('#AppointmentDiv').dialog('close');"
    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test signs in afresh as TESTER at HO1
    ''' with its own cookies.
    ''' </summary>
    Private ReadOnly m_Site As Site = Site.SignedIn("HO1")

    Public Sub New()
        ' Runs before every test, so block counts start at zero.
        Site.ClearBlocks()
    End Sub

    ''' <summary>Opens 09:30 for blocking and clicks Block Slot with this end and reason.</summary>
    Private Function Block(ByVal sEndAt As String, ByVal sReason As String) As String
        ' Opening the page first supplies the hidden inputs that PostBack resends.
        Dim sHtml As String = m_Site.Open(Page & "&Time=09:30-09:45&AE=B")
        ' The fields are given as name and value pairs: the End at time, then the reason.
        Return m_Site.PostBack(sHtml, "btnSaveAppointment", "cmbSlotTimeTo", sEndAt, "txtRemarks", sReason)
    End Function

    Private Shared Function Blocks() As DataTable
        ' Ordering by EQ_BLOCK_NO makes Rows(0) the earliest block.
        Return Site.Query("SELECT * FROM EQ_BLOCK WHERE EQ_BLOCK_DATE = '2013-02-18' ORDER BY EQ_BLOCK_NO")
    End Function

    Private Function OpenBlock(ByVal oBlockNo As Object) As String
        ' AppSerial carries the block number. The span 09:30 to 10:00 matches a block made by
        ' Block("10:00", ...).
        Return m_Site.Open(Page & "&Time=09:30-10:00&AE=U&AppSerial=" & oBlockNo.ToString())
    End Function

    <Fact>
    Public Sub BlockSlotStoresTheBlock()
        Dim sHtml As String = Block("10:00", "Service visit")

        Assert.Contains(DialogClose, sHtml)
        ' Single throws unless exactly one row exists.
        Dim dr As DataRow = Blocks().Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"CT01", "CT", "Service visit", "TESTER", "N"}, {dr("EQ_CODE"), dr("EQ_TYPE_CODE"), dr("REMARKS"), dr("USER_CODE"), dr("BLOCK_CANCEL")})
        ' Npgsql returns time columns as TimeSpan.
        Assert.Equal({New TimeSpan(9, 30, 0), New TimeSpan(10, 0, 0)}, {dr("EQ_BLOCKFROMTIME"), dr("EQ_BLOCKTOTIME")})
        ' While the block is live, a slot starting at 09:00 offers only 09:15; after unblocking it
        ' offers five end times.
        Assert.Equal({"09:15"}, Site.EndAt(m_Site.Open(Page & "&Time=09:00-09:15&AE=B")))
    End Sub

    <Fact>
    Public Sub BlockSlotWithoutAReasonStoresNothing()
        ' A reason made only of spaces counts as no reason.
        Dim sHtml As String = Block("10:00", "   ")

        Assert.Contains("Reason should be Given.", sHtml)
        Assert.Equal(0, Blocks().Rows.Count)
    End Sub

    <Fact>
    Public Sub AReasonWithAnApostropheIsStoredAndShownAsGiven()
        Block("10:00", "Patient's request")

        Dim dr As DataRow = Blocks().Rows(0)
        Assert.Equal("Patient's request", dr("REMARKS"))
        Assert.Equal("Patient's request", Site.Text(OpenBlock(dr("EQ_BLOCK_NO")), "txtRemarks"))
    End Sub

    <Fact>
    Public Sub AReasonTooLongIsLoggedAndShown()
        ' Goes up four folders from the test output to the site's log, which must be the file that
        ' the LogFile setting names.
        Dim sLogFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "App_Data", "Error.log")
        ' Remembers the current length, so that only the text this test appends is checked.
        Dim nLogged As Integer = If(IO.File.Exists(sLogFile), IO.File.ReadAllText(sLogFile).Length, 0)

        ' 101 characters, one more than REMARKS allows according to the error text.
        Dim sHtml As String = Block("10:00", New String("x"c, 101))

        Assert.Contains("value too long for type character varying(100)", sHtml)
        Assert.Equal(0, Blocks().Rows.Count)
        ' 22001 is PostgreSQL's error code for a string that is too long for its column.
        Assert.Contains("Method : CreateBlockAppnmnt , Exception: 22001: value too long", IO.File.ReadAllText(sLogFile).Substring(nLogged))
    End Sub

    <Fact>
    Public Sub OpenABlockShowsItForUnblocking()
        Block("10:00", "Service visit")

        Dim sHtml As String = OpenBlock(Blocks().Rows(0)("EQ_BLOCK_NO"))

        Assert.Equal("Service visit", Site.Text(sHtml, "txtRemarks"))
        ' End at is disabled, so the span cannot change while unblocking.
        Assert.Matches("<select [^>]*disabled=""disabled""", sHtml)
        Assert.Equal({"10:00"}, Site.EndAt(sHtml))
        ' 09:30 to 10:00 gives 30 minutes.
        Assert.Equal("30 Minutes", Site.Text(sHtml, "lblAppDuration"))
        Assert.Equal("Unblock Slot", Site.Text(sHtml, "btnSaveAppointment"))
    End Sub

    <Fact>
    Public Sub UnblockSlotCancelsTheBlock()
        Block("10:00", "Service visit")
        Dim oBlockNo As Object = Blocks().Rows(0)("EQ_BLOCK_NO")
        Dim sHtml As String = OpenBlock(oBlockNo)

        ' Resends the remark exactly as the page shows it.
        sHtml = m_Site.PostBack(sHtml, "btnSaveAppointment", "txtRemarks", Site.Text(sHtml, "txtRemarks"))

        Assert.Contains(DialogClose, sHtml)
        ' The block row is kept with its flag set to Y rather than deleted.
        Assert.Equal("Y", Blocks().Rows(0)("BLOCK_CANCEL"))
        Assert.Equal({"09:15", "09:30", "09:45", "10:00", "10:15"}, Site.EndAt(m_Site.Open(Page & "&Time=09:00-09:15&AE=B")))
    End Sub
End Class
