Namespace Cylaza.Sysatro.CAS.Core
    ' CSSD machines, their schedules, booked sterilising cycles and slot blocks, in the Cssd database.
    Public Class CssdBLL
        ' Start and end of a cycle or block as numbers HHmm (9:30 is 930).
        Private Const SlotTimes As String = "HOUR(FROM_TIME) * 100 + MINUTE(FROM_TIME) AS ApBk_AppNFrom, HOUR(TO_TIME) * 100 + MINUTE(TO_TIME) AS ApBk_AppNTo"

        ' Runs the SQL with the values as @p0, @p1, ... and returns what it selects.
        Private Function RunSql(ByVal sSql As String, ByVal ParamArray arrValues() As Object) As DataTable
            Dim objDataTable As New DataTable()
            Using objConnection As New MySqlConnection(ConfigurationManager.ConnectionStrings("Cssd").ConnectionString)
                Dim objCommand As New MySqlCommand(sSql, objConnection)
                For nIndex As Integer = 0 To arrValues.Length - 1
                    objCommand.Parameters.AddWithValue("@p" & nIndex, arrValues(nIndex))
                Next
                Call New MySqlDataAdapter(objCommand).Fill(objDataTable)
            End Using
            Return objDataTable
        End Function

        Public Function RetrieveEquipDt(ByVal sEquipCode As String) As DataTable
            Return RunSql("SELECT EQ_NAME, EQ_TYPE_CODE FROM EQUIPMENT WHERE EQ_CODE = @p0", sEquipCode)
        End Function

        ' The schedules in force in the unit, their times as date-times of the first day.
        Public Function GetScheduleForMachine(ByVal sEquipCode As String, ByVal dtFrom As Date, ByVal dtTo As Date, ByVal sHoCode As String) As DataTable
            Return RunSql("SELECT TIMESTAMP(@p1, FROM_TIME) AS FromTime, TIMESTAMP(@p1, TO_TIME) AS ToTime, TIMESTAMP(@p1, BREAK_START) AS BreakStartTime, " &
                          "TIMESTAMP(@p1, BREAK_END) AS BreakEndTime, SLOT_MINUTES AS SlotDuation FROM EQ_SCHEDULE " &
                          "WHERE EQ_CODE = @p0 AND HO_CODE = @p3 AND VALID_FROM <= @p2 AND VALID_TO >= @p1 ORDER BY FROM_TIME", sEquipCode, dtFrom.Date, dtTo.Date, sHoCode)
        End Function

        Public Function GetAppointmentForCSSDMachine(ByVal sEquipCode As String, ByVal dtFrom As Date, ByVal dtTo As Date) As DataTable
            Return RunSql("SELECT EQ_CODE, " & SlotTimes & ", CSC_CANCELLED FROM CSSD_CYCLE WHERE EQ_CODE = @p0 AND CSC_DATE BETWEEN @p1 AND @p2", sEquipCode, dtFrom.Date, dtTo.Date)
        End Function

        Public Function GetAppSlotBlockingForMachine(ByVal sEquipCode As String, ByVal dtFrom As Date, ByVal dtTo As Date) As DataTable
            Return RunSql("SELECT " & SlotTimes & ", BLOCK_CANCEL FROM EQ_BLOCK WHERE EQ_CODE = @p0 AND BLOCK_DATE BETWEEN @p1 AND @p2", sEquipCode, dtFrom.Date, dtTo.Date)
        End Function

        ' sCriteria is the caller's SQL condition; EQ_BLOCKTOTIME comes as text "dd/MM/yyyy hh:mm:ss tt".
        Public Function GetBlockDatatable(ByVal sCriteria As String) As DataTable
            Return RunSql("SELECT *, DATE_FORMAT(TIMESTAMP(BLOCK_DATE, TO_TIME), '%d/%m/%Y %h:%i:%s %p') AS EQ_BLOCKTOTIME FROM EQ_BLOCK WHERE " & sCriteria)
        End Function

        ' Returns the new block's number, or the error's text. The page hands the remarks over quoted for SQL text.
        Public Function CreateBlockAppnmnt(ByVal objDto As RadiologyAppomntDTO) As Object
            Try
                Return CInt(RunSql("INSERT INTO EQ_BLOCK (EQ_CODE, EQ_TYPE_CODE, BLOCK_DATE, FROM_TIME, TO_TIME, REMARKS, BLOCK_CANCEL, BLOCK_USER) " &
                                   "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7); SELECT LAST_INSERT_ID()", objDto.EQ_Code, objDto.EQ_TypeCode, objDto.EQBLK_Date.Date,
                                   objDto.EQBLK_FrmTime.TimeOfDay, objDto.EQBLK_ToTime.TimeOfDay, objDto.EQBLK_Remarks.Replace("''", "'"), objDto.EQBLK_Cancel.ToString(), objDto.EQBLK_User).Rows(0)(0))
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Sub CancelBlockApp(ByVal objDto As RadiologyAppomntDTO)
            RunSql("UPDATE EQ_BLOCK SET BLOCK_CANCEL = @p0, CANCEL_USER = @p1 WHERE EQ_BLOCK_NO = @p2", objDto.EQBLK_Cancel.ToString(), objDto.EQBLK_User, objDto.EQBLK_No)
        End Sub
    End Class
End Namespace
