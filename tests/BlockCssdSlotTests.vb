' Drives the running site (start.sh) as a browser does, on machine AUTO1 of src/App_Data/Cssd.sql,
' each test on a day of its own in January 2030, and reads the rows through MySqlConnector.
Public Class BlockCssdSlotTests
    Private Const Site As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' Web.config is read from beside the test assembly, and the attribute axis yields the
    ''' connectionString of the first add element under connectionStrings.
    ''' </summary>
    Private Shared ReadOnly sConnection As String = XElement.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Web.config")).<connectionStrings>.<add>.@connectionString
    ''' <summary>
    ''' One client per test instance keeps the session cookie from the sign-in redirect, so Post's
    ''' requests reach the same session that Open started.
    ''' </summary>
    Private ReadOnly objClient As New HttpClient()
    ''' <summary>
    ''' Open sets both and Post reads them, so each Post must follow an Open on the same instance.
    ''' </summary>
    Private sUrl, sPage As String

    ' Empties the day of cycles and blocks and returns it.
    Private Shared Function NewDay(ByVal nDay As Integer) As Date
        Dim dtDay As New Date(2030, 1, nDay)
        ' Clearing both tables for the day lets reruns start empty, and because each test has its
        ' own day, tests never see each other's rows.
        Query("DELETE FROM EQ_BLOCK WHERE BLOCK_DATE = @p0; DELETE FROM CSSD_CYCLE WHERE CSC_DATE = @p0", dtDay)
        Return dtDay
    End Function

    ''' <summary>
    ''' An INSERT yields no result set, so a SELECT after it fills the table's only row.
    ''' </summary>
    Private Shared Function Query(ByVal sSql As String, ByVal ParamArray arrValues() As Object) As DataTable
        Dim objDataTable As New DataTable()
        Using objConnection As New MySqlConnection(sConnection)
            Dim objCommand As New MySqlCommand(sSql, objConnection)
            For nIndex As Integer = 0 To arrValues.Length - 1
                objCommand.Parameters.AddWithValue("@p" & nIndex, arrValues(nIndex))
            Next
            Call New MySqlDataAdapter(objCommand).Fill(objDataTable)
        End Using
        Return objDataTable
    End Function

    ''' <summary>
    ''' sFrom and sTo are "HH:mm" text, and the returned LAST_INSERT_ID is the block number that
    ''' UnblockSlot passes as AppSerial.
    ''' </summary>
    Private Shared Function AddBlock(ByVal dtDay As Date, ByVal sFrom As String, ByVal sTo As String, ByVal sCancel As String) As Integer
        Return CInt(Query("INSERT INTO EQ_BLOCK (EQ_CODE, EQ_TYPE_CODE, BLOCK_DATE, FROM_TIME, TO_TIME, REMARKS, BLOCK_CANCEL, BLOCK_USER) " &
                          "VALUES ('AUTO1', 'STEAM', @p0, @p1, @p2, 'Leak test', @p3, 'TEST'); SELECT LAST_INSERT_ID()", dtDay, sFrom, sTo, sCancel).Rows(0)(0))
    End Function

    ' Books a cycle of AUTO1 from 10:00 to 10:30.
    Private Shared Sub AddCycle(ByVal dtDay As Date, ByVal sCancel As String)
        Query("INSERT INTO CSSD_CYCLE (EQ_CODE, CSC_DATE, FROM_TIME, TO_TIME, CSC_CANCELLED) VALUES ('AUTO1', @p0, '10:00', '10:30', @p1)", dtDay, sCancel)
    End Sub

    ' Signs in through the stand-in, opens the dialog on the day at sTime and returns the offered end times.
    Private Function Open(ByVal dtDay As Date, ByVal sTime As String, ByVal sAE As String, Optional ByVal nAppSerial As Integer = 0, Optional ByVal sHoCode As String = "HO1") As String
        ' Quoted slashes stay literal in any culture, so 1 January 2030 becomes "01/01/2030".
        sUrl = Site & "BlockCssdSlot.aspx?Equipment=AUTO1&Date=" & dtDay.ToString("dd'/'MM'/'yyyy") & "&Time=" & sTime & "&AE=" & sAE & "&AppSerial=" & nAppSerial
        ' The client follows SignIn.axd's redirect, so sPage holds the dialog's HTML. Escaping
        ' ReturnUrl stops its own '&' from splitting the sign-in query.
        sPage = objClient.GetStringAsync(Site & "SignIn.axd?UserCode=TEST&HoCode=" & sHoCode & "&ReturnUrl=" & Uri.EscapeDataString(sUrl)).Result
        ' This takes every option on the page in document order, for example "09:30 10:00 10:30".
        Return String.Join(" ", From objMatch As Match In Regex.Matches(sPage, "<option[^>]*>([^<]*)<") Select objMatch.Groups(1).Value)
    End Function

    ' Posts the form back with its hidden fields, as a click on sTarget does; bAsync as UpdatePanel2's partial postback.
    Private Function Post(ByVal sTarget As String, ByVal sEndTime As String, ByVal sRemarks As String, Optional ByVal bAsync As Boolean = False) As String
        Dim objFields As New Dictionary(Of String, String)
        ' This collects hidden inputs such as the view state; their values arrive HTML-encoded and
        ' are decoded before being posted back.
        For Each objMatch As Match In Regex.Matches(sPage, "<input [^>]*hidden[^>]*>")
            objFields(Regex.Match(objMatch.Value, "name=""([^""]*)").Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(objMatch.Value, "value=""([^""]*)").Groups(1).Value)
        Next
        objFields("__EVENTTARGET") = sTarget
        objFields("cmbSlotTimeTo") = sEndTime
        objFields("txtRemarks") = sRemarks
        Dim objRequest As New HttpRequestMessage(HttpMethod.Post, sUrl)
        ' The ScriptManager2 field, __ASYNCPOST and the X-MicrosoftAjax header together make the
        ' server treat the post as a partial postback of UpdatePanel2.
        If bAsync Then
            objFields("ScriptManager2") = "UpdatePanel2|" & sTarget
            objFields("__ASYNCPOST") = "true"
            objRequest.Headers.Add("X-MicrosoftAjax", "Delta=true")
        End If
        objRequest.Content = New FormUrlEncodedContent(objFields)
        Return objClient.SendAsync(objRequest).Result.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub BlockSlot()
        Dim dtDay As Date = NewDay(1)
        ' On an empty day the 09:00 slot can run on to 09:30, 10:00 or 10:30, stopping before the
        ' break at 11:00.
        Assert.Equal("09:30 10:00 10:30", Open(dtDay, "09:00-09:30", "B"))
        Assert.Contains("30 Minutes", sPage)
        ' Choosing 10:30 as the end turns the duration from 30 into 90 minutes, since 09:00 to
        ' 10:30 is three 30-minute slots.
        Assert.Contains(">90 Minutes<", Post("cmbSlotTimeTo", "10:30", "", True))
        ' The apostrophe shows the reason is stored exactly as typed.
        Assert.Contains("window.parent.$('#AppointmentDiv').dialog('close');", Post("btnSaveAppointment", "10:30", "Door's seal"))
        Dim objRow As DataRow = Query("SELECT * FROM EQ_BLOCK WHERE BLOCK_DATE = @p0", dtDay).Rows.Cast(Of DataRow).Single()
        ' TIME columns come back as TimeSpan, so 09:00 reads "09:00:00".
        Assert.Equal({"09:00:00", "10:30:00", "Door's seal", "N", "TEST"}, {objRow("FROM_TIME").ToString(), objRow("TO_TIME").ToString(), objRow("REMARKS"), objRow("BLOCK_CANCEL"), objRow("BLOCK_USER")})
    End Sub

    <Fact>
    Public Sub BlockWithoutReason()
        Dim dtDay As Date = NewDay(2)
        Open(dtDay, "09:00-09:30", "B")
        ' A reason of only a space counts as none.
        Assert.Contains("Reason should be Given.", Post("btnSaveAppointment", "10:00", " "))
        ' A reason longer than REMARKS fails to store: its message keeps the script whole.
        Assert.Contains("html('Data too long for column \u0027REMARKS\u0027 at row 1');", Post("btnSaveAppointment", "10:00", New String("x"c, 501)))
        ' Neither rejected attempt left a row.
        Assert.Equal(0, Query("SELECT * FROM EQ_BLOCK WHERE BLOCK_DATE = @p0", dtDay).Rows.Count)
    End Sub

    <Fact>
    Public Sub UnblockSlot()
        Dim dtDay As Date = NewDay(3)
        Dim nBlock As Integer = AddBlock(dtDay, "09:00", "10:00", "N")
        AddCycle(dtDay, "N")
        ' The block ends at 10:00, so the unblock dialog offers end times starting at 10:00.
        Assert.StartsWith("10:00", Open(dtDay, "09:00-09:30", "U", nBlock))
        Assert.Contains(">Leak test</textarea>", sPage)
        Assert.Contains("value=""Unblock Slot""", sPage)
        Assert.Contains("dialog('close');", Post("btnSaveAppointment", Nothing, "Leak test"))
        Assert.Equal("Y", Query("SELECT BLOCK_CANCEL FROM EQ_BLOCK WHERE EQ_BLOCK_NO = @p0", nBlock).Rows(0)(0))
        ' Once the block is cancelled, only the 10:00 cycle limits the list, so 09:30 alone is
        ' offered.
        Assert.Equal("09:30", Open(dtDay, "09:00-09:30", "B"))
    End Sub

    <Fact>
    Public Sub NotSignedIn()
        ' A fresh client has no session cookie, so the page redirects, and the client follows that
        ' redirect.
        Dim objResponse As HttpResponseMessage = objClient.GetAsync(Site & "BlockCssdSlot.aspx?Equipment=AUTO1&Date=01/01/2030&Time=09:00-09:30&AE=B").Result
        ' RequestMessage belongs to the last request after redirects, which shows where the user
        ' ended up.
        Assert.EndsWith("/ErrorForm.aspx?Message=Session%20Expired.", objResponse.RequestMessage.RequestUri.AbsoluteUri)
        Assert.Contains(">Session Expired.<", objResponse.Content.ReadAsStringAsync().Result)
    End Sub

    ' A booked cycle, a block and the break at 11:00 each end the free-slot list; a cancelled cycle or block does not.
    <Theory>
    <InlineData(10, False, "N", "09:30")>
    <InlineData(11, False, "Y", "09:30 10:00 10:30")>
    <InlineData(12, True, "N", "09:30")>
    <InlineData(13, True, "Y", "09:30 10:00 10:30")>
    Public Sub FreeSlotsEnd(ByVal nDay As Integer, ByVal bBlock As Boolean, ByVal sCancel As String, ByVal sEndTimes As String)
        Dim dtDay As Date = NewDay(nDay)
        If bBlock Then
            ' The block and the cycle both cover 10:00 to 10:30, so when not cancelled they leave
            ' only 09:30.
            AddBlock(dtDay, "10:00", "10:30", sCancel)
        Else
            AddCycle(dtDay, sCancel)
        End If
        Assert.Equal(sEndTimes, Open(dtDay, "09:00-09:30", "B"))
    End Sub

    ' Only the schedule of the signed-in unit is used, up to its last slot.
    <Fact>
    Public Sub FreeSlotsFollowTheUnitsSchedule()
        Dim dtDay As Date = NewDay(14)
        ' Signed in as unit HO2, the page finds no schedule for AUTO1 and offers no end times; for
        ' HO1 the list runs to 14:00.
        Assert.Equal("", Open(dtDay, "12:00-12:30", "B", 0, "HO2"))
        Assert.Equal("12:30 13:00 13:30 14:00", Open(dtDay, "12:00-12:30", "B"))
    End Sub
End Class
