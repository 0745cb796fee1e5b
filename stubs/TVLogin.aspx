<%@ Page Language="vb" %>
<%-- Stand-in for the larger program's TV sign-in, which is not part of this project: it only puts the user code
     and the clinic code of the form into the session and goes on to the mapping page. --%>
<%  If Request.HttpMethod = "POST" Then
        Session("UserCode") = Request.Form("UserCode")
        Session("HoCode") = Request.Form("HoCode")
        Response.Redirect("TVRadiologyEquipmentMapping.aspx")
    End If %>
<!DOCTYPE html>
<html>
<body>
    <form method="post">
        User <input name="UserCode" placeholder="U1" /> Clinic <input name="HoCode" placeholder="CL1" />
        <input type="submit" value="Sign in" />
    </form>
</body>
</html>
