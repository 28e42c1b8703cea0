' Copies request values into the embedded payee detail edit control on each load, and puts the
' control in update mode only when the work status is "edit".
Partial Public Class FrmActPayeeDtlEdit
    Inherits System.Web.UI.Page
    Dim objUCActPayeeDtlEdit As UI.ActPayee.UC.UCActPayeeDtlEdit

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objUCActPayeeDtlEdit = UCActPayeeDtlEdit1
        With objUCActPayeeDtlEdit
            ' Appending "" turns a missing value into an empty string, so Val returns 0; Val also
            ' reads only leading digits, so "12ab" becomes 12.
            .AceYear = Val(Request("aceYear") & "")
            .AceNo = Val(Request("AceNo") & "")
            .AcdNo = Val(Request("AcdNo") & "")

            .SessionID = Request("SessionID") & ""
            .TableName = Request("tablename") & ""
            ' The name is pasted into SQL text: as in FrmExcelImport, anything but letters, digits
            ' and underscores falls back to ZTempActPayeeDtl.
            If Not System.Text.RegularExpressions.Regex.IsMatch(.TableName, "^\w+$") Then .TableName = "ZTempActPayeeDtl"

            ' A missing value, or any other text such as "Edit" under the default binary
            ' comparison, falls through to add mode.
            If Request("workstatus") = "edit" Then
                .PageAction = MyCoreTools.EnumFun.PageAction.Update
            Else
                .PageAction = MyCoreTools.EnumFun.PageAction.Add
            End If

        End With
    End Sub

End Class
