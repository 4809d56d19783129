' Stand-in for Microsoft.VisualBasic's MsgBox, which opens a desktop dialog and cannot run under a
' web host. The pages' MsgBox calls bind to this module of the root namespace instead: the prompt
' is shown as an alert on the page being served.

Public Module WebInteraction
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Dim page As Page = CType(HttpContext.Current.Handler, Page)
        ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), "alert(" & HttpUtility.JavaScriptStringEncode(CStr(Prompt), True) & ");", True)
        Return MsgBoxResult.Ok
    End Function
End Module
