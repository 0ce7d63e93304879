Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

Partial Class CSSD_BlockCssdSlot
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs only on the first request; later postbacks keep the control state set here. Len of
        ' a missing session value is 0, so an absent UserCode also sends the user to the error
        ' page.
        If Len(Session("UserCode")) <= 0 Then
            Response.Redirect("ErrorForm.aspx?Message=Session Expired.")
        End If
        If Not IsPostBack Then
            Dim objDoctorDto As New DoctorDto()
            Dim objAppBlockDto As New AppBlockDto()
            Dim objCssdBll As New CssdBLL()
            Dim objscheduledto As New ScheduleDto()
            Dim objschedulebll As New ScheduleBLL()
            Dim objDataTable As New DataTable()
            Dim ObjDataTable_Slot As New DataTable()
            Dim objSpecialityBll As New SpecialityBLL()
            Dim objAppointmentBll As New AppBlockBLL()
            Dim objCriteria As New Criteria()
            Dim objSalutationBll As New SalutationBLL()
            Dim objGenfun As New GenFunction()

            Dim sFromTime, sToTime, sCriteria As String
            Dim arrTime() As String
            Dim dtFrom, dtTo As Date
            Dim sBegin As String
            Dim dtBlockTo As Date
            Dim objRet As Object = Nothing

            cmbSlotTimeTo.Items.Clear()

            ' Time must have the form "from-to" with a hyphen; without one, arrTime(1) throws.
            ' Only the part before the hyphen is used as the start.
            sBegin = Request("Time").Trim
            arrTime = sBegin.Split("-"c)
            sFromTime = arrTime(0)
            sToTime = arrTime(1)

            ' Rows(0) is read without a count check, so the Equipment code must match at least one
            ' row. The type code is kept in a hidden field because the save handler needs it on
            ' postback.
            objDataTable = objCssdBll.RetrieveEquipDt(Request("Equipment").Trim())

            lblAppDate.InnerText = Request("Date")
            lblAppStartTime.InnerText = sFromTime
            lblAppDocName.InnerHtml = StrConv(objDataTable.Rows(0)("EQ_NAME"), VbStrConv.ProperCase)
            HidEQTypeCode.Value = objDataTable.Rows(0)("EQ_TYPE_CODE")
            lblAppDuration.InnerHtml = ""
            txtAE.Value = Request("AE")

            ' AE "B" starts a new block and "U" opens an existing one to release it. The button
            ' caption set in each branch later tells btnSaveAppointment_ServerClick which action
            ' to take.
            If txtAE.Value = "B" Then
                txtRemarks.Value = ""
                txtAPBLK_NO.Value = ""
                btnSaveAppointment.Value = "Block Slot"
                cmbSlotTimeTo.Enabled = True
                objCriteria.Clear()
                objCriteria.Add("ScheduleCode", "=", Request("Schedule"), "")
                ' FillFreeSlots adds the end times straight into cmbSlotTimeTo. Its return value
                ' matters here only when it is a String, which carries an error message.
                objRet = FillFreeSlots(Request("Date"), Request("Equipment"), sFromTime, Request("AE"))

            ElseIf txtAE.Value = "U" Then
                ' Single quotes in AppSerial are doubled so the value stays one literal inside the
                ' filter expression.
                sCriteria = "EQ_BLOCK_NO ='" + Replace(Request("AppSerial"), "'", "''") + "'"
                objDataTable = objCssdBll.GetBlockDatatable(sCriteria)
                txtRemarks.Value = IIf(IsDBNull(objDataTable.Rows(0)("REMARKS")) = True, "", objDataTable.Rows(0)("REMARKS").ToString.Trim())
                txtAPBLK_NO.Value = Request("AppSerial")
                btnSaveAppointment.Value = "Unblock Slot"
                ' The stored end time is read with a 12-hour pattern and shown in 24-hour form.
                ' For example, "... 02:30:00 PM" becomes "14:30". That single item is locked in,
                ' so the released range is the one on record.
                Call objGenfun.ConvertToDate(objDataTable.Rows(0)("EQ_BLOCKTOTIME"), dtBlockTo, "dd/MM/yyyy hh:mm:ss tt")
                cmbSlotTimeTo.Items.Add(dtBlockTo.ToString("HH:mm"))
                cmbSlotTimeTo.Enabled = False
                objRet = FillFreeSlots(Request("Date"), Request("Equipment"), sFromTime, Request("AE"), Request("AppSerial"))
            End If
            ' Passing False keeps the error on screen instead of fading it out.
            If TypeOf objRet Is String Then
                ShowMessage(objRet.ToString(), False)
            End If

            ' Shows the length of the range in minutes when an end time is selected. For example,
            ' 09:00 to 09:45 gives "45 Minutes".
            If cmbSlotTimeTo.SelectedIndex >= 0 Then
                Call objGenfun.ConvertToTime(sFromTime, dtFrom, "HH:mm")
                Call objGenfun.ConvertToTime(cmbSlotTimeTo.SelectedItem.ToString(), dtTo, "HH:mm")
                lblAppDuration.InnerHtml = DateDiff(DateInterval.Minute, dtFrom, dtTo) & " Minutes"
            End If
            txtRemarks.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Walks each of the machine's schedule rows for one day in steps of SlotDuation minutes. It
    ''' skips breaks, blocked slots and booked cycles until it reaches the first free slot at or
    ''' after sStartTime. From there it adds each later free slot as a possible end time. It stops
    ''' at the first break, block or booking after that point. Returns a String only when an
    ''' exception is caught.
    ''' </summary>
    Private Function FillFreeSlots(ByVal sDate As String, ByVal sEquipment As String, ByVal sStartTime As String, ByVal sMode As String, Optional ByVal nAppSerial As Long = 0) As IEnumerable
        Dim objGenFun As GenFunction = New GenFunction()
        Dim objschedulebll As New ScheduleBLL()
        Dim objCssdBll As New CssdBLL()
        Dim objAppBll As New AppointmentBLL()
        Dim objScheduleDt As New DataTable()
        Dim objCycleDt As New DataTable()
        Dim ObjBlockBLL As New AppBlockBLL()
        Dim objBlockDt As New DataTable()
        Dim dtServerdate As Date
        Dim dtFrom As Date
        Dim sSelection As String
        Dim nCount As Integer
        Dim bFound As Boolean
        Dim bEndLoop As Boolean
        Dim arrTimes As New List(Of String)()
        Dim dRow As DataRow
        Dim objCycleRows As DataRow()
        Dim objBlockRows As DataRow()

        Try
            ' Keeps only the "HH:mm" part, so the start must be at least 5 characters long.
            sStartTime = sStartTime.Substring(0, 5)

            ' An empty date or one that does not parse as dd/MM/yyyy falls back to today.
            If sDate = "" Then
                dtServerdate = Date.Today
            Else
                If Not objGenFun.ConvertToDate(sDate, dtServerdate, "dd/MM/yyyy") Then
                    dtServerdate = Date.Today
                End If
            End If

            objScheduleDt = objCssdBll.GetScheduleForMachine(sEquipment, dtServerdate, dtServerdate, Session("HoCode"))
            objCycleDt = objCssdBll.GetAppointmentForCSSDMachine(sEquipment, dtServerdate, dtServerdate)
            objBlockDt = objCssdBll.GetAppSlotBlockingForMachine(sEquipment, dtServerdate, dtServerdate)

            ' bFound and bEndLoop are not reset per row, so a free run that begins in one schedule
            ' row carries on into the next one.
            For Each dRow In objScheduleDt.Rows
                dtFrom = dRow("FromTime")

                While (dtFrom <= dRow("ToTime"))
                    sSelection = ""

                    ' Before the start slot is found, break slots are passed over. After it is
                    ' found, a break ends the run.
                    If (dtFrom >= dRow("BreakStartTime") And dtFrom < dRow("BreakEndTime")) Then    '- Is under break period
                        If bFound Then      '- Terminate existing search because it's under break pariod
                            bEndLoop = True
                            Exit While
                        End If
                    Else                        '- Check if it's booked slot
                        ' Times are compared as HHmm numbers, so 09:30 becomes 930. A block covers
                        ' a slot when its from value is at or below the slot time and its to value
                        ' is above it. Cancelled blocks are ignored.
                        sSelection = Val(dtFrom.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                        sSelection = sSelection & Val(dtFrom.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " < [ApBk_AppNTo] "
                        sSelection = sSelection + " and [BLOCK_CANCEL]='N' "

                        objBlockRows = objBlockDt.Select(sSelection)

                        ' A blocked slot ends the search only once the start slot has been found;
                        ' earlier blocked slots are simply skipped.
                        If objBlockRows.Count > 0 Then        '- If found the slot is blocked already, terminate search if beyond starting time
                            If bFound Then
                                bEndLoop = True
                                Exit While
                            End If
                        Else                            '- Check if it's booked slot
                            ' Booked cycles are checked only for this equipment, and cancelled
                            ' cycles are ignored.
                            sSelection = "[EQ_CODE]='" + Replace(sEquipment, "'", "''") + "' and "
                            sSelection = sSelection & Val(dtFrom.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                            sSelection = sSelection & Val(dtFrom.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " < [ApBk_AppNTo] "
                            sSelection = sSelection + " and [CSC_CANCELLED]='N' "

                            objCycleRows = objCycleDt.Select(sSelection)

                            If objCycleRows.Count > 0 Then    '- If found already booked, terminate search if beyond starting time
                                If bFound Then
                                    bEndLoop = True
                                    Exit While
                                End If
                            Else                            '- Found the free slot
                                ' The first free slot at or after the start sets bFound, and only
                                ' strictly later free slots are offered as end times. For example,
                                ' with start 09:00 and 15-minute slots, if 09:00 and 09:15 are
                                ' free and 09:30 is booked, the list gets 09:15 only.
                                If (Val(Replace(sStartTime, ":", "")) <= Val(dtFrom.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture))) Then
                                    bFound = True
                                End If

                                If bFound Then
                                    If (Val(Replace(sStartTime, ":", "")) < Val(dtFrom.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture))) Then
                                        cmbSlotTimeTo.Items.Add(dtFrom.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture))
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' SlotDuation is read per row, so each schedule row can use its own step.
                    nCount = dRow("SlotDuation")
                    dtFrom = dtFrom.AddMinutes(nCount)
                End While

                ' A normal exit leaves dtFrom past ToTime. This match therefore happens only when
                ' the loop stopped early on a slot starting exactly at ToTime, and that time is
                ' then offered.
                If dtFrom = dRow("ToTime") Then
                    cmbSlotTimeTo.Items.Add(dtFrom.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture))
                End If


                ' If the run ended before any end time was added, the stopping slot's time is
                ' offered. For example, start 09:00 is free and 09:15 is booked, so the list gets
                ' 09:15. Exit For skips the remaining schedule rows.
                If bEndLoop Then
                    If cmbSlotTimeTo.Items.Count = 0 Then
                        cmbSlotTimeTo.Items.Add(dtFrom.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture))
                    End If

                    Exit For
                End If
            Next

            Return arrTimes
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The String return is the signal Page_Load checks to show an error.
            Return "Failed to Display FillFreeSlots."
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the duration label from the first five characters of the Time query value and the
    ''' newly chosen end time.
    ''' </summary>
    Protected Sub cmbSlotTimeTo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSlotTimeTo.SelectedIndexChanged
        Dim objGenFun As New GenFunction()
        Dim dtTo, dtFrom As Date
        Dim sFromTime As String

        Try
            If cmbSlotTimeTo.SelectedIndex >= 0 Then
                sFromTime = Request("Time").Trim.Substring(0, 5)
                Call objGenFun.ConvertToTime(sFromTime, dtFrom, "HH:mm")
                Call objGenFun.ConvertToTime(cmbSlotTimeTo.SelectedItem.ToString(), dtTo, "HH:mm")
                lblAppDuration.InnerHtml = DateDiff(DateInterval.Minute, dtFrom, dtTo) & " Minutes"
            End If
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Needs a reason before saving. It then builds one DTO from the labels, the chosen end time,
    ''' the session user and the equipment. Depending on the button caption, it either creates a
    ''' block or cancels the existing one, and it closes the parent dialog on success.
    ''' </summary>
    Protected Sub btnSaveAppointment_ServerClick(sender As Object, e As EventArgs) Handles btnSaveAppointment.ServerClick
        Dim ObjCssdBll As New CssdBLL()
        Dim objRadiologyAppomntDto As New RadiologyAppomntDTO
        Dim objRet As Object
        Dim objgenfun As New GenFunction()
        Dim BDate, dtEndTime, dtStartTime As Date

        Try
            If txtRemarks.Value.Trim.Length = 0 Then
                ShowMessage("Reason should be Given.")
                txtRemarks.Focus()
                Exit Sub
            End If

            ' The button is disabled while the request runs and is enabled again on every exit
            ' path after this point.
            btnSaveAppointment.Disabled = True
            ' The labels filled in Page_Load are parsed back, so the date label must stay in
            ' dd/MM/yyyy form.
            objgenfun.ConvertToDate(lblAppDate.InnerText, BDate, "dd/MM/yyyy")
            objgenfun.ConvertToTime(lblAppStartTime.InnerText, dtStartTime, "HH:mm")
            objgenfun.ConvertToTime(cmbSlotTimeTo.SelectedItem.ToString, dtEndTime, "HH:mm")

            ' Single quotes in the remarks are doubled before the text is passed on to CssdBLL.
            objRadiologyAppomntDto.EQBLK_Remarks = txtRemarks.Value.Trim.Replace("'", "''")
            objRadiologyAppomntDto.EQBLK_Date = BDate
            objRadiologyAppomntDto.EQBLK_FrmTime = dtStartTime
            objRadiologyAppomntDto.EQBLK_ToTime = dtEndTime

            ' EQBLK_Cancel "N" records an active block; "Y" marks the block as cancelled.
            If btnSaveAppointment.Value.ToUpper() = "BLOCK SLOT" Then
                objRadiologyAppomntDto.EQBLK_Cancel = "N"c
            Else
                objRadiologyAppomntDto.EQBLK_Cancel = "Y"c
            End If
            objRadiologyAppomntDto.EQBLK_User = Session("UserCode")
            objRadiologyAppomntDto.EQ_Code = Request("Equipment")
            objRadiologyAppomntDto.EQ_TypeCode = HidEQTypeCode.Value.Trim

            If btnSaveAppointment.Value.ToUpper() = "BLOCK SLOT" Then
                ' A String result is an error message; the dialog stays open so the user can
                ' retry. Any other result closes the jQuery UI dialog in the parent window.
                objRet = ObjCssdBll.CreateBlockAppnmnt(objRadiologyAppomntDto)
                If TypeOf objRet Is String Then
                    ShowMessage(objRet.ToString())
                    btnSaveAppointment.Disabled = False
                Else
                    btnSaveAppointment.Disabled = False
                    RunScript("window.parent.$('#AppointmentDiv').dialog('close');")
                End If
            Else
                ' The block number kept in the hidden field from Page_Load identifies which record
                ' to cancel.
                objRadiologyAppomntDto.EQBLK_No = txtAPBLK_NO.Value
                ObjCssdBll.CancelBlockApp(objRadiologyAppomntDto)
                btnSaveAppointment.Disabled = False
                RunScript("window.parent.$('#AppointmentDiv').dialog('close');")

            End If
        Catch ex As Exception
            objgenfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Shows the raw exception text with the default auto-hide.
            ShowMessage(ex.Message)
            btnSaveAppointment.Disabled = False
        End Try
    End Sub

    Private Sub RunScript(Script As String)
        ' Uses the fixed key "Message", and ScriptManager registers one script per type and key,
        ' so only the first RunScript call in a request takes effect.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "Message", Script, True)
    End Sub

    ''' <summary>
    ''' Writes the JavaScript-encoded text into divMessage and shows it. When bAutoHide is True, the
    ''' message fades out after 6 seconds. The script key is the current time to the second.
    ''' </summary>
    Private Sub ShowMessage(ByVal sMessage As String, Optional bAutoHide As Boolean = True)
        Dim sTemp As String = "$('#divMessage').html('" & HttpUtility.JavaScriptStringEncode(sMessage) & "');" &
            "$('#divMessage').show();"
        If bAutoHide = True Then
            sTemp = sTemp & "$('#divMessage').delay(6000).fadeOut('slow');"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss"), sTemp, True)
    End Sub
End Class
