Namespace Cylaza.Mediware.CAS.Core
    Public Class TVDisplaySystemBLL
        ' The clinic's mappings; an empty serial or type takes them all.
        Public Function GetDisplayRoomMapping(ByVal hoCode As String, ByVal tmnSlNo As String, ByVal type As String) As DataTable
            Return GetTable("SELECT m.tmn_slno, m.mh_code, m.trn_slno, r.trc_displayname, m.eq_code, e.eq_name" &
                " FROM tv_room_mapping m JOIN tv_room r ON r.trn_slno = m.trn_slno JOIN rad_equipment e ON e.eq_code = m.eq_code" &
                " WHERE m.mh_code = @p0 AND (@p1 = '' OR m.tmn_slno::text = @p1) AND (@p2 = '' OR m.tmn_type = @p2)" &
                " ORDER BY r.trc_displayname, e.eq_name", hoCode, tmnSlNo, type)
        End Function

        ' Inserts the mapping, or updates it when it has a serial; returns the serial, "0" when no row was written.
        Public Function SaveDisplayRoomMapping(ByVal dto As TVDisplayRoomsMappingDto, ByVal type As String) As String
            Dim serial As Object
            If dto.TmnSlNo = 0 Then
                serial = GetScalar("INSERT INTO tv_room_mapping (mh_code, trn_slno, eq_code, tmn_type, user_code, ed_date)" &
                    " VALUES (@p0, @p1, @p2, @p3, @p4, @p5) RETURNING tmn_slno", dto.MhCode, dto.TrnSlNo, dto.EqCode, type, dto.UserCode, dto.RmdEdDate)
            Else
                serial = GetScalar("UPDATE tv_room_mapping SET mh_code = @p0, trn_slno = @p1, eq_code = @p2, tmn_type = @p3, user_code = @p4," &
                    " ed_date = @p5 WHERE tmn_slno = @p6 RETURNING tmn_slno", dto.MhCode, dto.TrnSlNo, dto.EqCode, type, dto.UserCode, dto.RmdEdDate, dto.TmnSlNo)
            End If
            Return If(serial, 0).ToString()
        End Function

        ' Returns "True" when the clinic's mapping of that type went.
        Public Function DeleteDisplayRoomMapping(ByVal tmnSlNo As Integer, ByVal hoCode As String, ByVal userCode As String, ByVal type As String) As String
            Return (Execute("DELETE FROM tv_room_mapping WHERE tmn_slno = @p0 AND mh_code = @p1 AND tmn_type = @p2", tmnSlNo, hoCode, type) > 0).ToString()
        End Function

        ' The page doubles quotes in the filter for SQL text; here it goes in as a parameter.
        Public Function GetRadEquipments(ByVal clinicId As String, ByVal filter As String, ByVal selId As String) As DataTable
            Return GetTable("SELECT eq_name, eq_code, eq_type FROM rad_equipment WHERE mh_code = @p0" &
                " AND upper(eq_name) LIKE '%' || @p1 || '%' AND eq_code <> @p2 ORDER BY eq_name", clinicId, filter.Replace("''", "'"), selId)
        End Function

        Public Function GetTVConsultingRoomsforSearch(ByVal clinicId As String, ByVal filter As String, ByVal selId As String, ByVal purpose As String) As DataTable
            Return GetTable("SELECT trc_displayname, trn_slno, trc_desc, trc_type FROM tv_room WHERE mh_code = @p0" &
                " AND upper(trc_displayname) LIKE '%' || @p1 || '%' AND trn_slno::text <> @p2 ORDER BY trc_displayname", clinicId, filter.Replace("''", "'"), selId)
        End Function
    End Class
End Namespace
