Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Radiology machines, their schedules, appointments and blocks, in the database that the connection string CAS names.</summary>
    Public Class CssdBLL
        ''' <summary>
        ''' Returns the EQUIPMENT rows whose EQ_CODE equals the code given, with code, name and type
        ''' code. An unknown code gives an empty table, not an error.
        ''' </summary>
        Public Function RetrieveEquipDt(ByVal sEquipment As String) As DataTable
            ' PostgreSQL folds unquoted names to lower case, so the quoted aliases keep the exact
            ' column names that callers read.
            Return FillTable("SELECT EQ_CODE AS ""EQ_CODE"", EQ_NAME AS ""EQ_NAME"", EQ_TYPE_CODE AS ""EQ_TYPE_CODE"" FROM EQUIPMENT WHERE EQ_CODE = @Equipment",
                             New NpgsqlParameter("Equipment", sEquipment))
        End Function

        ''' <summary>
        ''' Returns the schedule periods of this machine and HO code that share at least one day
        ''' with dtFrom to dtTo, ordered by start time. Each time of day becomes a timestamp on
        ''' dtFrom's date: for example, FromDate 18/02/2013 and FROM_TIME 09:00 give 2013-02-18
        ''' 09:00.
        ''' </summary>
        Public Function GetScheduleForMachine(ByVal sEquipment As String, ByVal dtFrom As Date, ByVal dtTo As Date, ByVal sHoCode As String) As DataTable
            ' Casting @FromDate to date drops its time part, so adding a time column lands on that
            ' day. Callers must read the alias SlotDuation exactly as it is spelled.
            Return FillTable("SELECT @FromDate::date + FROM_TIME AS ""FromTime"", @FromDate::date + TO_TIME AS ""ToTime"", " &
                             "@FromDate::date + BREAK_START_TIME AS ""BreakStartTime"", @FromDate::date + BREAK_END_TIME AS ""BreakEndTime"", " &
                             "IS_BREAK AS ""ISBREAK"", SLOT_DURATION AS ""SlotDuation"" FROM EQ_SCHEDULE " &
                             "WHERE EQ_CODE = @Equipment AND HO_CODE = @HoCode AND FROM_DATE <= @ToDate AND TO_DATE >= @FromDate::date ORDER BY FROM_TIME",
                             New NpgsqlParameter("Equipment", sEquipment), New NpgsqlParameter("FromDate", dtFrom),
                             New NpgsqlParameter("ToDate", dtTo), New NpgsqlParameter("HoCode", sHoCode))
        End Function

        ''' <summary>
        ''' Times come back as HHMM integers, so they compare as numbers: 09:30 becomes 930 and
        ''' 14:05 becomes 1405. BETWEEN includes both end dates.
        ''' </summary>
        Public Function GetAppointmentForMachine(ByVal sEquipment As String, ByVal dtFrom As Date, ByVal dtTo As Date, ByVal sCriteria As String) As DataTable
            ' sCriteria is inserted as SQL text, exactly as written, after AND. An empty string
            ' adds no condition.
            Return FillTable("SELECT EQ_CODE AS ""EQ_CODE"", to_char(APP_FROM_TIME, 'HH24MI')::int AS ""ApBk_AppNFrom"", " &
                             "to_char(APP_TO_TIME, 'HH24MI')::int AS ""ApBk_AppNTo"", BOOK_CANCEL AS ""BOOK_CANCEL"" FROM EQ_APPOINTMENT " &
                             "WHERE EQ_CODE = @Equipment AND APP_DATE BETWEEN @FromDate AND @ToDate" & IIf(sCriteria = "", "", " AND " & sCriteria).ToString(),
                             New NpgsqlParameter("Equipment", sEquipment), New NpgsqlParameter("FromDate", dtFrom), New NpgsqlParameter("ToDate", dtTo))
        End Function

        ''' <summary>
        ''' Returns blocks in both states, together with BLOCK_CANCEL, so the caller decides which
        ''' ones still hold time. Times are HHMM integers, as in GetAppointmentForMachine.
        ''' </summary>
        Public Function GetAppSlotBlockingForMachine(ByVal sEquipment As String, ByVal dtFrom As Date, ByVal dtTo As Date) As DataTable
            Return FillTable("SELECT to_char(EQ_BLOCKFROMTIME, 'HH24MI')::int AS ""ApBk_AppNFrom"", to_char(EQ_BLOCKTOTIME, 'HH24MI')::int AS ""ApBk_AppNTo"", " &
                             "BLOCK_CANCEL AS ""BLOCK_CANCEL"" FROM EQ_BLOCK WHERE EQ_CODE = @Equipment AND EQ_BLOCK_DATE BETWEEN @FromDate AND @ToDate",
                             New NpgsqlParameter("Equipment", sEquipment), New NpgsqlParameter("FromDate", dtFrom), New NpgsqlParameter("ToDate", dtTo))
        End Function

        ''' <summary>
        ''' sCriteria is the whole WHERE condition and must be a non-empty SQL condition.
        ''' </summary>
        Public Function GetBlockDatatable(ByVal sCriteria As String) As DataTable
            ' The block's date plus its end time is formatted on a 12-hour clock; for example,
            ' 2013-02-18 and 10:00 give 18/02/2013 10:00:00 AM.
            Return FillTable("SELECT REMARKS AS ""REMARKS"", to_char(EQ_BLOCK_DATE + EQ_BLOCKTOTIME, 'DD/MM/YYYY HH12:MI:SS AM') AS ""EQ_BLOCKTOTIME"" " &
                             "FROM EQ_BLOCK WHERE " & sCriteria)
        End Function

        ''' <summary>Stores a new block and returns its EQ_BLOCK_NO; on failure, logs it and returns its message.</summary>
        Public Function CreateBlockAppnmnt(ByVal objBlock As Domain.RadiologyAppomntDTO) As Object
            ' The result is either the new block number or an error message string, so callers
            ' must check which kind they got.
            Try
                ' RETURNING makes the INSERT yield one row, which the adapter fills, so
                ' Rows(0).Item(0) is the new EQ_BLOCK_NO. The ::time cast keeps only the time of
                ' day of the DateTime values, and the Char flag is sent as a one-character string.
                Return FillTable("INSERT INTO EQ_BLOCK (EQ_CODE, EQ_TYPE_CODE, EQ_BLOCK_DATE, EQ_BLOCKFROMTIME, EQ_BLOCKTOTIME, REMARKS, USER_CODE, BLOCK_CANCEL) " &
                                 "VALUES (@Equipment, @TypeCode, @BlockDate::date, @FromTime::time, @ToTime::time, @Remarks, @UserCode, @Cancel) RETURNING EQ_BLOCK_NO",
                                 New NpgsqlParameter("Equipment", objBlock.EQ_Code), New NpgsqlParameter("TypeCode", objBlock.EQ_TypeCode),
                                 New NpgsqlParameter("BlockDate", objBlock.EQBLK_Date), New NpgsqlParameter("FromTime", objBlock.EQBLK_FrmTime),
                                 New NpgsqlParameter("ToTime", objBlock.EQBLK_ToTime), New NpgsqlParameter("Remarks", objBlock.EQBLK_Remarks),
                                 New NpgsqlParameter("UserCode", objBlock.EQBLK_User), New NpgsqlParameter("Cancel", CStr(objBlock.EQBLK_Cancel))).Rows(0).Item(0)
            Catch ex As Exception
                ' A failed insert, such as a remark longer than the column allows, is logged under
                ' the block's user with an empty form name.
                Dim objGenFun As New GenFunction
                objGenFun.AddToLogFile("Method : CreateBlockAppnmnt , Exception: " & ex.Message, ex, objBlock.EQBLK_User, "")
                ' The message goes back to the caller; the tests see it shown on the page.
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Only the flag changes and the row stays, so readers must filter on BLOCK_CANCEL. A block
        ''' number that matches no row updates nothing and raises nothing.
        ''' </summary>
        Public Sub CancelBlockApp(ByVal objBlock As Domain.RadiologyAppomntDTO)
            ' The adapter's Fill runs the UPDATE, and the empty table it returns is discarded.
            FillTable("UPDATE EQ_BLOCK SET BLOCK_CANCEL = @Cancel WHERE EQ_BLOCK_NO = @BlockNo",
                      New NpgsqlParameter("Cancel", CStr(objBlock.EQBLK_Cancel)), New NpgsqlParameter("BlockNo", objBlock.EQBLK_No))
        End Sub

        ''' <summary>
        ''' Every statement, including INSERT and UPDATE, runs through the adapter's select command
        ''' on a new connection built from the CAS connection string.
        ''' </summary>
        Private Function FillTable(ByVal sSql As String, ByVal ParamArray arrParams() As NpgsqlParameter) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("CAS").ConnectionString),
                  da As New NpgsqlDataAdapter(sSql, con)
                ' Parameters bind by name to the @ placeholders in sSql.
                da.SelectCommand.Parameters.AddRange(arrParams)
                ' Fill opens the closed connection itself and closes it again when it finishes.
                da.Fill(dt)
            End Using
            ' The table is disconnected, so it stays usable after Using disposes the connection.
            Return dt
        End Function
    End Class
End Namespace
