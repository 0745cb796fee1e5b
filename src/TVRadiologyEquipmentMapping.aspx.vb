Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data

Imports System.Text
Imports System.Reflection
Imports System.IO

Imports System.Web.UI.HtmlControls
Imports System.Text.RegularExpressions

Partial Class DisplaySystem_TVRadiologyEquipmentMapping
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared page helper used for the session check, error logging and every client script call
    ''' below; it is created anew on each request, along with the business-layer object on the next
    ''' line.
    ''' </summary>
    Dim _GenFun As New GenFunction
    Dim _TVDisplaySystemBLL As New TVDisplaySystemBLL
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs before anything else on every request, postbacks included, so each event
            ' handler below executes only after this check has returned.
            _GenFun.CheckTVSession()
            If IsPostBack = False Then
                ' The hidden IDs are reset only on first load; on postbacks they keep whatever the
                ' client posted back.
                hdnEquipmentID.Value = 0
                hdnRoomID.Value = 0
                FillRepeater()
            End If

        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#Region "FillRepeater"
    ''' <summary>
    ''' Loads every mapping for the clinic in Session("HoCode") by passing blank second and third
    ''' arguments; Edit reuses the same call with a mapping key to fetch a single row. The two If
    ''' blocks are mutually exclusive: Nothing or zero rows shows the empty panel and unbinds the
    ''' repeater, while one or more rows binds it.
    ''' </summary>
    Public Sub FillRepeater()
        Try
            Dim _DtMh As DataTable
            _DtMh = _TVDisplaySystemBLL.GetDisplayRoomMapping(Session("HoCode"), "", "")
            If IsNothing(_DtMh) OrElse _DtMh.Rows.Count <= 0 Then
                DivView.Visible = True
                ' divAdd is made visible only in the empty case; the populated branch leaves it as
                ' it was.
                divAdd.Visible = True
                DivNoContent.Visible = True
                RptView.DataSource = Nothing
                RptView.DataBind()
            End If
            If Not IsNothing(_DtMh) AndAlso _DtMh.Rows.Count > 0 Then
                DivView.Visible = True
                DivNoContent.Visible = False
                RptView.DataSource = _DtMh
                RptView.DataBind()

                ' SetDatatable is registered only when rows were bound, so the client table setup
                ' never runs against an empty repeater.
                _GenFun.RunScript(Me, "SetDatatable();", True)
            End If
        Catch ex As Exception
            ' Exceptions are logged and swallowed, so the repeater and panels keep their previous
            ' state.
            Dim _logGenFun As New GenFunction
            _logGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Takes the first hospital from an unfiltered Retrieve. A non-central hospital gets the full
    ''' hospital list in a locked dropdown. A central one gets the user's groups, with the session
    ''' clinic preselected. There is no Try here, so any exception surfaces in the calling event's
    ''' Catch block.
    ''' </summary>
    Private Sub FillClinic()

        Dim _objHospitalBLL As New HospitalBLL
        Dim _objHospitalDto As HospitalDto
        Dim _objctr As New Criteria
        _objHospitalDto = _objHospitalBLL.Retrieve(_objctr).ElementAtOrDefault(0)
        If _objHospitalDto.CentralHospital = False Then
            Dim _Dt As DataTable
            ddlClinic.Enabled = False
            _Dt = _objHospitalBLL.RetrieveAsDt
            ddlClinic.DataSource = _Dt
            ddlClinic.DataValueField = "HospitalCode"
            ddlClinic.DataTextField = "HospitalName"
            ddlClinic.DataBind()

        Else
            Dim _objUserprofileBll As New UserProfileBLL
            Dim _DtUser As DataTable = _objUserprofileBll.GetUserGroups(Session("UserCode"))

            If Not IsNothing(_DtUser) Then
                ddlClinic.Enabled = True
                ddlClinic.DataSource = _DtUser
                ddlClinic.DataValueField = "MH_CODE"
                ddlClinic.DataTextField = "MHC_DESC"
                ddlClinic.DataBind()
                If Not IsNothing(Session("HoCode")) Then
                    ' Setting SelectedValue to a code that is not among the bound items throws in
                    ' ASP.NET, which ends the caller's handler early.
                    ddlClinic.SelectedValue = Session("HoCode").ToString().Trim()
                End If

                ' With exactly one group there is nothing to choose, so the dropdown is locked on
                ' that single entry.
                If _DtUser.Rows.Count = 1 Then
                    ddlClinic.Enabled = False
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Clearing hdnTmnSlNo is what makes the next save an insert rather than an update; hdnHoCode
    ''' and the ID fields are left untouched.
    ''' </summary>
    Public Sub ClearAll()
        txtEquipment.Value = String.Empty
        txtRoom.Value = String.Empty
        hdnEqCode.Value = String.Empty
        hdnRoomSlNo.Value = String.Empty
        hdnTmnSlNo.Value = String.Empty
    End Sub

    Protected Sub btSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSave.Click
        Try
            Dim _TVDisplayRoomsMappingDto As New TVDisplayRoomsMappingDto
            Dim ID As String


            ' Room is checked before equipment, so when both are missing only the room warning is
            ' shown.
            If hdnRoomSlNo.Value = "" Then
                _GenFun.RunScript(Me, "SetBackDivHeight();", True)
                _GenFun.RunScript(Me, "ShowError('Warning','Please select room');", False)
                Exit Sub
            End If
            If hdnEqCode.Value = "" Then
                _GenFun.RunScript(Me, "SetBackDivHeight();", True)
                _GenFun.RunScript(Me, "ShowError('Warning','Please select equipment');", False)
                Exit Sub
            End If
            With _TVDisplayRoomsMappingDto
                ' A blank key leaves TmnSlNo at its DTO default, which is the new-mapping case;
                ' Edit fills the key to make this an update.
                If Not hdnTmnSlNo.Value = "" Then
                    .TmnSlNo = hdnTmnSlNo.Value
                End If
                .MhCode = ddlClinic.SelectedValue
                .TrnSlNo = hdnRoomSlNo.Value.Trim
                .EqCode = hdnEqCode.Value.Trim
                .UserCode = Session("usercode")
                .RmdEdDate = DateTime.Now
            End With
            ' The returned string is tested as a Boolean by implicit conversion: "True" counts as
            ' success and "False" as failure. A string that cannot convert throws and lands in the
            ' Catch with the same failure message.
            ID = _TVDisplaySystemBLL.SaveDisplayRoomMapping(_TVDisplayRoomsMappingDto, "RAD")
            If ID Then
                ClearAll()

                _GenFun.RunScript(Me, "ShowError('Info','Mapping saved successfully');", False)
                ' The entry dialog is hidden only on success; on failure it stays open with the
                ' user's values intact.
                divBackground.Visible = False
                divEntry.Visible = False
                FillRepeater()
            Else
                _GenFun.RunScript(Me, "ShowError('Error','Failed to save mapping');", True)
            End If
            _GenFun.RunScript(Me, "SetBackDivHeight();", True)
            _GenFun.RunScript(Me, "$('#btnAdd').focus();", True)
        Catch ex As Exception
            Dim _logGenFun As New GenFunction
            _logGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _GenFun.RunScript(Me, "ShowError('Error','Failed to save mapping');", True)
        End Try
    End Sub
#Region "BtnClose Onclick"
    ''' <summary>
    ''' Refreshes the list before hiding the dialog, but does not clear the entry fields;
    ''' btnAdd_Click clears them on the next open.
    ''' </summary>
    Protected Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Try
            FillRepeater()
            divBackground.Visible = False
            divEntry.Visible = False
            _GenFun.RunScript(Me, "$('#btnAdd').focus();", True)
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "RptView ItemCommand"
    ''' <summary>
    ''' Edit opens the entry dialog prefilled from one mapping, while Delete only stages the keys
    ''' and asks for confirmation. The actual delete runs in btnDelete_ServerClick on a later
    ''' postback and depends on the hidden fields set here surviving that round trip.
    ''' </summary>
    Protected Sub RptView_ItemCommand(ByVal source As Object, ByVal e As RepeaterCommandEventArgs) Handles RptView.ItemCommand
        Try
            If e.CommandName = "Edit" Then
                ' The dialog is shown even when the lookup returns no row; in that case the fields
                ' keep whatever values they already held.
                divEntry.Visible = True
                divBackground.Visible = True
                Dim _dt As DataTable
                _dt = _TVDisplaySystemBLL.GetDisplayRoomMapping(Session("HoCode"), e.CommandArgument.ToString, "")
                If Not IsNothing(_dt) AndAlso _dt.Rows.Count > 0 Then

                    ' FillClinic must run before SelectedValue is assigned, because the stored
                    ' MH_CODE has to exist among the bound items.
                    FillClinic()
                    ' Storing the key here makes the following btSave_Click send TmnSlNo, so the
                    ' save updates the existing mapping.
                    hdnTmnSlNo.Value = e.CommandArgument.ToString
                    ddlClinic.SelectedValue = _dt.Rows(0)("MH_CODE")
                    txtRoom.Value = _dt.Rows(0)("TRC_DISPLAYNAME")
                    hdnRoomSlNo.Value = _dt.Rows(0)("TRN_SLNO")
                    txtEquipment.Value = _dt.Rows(0)("EQ_NAME")
                    hdnEqCode.Value = _dt.Rows(0)("EQ_CODE")


                End If

                _GenFun.RunScript(Me, "SetBackDivHeight();", True)
            End If
            If e.CommandName = "Delete" Then
                ' The clinic code comes from the row's own hidden input, not from the session, so
                ' a delete targets the clinic the row belongs to.
                hdnHoCode.Value = CType(e.Item.FindControl("hdnMhCode"), HtmlInputHidden).Value.Trim
                hdnTmnSlNo.Value = e.CommandArgument.ToString
                _GenFun.RunScript(Me, "CreateDialog();", True)
            End If
        Catch ex As Exception
            Dim _logGenFun As New GenFunction
            _logGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

    Protected Sub btnDelete_ServerClick(sender As Object, e As EventArgs) Handles btnDelete.ServerClick
        Dim _ID As String = ""
        Try
            ' Uses the keys staged by the Delete command, and applies the same string-to-Boolean
            ' success test as btSave_Click.
            _ID = _TVDisplaySystemBLL.DeleteDisplayRoomMapping(hdnTmnSlNo.Value.Trim, hdnHoCode.Value, Session("UserCode"), "RAD")
            If _ID Then
                FillRepeater()
                ' Closes the confirmation dialog by clicking its jQuery UI close icon.
                _GenFun.RunScript(Me, "  $('.ui-icon-closethick').trigger('click');", True)
                _GenFun.RunScript(Me, "ShowError('Info','Mapping deleted successfully');", False)
            Else
                _GenFun.RunScript(Me, "ShowError('Error','Failed to delete mapping');", True)
            End If
        Catch ex As Exception
            Dim _logGenFun As New GenFunction
            _logGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _GenFun.RunScript(Me, "ShowError('Error','Failed to delete mapping');", True)
        End Try
    End Sub
    Protected Sub btnAdd_Click(sender As Object, e As ImageClickEventArgs) Handles btnAdd.Click
        Try
            ' Clearing first leaves hdnTmnSlNo blank, so a save from this dialog inserts a new
            ' mapping.
            ClearAll()
            FillClinic()
            divBackground.Visible = True
            divEntry.Visible = True
            DivNoContent.Visible = False
            _GenFun.RunScript(Me, "SetBackDivHeight();", True)
            _GenFun.RunScript(Me, "$('#txtRoom').focus();", True)
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Page method for the client lookup boxes: it reads the Type, ClinicId, sFilter and SelId keys
    ''' and returns an HTML list fragment whose items call InsertEquipments or InsertRooms. A
    ''' missing key throws, and the Catch then returns 0, which converts to the string "0".
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Shared Function LoadAjax(ByVal paramData As Dictionary(Of String, String)) As String
        Dim _DtSearchItems As DataTable
        Dim sb As New StringBuilder
        Try
            ' Without a session clinic, no query is run and a single "Session Expired" item is
            ' returned instead.
            If IsNothing(HttpContext.Current.Session("HoCode")) Then
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>Session Expired</span></a></li>")
                sb.AppendLine("</Ul>")
                Return sb.ToString
            Else
                Select Case paramData("Type")
                    Case "Equipment"

                        Dim _TVDisplaySystemBLL As New TVDisplaySystemBLL
                        ' The filter is uppercased and its single quotes doubled before reaching
                        ' the business layer, for example ab'c becomes AB''C; the raw filter is
                        ' still used for highlighting.
                        _DtSearchItems = _TVDisplaySystemBLL.GetRadEquipments(paramData("ClinicId"), paramData("sFilter").ToUpper.Replace("'", "''"), paramData("SelId").Trim)
                        If _DtSearchItems.Rows.Count > 0 Then
                            sb.AppendLine("<Ul>")
                            For Each row As DataRow In _DtSearchItems.Rows
                                ' Each item passes name, code and type through JsArg for the
                                ' onclick call, while the visible name is highlighted against the
                                ' unmodified filter.
                                sb.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertEquipments('" & JsArg(row("EQ_NAME")) & "','" & JsArg(row("EQ_CODE")) & "','" & JsArg(row("EQ_TYPE")) & "');"">" & Highlight(row("EQ_NAME"), paramData("sFilter")) & "</a></li>")
                            Next
                            sb.AppendLine("</Ul>")
                        Else
                            sb.AppendLine("<Ul>")
                            sb.AppendLine("<li><a><span style='color:red'>No Equipment Found</span></a></li>")
                            sb.AppendLine("</Ul>")
                        End If
                    Case "Room"

                        Dim _TVDisplaySystemBLL As New TVDisplaySystemBLL

                        ' The lookup is asked for the "EQ" room set, and the result is then
                        ' narrowed here to rows whose TRC_TYPE is RDR.
                        _DtSearchItems = _TVDisplaySystemBLL.GetTVConsultingRoomsforSearch(paramData("ClinicId"), paramData("sFilter").ToUpper.Replace("'", "''"), paramData("SelId").Trim, "EQ")
                        ' CopyToDataTable throws on an empty sequence, so the match count is
                        ' checked before copying.
                        If _DtSearchItems.Select("TRC_TYPE='RDR'").Count > 0 Then
                            Dim _dtroomType = _DtSearchItems.Select("TRC_TYPE='RDR'").CopyToDataTable
                            If _dtroomType.Rows.Count > 0 Then
                                sb.AppendLine("<Ul>")
                                For Each row As DataRow In _dtroomType.Rows
                                    sb.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertRooms('" & JsArg(row("TRC_DISPLAYNAME")) & "','" & JsArg(row("TRN_SLNO")) & "','" & JsArg(row("TRC_DESC")) & "');"">" & Highlight(row("TRC_DISPLAYNAME"), paramData("sFilter")) & "</a></li>")
                                Next
                                sb.AppendLine("</Ul>")
                            Else
                                sb.AppendLine("<Ul>")
                                sb.AppendLine("<li><a><span style='color:red'>No Room Found</span></a></li>")
                                sb.AppendLine("</Ul>")
                            End If
                        Else
                            sb.AppendLine("<Ul>")
                            sb.AppendLine("<li><a><span style='color:red'>No Room Found</span></a></li>")
                            sb.AppendLine("</Ul>")
                        End If

                    ' Any other Type falls through and returns an empty string.
                    Case Else
                End Select
                Return sb.ToString

            End If
        Catch ex As Exception
            Dim _logGenFun As New GenFunction
            _logGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Changing the clinic only resizes the background; it does not reload the list or clear the
    ''' chosen room or equipment.
    ''' </summary>
    Protected Sub ddlClinic_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlClinic.SelectedIndexChanged
        _GenFun.RunScript(Me, "SetBackDivHeight();", True)
    End Sub

    ''' <summary>
    ''' Encodes in two layers, JavaScript string escaping first and then HTML attribute encoding,
    ''' because the browser HTML-decodes the onclick attribute before running it as script. A DBNull
    ''' value converts to an empty string.
    ''' </summary>
    Private Shared Function JsArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function

    ''' <summary>
    ''' Both the text and the filter are HTML-encoded so that the escaped literal pattern matches
    ''' the encoded text; $0 reinserts each match in its original case. For example, "X-Ray Room"
    ''' with filter "ray" gives X-&lt;span style='color:red'&gt;Ray&lt;/span&gt; Room. An empty
    ''' filter matches at every position and inserts empty spans throughout.
    ''' </summary>
    Private Shared Function Highlight(ByVal text As Object, ByVal filter As String) As String
        Dim encodedFilter As String = HttpUtility.HtmlEncode(filter)
        Return Regex.Replace(HttpUtility.HtmlEncode(Convert.ToString(text)), Regex.Escape(encodedFilter), "<span style='color:red'>$0</span>", RegexOptions.IgnoreCase)
    End Function
End Class
