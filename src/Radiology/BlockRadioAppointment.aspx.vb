Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web.UI

Partial Public Class BlockRadioAppointment
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' An absent or empty session user code has length 0, so the request is sent to the error
        ' page. Response.Redirect ends the response by default, so the rest of the handler does
        ' not run.
        If Len(Session("UserCode")) <= 0 Then
            Response.Redirect("ErrorForm.aspx?Message=Session Expired.")
        End If

        ' The form is filled only on the first request. On postbacks the labels, the hidden fields
        ' and the end-time list come back from view state, and the save handler reads them from
        ' there.
        If Not IsPostBack Then
            Dim objDoctorDto As DoctorDto = New DoctorDto
            Dim appDetails As AppBlockDto = New AppBlockDto
            Dim CssdBLL As CssdBLL = New CssdBLL
            Dim objScheduleDto As ScheduleDto = New ScheduleDto
            Dim objScheduleBll As ScheduleBLL = New ScheduleBLL()
            Dim dtAppBlockDetails As DataTable = New DataTable
            Dim dtspld As DataTable = New DataTable()
            Dim objSplCodeBll As SpecialityBLL = New SpecialityBLL()
            Dim objAppBlkBll As AppBlockBLL = New AppBlockBLL
            Dim objCriteria As Criteria = New Criteria
            Dim objSalutaionBll As SalutationBLL = New SalutationBLL()
            Dim objGenFun As GenFunction = New GenFunction
            cmbSlotTimeTo.Items.Clear()
            ' The query value "Time" has the form "start-end", for example "09:00-09:15". Only the
            ' part before the dash is used as the block start. A value with no dash makes
            ' eqptime(1) throw.
            Dim eqptime() As String = Request.Item("Time").Trim.Split("-"c)
            Dim sStartTimeFrm As String = eqptime(0)
            Dim sEndTime As String = eqptime(1)
            ' The equipment lookup must return at least one row, because EQ_NAME and EQ_TYPE_CODE
            ' are read from row 0 with no check.
            dtAppBlockDetails = CssdBLL.RetrieveEquipDt(Request.Item("Equipment").Trim)
            lblAppDate.InnerText = Request.Item("Date")
            lblAppStartTime.InnerText = sStartTimeFrm
            lblAppDocName.InnerText = StrConv(CStr(dtAppBlockDetails.Rows(0).Item("EQ_NAME")), VbStrConv.ProperCase)
            ' The equipment type code is kept in a hidden field so the save postback can copy it
            ' into the block record without looking up the equipment again.
            HidEQTypeCode.Value = CStr(dtAppBlockDetails.Rows(0).Item("EQ_TYPE_CODE"))
            lblAppDuration.InnerHtml = ""
            txtAE.Value = Request.Item("AE")

            ' AE selects the mode. "B" offers free end times for a new block. "U" loads an
            ' existing block so it can be released. The button caption set here is what
            ' btnSaveAppointment_ServerClick later tests to choose between creating and
            ' cancelling.
            If txtAE.Value = "B" Then
                txtRemarks.Value = ""
                txtAPBLK_NO.Value = ""
                btnSaveAppointment.InnerText = "Block Slot"
                cmbSlotTimeTo.Enabled = True
                objCriteria.Clear()
                objCriteria.Add("ScheduleCode", "=", Request.Item("Schedule"), "")

                FillFreeSlots(Request.Item("Date"), Request.Item("Equipment"), sStartTimeFrm, Request.Item("AE"))
            ElseIf txtAE.Value = "U" Then
                ' Single quotes in the serial are doubled so the value stays inside the quoted
                ' criteria literal.
                Dim sCriteria As String = "EQ_BLOCK_NO ='" & Replace(Request.Item("AppSerial"), "'", "''") & "'"

                dtAppBlockDetails = CssdBLL.GetBlockDatatable(sCriteria)
                txtRemarks.Value = CStr(IIf(IsDBNull(dtAppBlockDetails.Rows(0).Item("REMARKS")), "", dtAppBlockDetails.Rows(0).Item("REMARKS").ToString.Trim))
                txtAPBLK_NO.Value = Request.Item("AppSerial")
                btnSaveAppointment.InnerText = "Unblock Slot"

                ' CLng throws on a non-numeric AppSerial, and Page_Load has no handler for that.
                FillFreeSlots(Request.Item("Date"), Request.Item("Equipment"), sStartTimeFrm, Request.Item("AE"), CLng(Request.Item("AppSerial")))
                Dim ToTime As DateTime
                ' The stored block end time is parsed with the pattern "dd/MM/yyyy hh:mm:ss tt".
                ' It then replaces whatever FillFreeSlots listed and is shown as the only,
                ' disabled choice, so an unblock always keeps the block's original range.
                objGenFun.ConvertToDate(CStr(dtAppBlockDetails.Rows(0).Item("EQ_BLOCKTOTIME")), ToTime, "dd/MM/yyyy hh:mm:ss tt")
                cmbSlotTimeTo.Items.Clear()
                cmbSlotTimeTo.Items.Add(ToTime.ToString("HH:mm"))
                cmbSlotTimeTo.Enabled = False
            End If

            ' The duration is shown only when the list has a selection. For example, a start of
            ' 09:00 and a selected end of 09:45 gives DateDiff = 45, so the label reads "45
            ' Minutes".
            If cmbSlotTimeTo.SelectedIndex >= 0 Then

                Dim FromTime As DateTime
                Dim Totime As DateTime

                objGenFun.ConvertToTime(sStartTimeFrm, FromTime, "HH:mm")
                objGenFun.ConvertToTime(cmbSlotTimeTo.SelectedItem.ToString, Totime, "HH:mm")

                lblAppDuration.InnerHtml = DateDiff(DateInterval.Minute, FromTime, Totime) & " Minutes"
            End If

            txtRemarks.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Fills cmbSlotTimeTo with the end times a block starting at sStartTime may use. It walks the
    ''' equipment's schedule for the day in slot-length steps and skips breaks, active blocks and
    ''' active bookings. The first occupied step after the start ends the list. Its return value is
    ''' not used by Page_Load.
    ''' </summary>
    Private Function FillFreeSlots(ByVal sDate As String, _
                                     ByVal sEquipment As String, _
                                       ByVal sStartTime As String, _
                                        ByVal sMode As String, _
                                        Optional ByVal nAppSerial As Long = 0) As System.Collections.IEnumerable
        Dim objGenFun As GenFunction = New GenFunction
        Dim objSchedule As ScheduleBLL = New ScheduleBLL
        Dim objCssdBll As CssdBLL = New CssdBLL
        Dim objAppBll As AppointmentBLL = New AppointmentBLL
        Dim dtSchedule As DataTable = New DataTable()
        Dim dtMachApp As DataTable = New DataTable()
        Dim dtAppSlotBlocking As DataTable = New DataTable()
        Dim dtSlotBlock As DataTable = New DataTable()
        Dim objAppBlkBll As AppBlockBLL = New AppBlockBLL()
        Dim dtTimeSlot As DataTable = New DataTable()
        Dim bIsCurrTimeLtAppTime As Boolean
        Dim bEndTimeReached As Boolean
        Dim AppDate As Date
        Dim sCriteria As String
        Dim dr As DataRow
        Try


            ' Only the first five characters, "HH:mm", are kept. A shorter value throws and is
            ' logged by the Catch below.
            sStartTime = sStartTime.Substring(0, 5)
            ' An empty date or one that does not parse as dd/MM/yyyy falls back to today, so the
            ' slot search still runs.
            If sDate = "" Then
                AppDate = Date.Today
            ElseIf objGenFun.ConvertToDate(sDate, AppDate, "dd/MM/yyyy") = False Then
                AppDate = Date.Today
            End If

            Dim FreeSlotDuration As Integer
            Dim alFreeSlots As New List(Of String)
            cmbSlotTimeTo.Items.Clear()


            ' The schedule, the bookings and the block entries are all fetched for the single day
            ' AppDate. Both bounds are the same date.
            dtSchedule = objCssdBll.GetScheduleForMachine(sEquipment, AppDate, AppDate, CStr(Session("HoCode")))
            dtMachApp = objCssdBll.GetAppointmentForMachine(sEquipment, AppDate, AppDate, "")
            dtAppSlotBlocking = objCssdBll.GetAppSlotBlockingForMachine(sEquipment, AppDate, AppDate)

            ' bEndTimeReached and bIsCurrTimeLtAppTime are declared outside this loop. Once the
            ' start is reached in one schedule row, the following rows keep adding end times until
            ' a stop.
            For Each dr In dtSchedule.Rows
                Dim sFilter As String
                Dim ScheduleTime As Date
                ScheduleTime = CDate(dr("FromTime"))
                ' Each step tests the time ScheduleTime, starting at FromTime and advancing by
                ' SlotDuation minutes, up to and including ToTime.
                While ScheduleTime <= dr("ToTime")
                    sFilter = ""
                    If dr("ISBREAK") = "Y" Then

                        ' A step inside the break window counts as occupied. It ends the search
                        ' only if the start has already been passed. Before that it is simply
                        ' skipped.
                        If ScheduleTime >= dr("BreakStartTime") And ScheduleTime < dr("BreakEndTime") Then
                            If bEndTimeReached Then
                                bIsCurrTimeLtAppTime = True
                                Exit While
                            End If
                        Else
                            'for stype slot blocking

                            sFilter = Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                            ' Times are compared as HHmm numbers. For example, 09:30 becomes 930,
                            ' and the filter reads "930 >= [ApBk_AppNFrom] and 930 < [ApBk_AppNTo]
                            ' and [BLOCK_CANCEL]='N'". The step is inside a block when its start
                            ' is at or after the block's start and before its end.
                            sFilter = sFilter & Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " < [ApBk_AppNTo] "
                            sFilter = sFilter & " and [BLOCK_CANCEL]='N' "
                            Dim appBlkSlotrows() As DataRow = dtAppSlotBlocking.Select(sFilter)
                            If appBlkSlotrows.Count > 0 Then
                                If bEndTimeReached Then
                                    bIsCurrTimeLtAppTime = True
                                    Exit While
                                End If
                            Else

                                ' If no block covers the step, it is checked against bookings for
                                ' this equipment that are not cancelled, using the same half-open
                                ' range.
                                sFilter = "[EQ_CODE]='" & sEquipment & "' and "
                                sFilter = sFilter & Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                sFilter = sFilter & Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " < [ApBk_AppNTo] "
                                sFilter = sFilter & " and [BOOK_CANCEL]='N' "
                                Dim appointmrows() As DataRow = dtMachApp.Select(sFilter)
                                If appointmrows.Count > 0 Then
                                    If bEndTimeReached Then
                                        bIsCurrTimeLtAppTime = True
                                        Exit While
                                    End If
                                Else
                                    ' The first free step at or after the requested start marks
                                    ' the start as reached. That step itself is not listed,
                                    ' because the check below requires a strictly later time.
                                    ' Trace with a 15-minute slot, a start of 09:00 and a booking
                                    ' from 930 to 1000: 09:00 sets the flag, 09:15 is added, and
                                    ' 09:30 is occupied, which exits the loop. The list is then
                                    ' just "09:15".
                                    If Val(Replace(sStartTime, ":", "")) <= Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) Then
                                        bEndTimeReached = True
                                    End If
                                    If bEndTimeReached Then
                                        If Val(Replace(sStartTime, ":", "")) < Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) Then
                                            cmbSlotTimeTo.Items.Add(ScheduleTime.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'for stype slot blocking

                        sFilter = Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                        ' This branch handles schedule rows without a break and applies the same
                        ' block, then booking, checks as above.
                        sFilter = sFilter & Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " < [ApBk_AppNTo] "
                        sFilter = sFilter & " and [BLOCK_CANCEL]='N' "
                        Dim appBlkSlotrows() As DataRow = dtAppSlotBlocking.Select(sFilter)
                        If appBlkSlotrows.Count > 0 Then
                            If bEndTimeReached Then
                                bIsCurrTimeLtAppTime = True
                                Exit While
                            End If
                        Else

                            sFilter = "[EQ_CODE]='" & sEquipment & "' and "
                            sFilter = sFilter & Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                            sFilter = sFilter & Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " < [ApBk_AppNTo] "
                            sFilter = sFilter & " and [BOOK_CANCEL]='N' "
                            Dim appointmrows() As DataRow = dtMachApp.Select(sFilter)
                            If appointmrows.Count > 0 Then
                                If bEndTimeReached Then
                                    bIsCurrTimeLtAppTime = True
                                    Exit While
                                End If
                            Else
                                If Val(Replace(sStartTime, ":", "")) <= Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) Then
                                    bEndTimeReached = True
                                End If
                                If bEndTimeReached Then
                                    If Val(Replace(sStartTime, ":", "")) < Val(ScheduleTime.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) Then
                                        cmbSlotTimeTo.Items.Add(ScheduleTime.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture))
                                    End If
                                End If
                            End If
                        End If

                    End If
                    ' The step length comes from the schedule row. A value of 0 would leave
                    ' ScheduleTime unchanged and the loop would never end.
                    FreeSlotDuration = CInt(dr("SlotDuation"))
                    ScheduleTime = ScheduleTime.AddMinutes(FreeSlotDuration)
                    ' With a single schedule row, stepping past ToTime also counts as a stop, so
                    ' the For loop ends after this row. With several rows the search carries on
                    ' into the next row.
                    If ScheduleTime > dr("ToTime") And dtSchedule.Rows.Count = 1 Then
                        bIsCurrTimeLtAppTime = True
                    End If
                End While
                ' Normal loop exit leaves ScheduleTime past ToTime. Equality holds only when the
                ' loop was left on an occupied step that falls exactly at ToTime, and that
                ' boundary is then offered as an end time.
                If ScheduleTime = dr("ToTime") Then
                    cmbSlotTimeTo.Items.Add(ScheduleTime.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture))
                End If
                If bIsCurrTimeLtAppTime Then
                    ' When the search stops with nothing listed, the stopping time is added so the
                    ' list always has an entry and a selection.
                    If cmbSlotTimeTo.Items.Count = 0 Then
                        cmbSlotTimeTo.Items.Add(ScheduleTime.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture))
                    End If
                    Exit For
                End If
            Next

            Return alFreeSlots
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On failure the function returns a message string instead of a list. The exception
            ' has already been logged.
            Return "Failed to Display FillFreeSlots."
        End Try
    End Function



    ''' <summary>
    ''' Recomputes the duration label when another end time is chosen, using the start from the
    ''' query string, the same as the first load. Unlike Page_Load, the "Time" value is not trimmed
    ''' here.
    ''' </summary>
    Protected Sub cmbSlotTimeTo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSlotTimeTo.SelectedIndexChanged
        Dim objGen As GenFunction = New GenFunction()
        Try
            If cmbSlotTimeTo.SelectedIndex >= 0 Then
                Dim eqptime() As String = Request.Item("Time").Split("-"c)
                Dim sStartTime As String = eqptime(0)
                Dim FromTime As DateTime
                Dim Totime As DateTime
                objGen.ConvertToTime(sStartTime, FromTime, "HH:mm")
                objGen.ConvertToTime(cmbSlotTimeTo.SelectedItem.ToString, Totime, "HH:mm")
                lblAppDuration.InnerHtml = DateDiff(DateInterval.Minute, FromTime, Totime) & " Minutes"
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Saves the choice. The button caption set in Page_Load decides whether a new block is created
    ''' or an existing one is cancelled.
    ''' </summary>
    Protected Sub btnSaveAppointment_ServerClick(sender As Object, e As EventArgs) Handles btnSaveAppointment.ServerClick
        Dim objCssd As New CssdBLL()
        Dim objAppointment As RadiologyAppomntDTO = New RadiologyAppomntDTO()
        Dim oGenFun As New GenFunction()

        Try

            ' A reason is required for both block and unblock. Without one, nothing is saved.
            If txtRemarks.Value.Trim().Length = 0 Then
                ShowMessage("Reason should be Given.")
                txtRemarks.Focus()
                Exit Sub
            End If

            ' The button is disabled while the save runs and re-enabled on every path below,
            ' whether the save succeeds, fails or throws.
            btnSaveAppointment.Disabled = True

            Dim ApntDate As Date
            Dim ApntTimeTo As DateTime
            Dim ApntTimeFrom As DateTime

            ' The date and times come from the labels and the list filled in Page_Load, not from
            ' the query string. An empty list would make SelectedItem Nothing, which throws and is
            ' caught below.
            oGenFun.ConvertToDate(lblAppDate.InnerText, ApntDate, "dd/MM/yyyy")
            oGenFun.ConvertToTime(lblAppStartTime.InnerText, ApntTimeFrom, "HH:mm")
            oGenFun.ConvertToTime(cmbSlotTimeTo.SelectedItem.ToString(), ApntTimeTo, "HH:mm")


            objAppointment.EQBLK_Remarks = txtRemarks.Value.Trim
            objAppointment.EQBLK_Date = ApntDate
            objAppointment.EQBLK_FrmTime = ApntTimeFrom
            objAppointment.EQBLK_ToTime = ApntTimeTo


            ' A new block is stored with cancel flag "N". Unblocking sends "Y" together with the
            ' block number.
            If btnSaveAppointment.InnerText.ToUpper = "BLOCK SLOT" Then
                objAppointment.EQBLK_Cancel = "N"c
            Else
                objAppointment.EQBLK_Cancel = "Y"c
            End If
            objAppointment.EQBLK_User = CStr(Session("UserCode"))
            objAppointment.EQ_Code = Request.Item("Equipment")
            objAppointment.EQ_TypeCode = HidEQTypeCode.Value.Trim

            Dim sMsg As Object

            If btnSaveAppointment.InnerText.ToUpper = "BLOCK SLOT" Then
                sMsg = objCssd.CreateBlockAppnmnt(objAppointment)
                ' CreateBlockAppnmnt returns Object. A String result is treated as an error
                ' message to show, and any other result means success, so the parent page's dialog
                ' is closed.
                If TypeOf sMsg Is String Then
                    btnSaveAppointment.Disabled = False
                    ShowMessage(sMsg.ToString)
                Else
                    btnSaveAppointment.Disabled = False
                    RunScript("window.parent.$('#AppointmentDiv').dialog('close');")
                End If

            Else
                ' The block number stored during the "U" load is converted with CInt. A
                ' non-numeric value throws and is shown through the Catch.
                objAppointment.EQBLK_No = CInt(txtAPBLK_NO.Value)
                objCssd.CancelBlockApp(objAppointment)
                btnSaveAppointment.Disabled = False
                RunScript("window.parent.$('#AppointmentDiv').dialog('close');")
            End If
        Catch ex As Exception
            oGenFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            btnSaveAppointment.Disabled = False
            ShowMessage(ex.Message)
        End Try
    End Sub


    Private Sub RunScript(ByVal Script As String)
        ' Every call uses the fixed key "Message". ScriptManager ignores a second registration
        ' with the same type and key, so only the first script in one request runs.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "Message", Script, True)
    End Sub

    ''' <summary>
    ''' Shows sMessage in the page's message area and, by default, fades it out after 6 seconds.
    ''' </summary>
    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        ' JavaScriptStringEncode escapes quotes and line breaks so the text cannot break out of
        ' the single-quoted script literal.
        Dim scriptStr As String = "$('#divMessage').html('" & System.Web.HttpUtility.JavaScriptStringEncode(sMessage) & "');" + _
                                            "$('#divMessage').show();"
        If bAutoHide Then
            scriptStr = scriptStr + "$('#divMessage').delay(6000).fadeOut('slow');"
        End If
        ' The key is the current time to the second, so messages in different seconds get
        ' different keys. Two messages in the same second share a key, and only the first is
        ' registered.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss"), scriptStr, True)
    End Sub
End Class
