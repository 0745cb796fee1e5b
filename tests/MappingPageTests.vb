' The page's jobs as a user does them in a browser, on the site and database that "./site.sh test" starts.
Public Class MappingPageTests
    ''' <summary>
    ''' Walks up from the test binaries' folder to the first folder that holds src/Web.config.
    ''' </summary>
    Private Shared ReadOnly Root As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)
    ''' <summary>
    ''' The @ axis takes the first add element's connectionString, so the tests use the same
    ''' database the site reads.
    ''' </summary>
    Private Shared ReadOnly ConnectionString As String =
        XDocument.Load(Path.Combine(Root, "src", "Web.config")).<configuration>.<connectionStrings>.<add>.@connectionString

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with no mappings.
    ''' </summary>
    Public Sub New()
        Sql("DELETE FROM tv_room_mapping")
    End Sub

    Private Shared Function FindRoot(ByVal folder As String) As String
        ' Trimming the slash matters: for "/repo/tests/bin/", GetDirectoryName would return
        ' "/repo/tests/bin" again and recurse forever, while "/repo/tests/bin" gives
        ' "/repo/tests".
        Return If(File.Exists(Path.Combine(folder, "src", "Web.config")), folder, FindRoot(Path.GetDirectoryName(folder.TrimEnd("/"c))))
    End Function

    Private Shared Function Sql(ByVal text As String, ByVal ParamArray values() As Object) As Object
        Using connection As New NpgsqlConnection(ConnectionString),
              command As New NpgsqlCommand(text, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, values(i))
            Next
            connection.Open()
            Return command.ExecuteScalar()
        End Using
    End Function

    Private Shared Function RoomId(ByVal name As String) As String
        ' Returns the room's serial as text, to compare with hidden fields and post back; an
        ' unknown name makes ToString throw on Nothing.
        Return Sql("SELECT trn_slno FROM tv_room WHERE trc_displayname = @p0", name).ToString()
    End Function

    Private Shared Function AddMapping(ByVal clinic As String, ByVal room As String, ByVal equipment As String) As String
        ' Writes the mapping straight to the table with type RAD, bypassing the page, and returns
        ' its serial as text.
        Return Sql("INSERT INTO tv_room_mapping (mh_code, trn_slno, eq_code, tmn_type) VALUES (@p0, @p1, @p2, 'RAD') RETURNING tmn_slno",
                   clinic, CInt(RoomId(room)), equipment).ToString()
    End Function

    <Fact>
    Public Sub WithoutSession_PageGoesToSignIn_AndSearchSaysSessionExpired()
        Dim browser As New Browser(False)
        ' HttpClient follows the redirect, so Url ends on the sign-in page rather than the mapping
        ' page.
        browser.Open()
        Assert.Equal("/TVLogin.aspx", browser.Url.AbsolutePath)
        Assert.Contains("Session Expired", browser.LoadAjax("Room", "X", ""))
    End Sub

    <Fact>
    Public Sub Open_ListsTheClinicsMappings_OrSaysThereAreNone()
        Dim browser As New Browser(True)
        ' The table is still empty here, so the page shows the no-content block.
        Assert.Contains("id=""DivNoContent""", browser.Open())
        AddMapping("CL1", "X-Ray Room 1", "XR1")
        ' This mapping belongs to CL2 and must stay hidden from the CL1 session.
        AddMapping("CL2", "MRI Room", "MR1")
        browser.Open()
        Assert.Matches("<td>X-Ray Room 1</td>\s*<td>X-Ray Unit A<input", browser.Html)
        Assert.Contains("SetDatatable();", browser.Html)
        Assert.DoesNotContain("MRI", browser.Html)
        Assert.DoesNotContain("DivNoContent", browser.Html)
    End Sub

    <Fact>
    Public Sub Add_OffersTheUsersClinics_OrAllHospitalsWhenNotCentral()
        Dim browser As New Browser(True)
        browser.Open()
        browser.ClickAdd()
        Assert.Contains("id=""divEntry""", browser.Html)
        Assert.Matches("<select name=""ddlClinic""[^>]*>\s*<option selected=""selected"" value=""CL1"">North Clinic</option>\s*" &
                       "<option value=""CL2"">South Clinic</option>\s*</select>", browser.Html)
        ' Every hospital is made non-central; the finally block restores this so that other tests
        ' still see central hospitals.
        Sql("UPDATE hospital SET centralhospital = false")
        Try
            browser.ClickAdd()
        Finally
            Sql("UPDATE hospital SET centralhospital = true")
        End Try
        ' This checks the answer to the second Add click, so the page rereads the hospital flag on
        ' each click.
        Assert.Matches("<select [^>]*disabled[^>]*>\s*<option [^>]*value=""CH"">Central Hospital</option>\s*</select>", browser.Html)
    End Sub

    <Fact>
    Public Sub RoomSearch_ListsTheClinicsRadiologyRoomsThatMatch()
        Dim browser As New Browser(True)
        Dim list = browser.LoadAjax("Room", "room", "")
        Assert.Contains("InsertRooms('CT Room','" & RoomId("CT Room") & "','First floor')", list)
        Assert.Contains("X-Ray <span style='color:red'>Room</span> 1", list)
        ' The last item is X-Ray Room 1, and the JSON string ends right after the closing Ul.
        Assert.Matches("1</a></li>\s*</Ul>\s*""}$", list)
        Assert.DoesNotContain("Consulting", list)
        Assert.DoesNotContain("MRI", list)
        ' SelId excludes the room already chosen from the results.
        Assert.DoesNotContain("CT Room", browser.LoadAjax("Room", "room", RoomId("CT Room")))
        ' A consulting room matches the text but is not a radiology room, so nothing is listed.
        Assert.Contains("No Room Found</span></a></li>", browser.LoadAjax("Room", "consulting", ""))
    End Sub

    <Fact>
    Public Sub EquipmentSearch_ListsTheClinicsEquipmentThatMatches()
        Dim browser As New Browser(True)
        Dim list = browser.LoadAjax("Equipment", "scan", "")
        Assert.Contains("InsertEquipments('CT Scanner','CT1','CT')", list)
        Assert.Matches("</li>\s*</Ul>\s*""}$", list)
        Assert.DoesNotContain("MRI", list)
        ' CT1 is the only equipment that matches, so excluding it leaves none.
        Assert.Contains("No Equipment Found</span></a></li>", browser.LoadAjax("Equipment", "scan", "CT1"))
    End Sub

    <Fact>
    Public Sub Save_AsksForRoomAndEquipment_ThenSavesTheMapping_OrSaysItFailed()
        Dim browser As New Browser(True)
        browser.Open()
        browser.ClickAdd()
        Assert.Contains("ShowError('Warning','Please select room');", browser.Post("btSave", "Save"))
        ' Each post carries the fields of the previous answer, so the room chosen here is still
        ' set in the next post.
        browser.Post("btSave", "Save", "txtRoom", "CT Room", "hdnRoomSlNo", RoomId("CT Room"))
        Assert.Contains("ShowError('Warning','Please select equipment');", browser.Html)
        browser.Post("btSave", "Save", "txtEquipment", "CT Scanner", "hdnEqCode", "CT1")
        Assert.Contains("ShowError('Info','Mapping saved successfully');", browser.Html)
        Assert.DoesNotContain("id=""divEntry""", browser.Html)
        Assert.Matches("<td>CT Room</td>\s*<td>CT Scanner<input", browser.Html)
        ' U1 comes from the sign-in in Browser's constructor.
        Assert.Equal("CL1 CT1 RAD U1", Sql("SELECT concat_ws(' ', mh_code, eq_code, tmn_type, user_code) FROM tv_room_mapping"))
        browser.ClickAdd()
        ' Equipment that is not in the clinic's list makes the save fail.
        browser.Post("btSave", "Save", "hdnRoomSlNo", RoomId("CT Room"), "hdnEqCode", "XR2")
        ' The mapping list still shows the popup's answer, not a new row.
        Assert.Contains("ShowError('Error','Failed to save mapping');", browser.Html)
    End Sub

    <Fact>
    Public Sub Edit_FillsThePopup_AndSaveUpdatesTheMapping_OrFailsWhenItIsGone()
        Dim serial = AddMapping("CL1", "X-Ray Room 1", "XR1")
        Dim browser As New Browser(True)
        browser.Open()
        browser.Click("lnkEdit")
        Assert.Equal({serial, "X-Ray Room 1", RoomId("X-Ray Room 1"), "XR1"},
                     {browser.Field("hdnTmnSlNo"), browser.Field("txtRoom"), browser.Field("hdnRoomSlNo"), browser.Field("hdnEqCode")})
        browser.Post("btSave", "Save", "txtEquipment", "CT Scanner", "hdnEqCode", "CT1")
        Assert.Contains("Mapping saved successfully", browser.Html)
        ' Max and count show that the same serial was updated in place and no second row was
        ' added.
        Assert.Equal(serial & " CT1 1", Sql("SELECT concat_ws(' ', max(tmn_slno), max(eq_code), count(*)) FROM tv_room_mapping"))
        browser.Click("lnkEdit")
        ' The row is deleted behind the page, so the update writes nothing, the save returns "0"
        ' and the page reports failure.
        Sql("DELETE FROM tv_room_mapping")
        Assert.Contains("ShowError('Error','Failed to save mapping');", browser.Post("btSave", "Save"))
    End Sub

    <Fact>
    Public Sub Delete_AsksToConfirm_ThenDeletesTheMapping()
        AddMapping("CL1", "X-Ray Room 1", "XR1")
        Dim browser As New Browser(True)
        browser.Open()
        ' Clicking delete only answers with the confirmation dialog; nothing is deleted yet.
        Assert.Contains("CreateDialog();", browser.Click("lnkDelete"))
        browser.Post("__EVENTTARGET", "btnDelete")
        Assert.Contains("ShowError('Info','Mapping deleted successfully');", browser.Html)
        Assert.Contains("id=""DivNoContent""", browser.Html)
        Assert.Equal(0L, Sql("SELECT count(*) FROM tv_room_mapping"))
        ' The mapping chosen for deletion is already gone, so nothing is deleted and the page
        ' reports an error.
        Assert.Contains("ShowError('Error','Failed to delete mapping');", browser.Post("__EVENTTARGET", "btnDelete"))
    End Sub

    <Fact>
    Public Sub Close_HidesThePopupAndRefreshesTheList_WhileAClinicChangeKeepsItOpen()
        Dim browser As New Browser(True)
        browser.Open()
        browser.ClickAdd()
        ' Posting ddlClinic as the event target acts like changing the list; the popup stays open.
        Assert.Contains("SetBackDivHeight();", browser.Post("__EVENTTARGET", "ddlClinic", "ddlClinic", "CL2"))
        Assert.Contains("id=""divEntry""", browser.Html)
        ' Added while the popup is open, this row appears only after Close refreshes the list.
        AddMapping("CL1", "X-Ray Room 1", "XR1")
        browser.Post("btnClose", "Close")
        Assert.DoesNotContain("id=""divEntry""", browser.Html)
        Assert.Contains("<td>X-Ray Room 1</td>", browser.Html)
    End Sub

    <Fact>
    Public Sub AFailingHandler_WritesTheSiteLog()
        Dim log = Path.Combine(Root, "src", "App_Data", "ErrorLog.txt")
        ' Records the log's current length, so only text written by this test is checked.
        Dim before = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        ' A null filter makes the handler fail; it still answers with d set to "0".
        Assert.Contains("""d"":""0""", New Browser(True).LoadAjax("Room", Nothing, ""))
        Assert.Contains("Method : LoadAjax , Exception:", File.ReadAllText(log).Substring(before))
    End Sub
End Class
