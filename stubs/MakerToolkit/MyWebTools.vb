' Stand-in for the maker's MyWebTools and MyWebScriptTools libraries (browser messages, settings,
' lists, grids, controls inside grid rows, closing the window); not part of the product.
Imports System.Configuration

Namespace MyWebTools

    Public Class WebMsgBox
        ''' <summary>Shows parMsg in a browser alert when the current page loads.</summary>
        Public Shared Sub Show(ByVal parMsg As String)
            Dim objPage As Page = HttpContext.Current.Handler
            objPage.ClientScript.RegisterStartupScript(GetType(WebMsgBox), Guid.NewGuid.ToString, "alert(" & HttpUtility.JavaScriptStringEncode(parMsg, True) & ");", True)
        End Sub
    End Class

    Public Class ConfigTool
        Public Shared Function GetAppSettingVal(ByVal parName As String) As String
            Return ConfigurationManager.AppSettings(parName)
        End Function
    End Class

    Public Class DDLTools
        ''' <summary>
        ''' Fills parDDL from parDT: value column 0, text column 1 (column 0 again when there is only
        ''' one). parFirstText adds a first item, with value parFirstValue ("" when Nothing).
        ''' parShowValueInText writes "value text"; parKeepItems keeps the items already there.
        ''' </summary>
        Public Shared Sub BindData(ByVal parDDL As ListControl, ByVal parDT As DataTable, Optional ByVal parFirstText As String = Nothing, Optional ByVal parFirstValue As String = Nothing, Optional ByVal parShowValueInText As Boolean = False, Optional ByVal parKeepItems As Boolean = False)
            If Not parKeepItems Then parDDL.Items.Clear()
            If parFirstText IsNot Nothing Then parDDL.Items.Add(New ListItem(parFirstText, parFirstValue & ""))
            For Each objRow As DataRow In parDT.Rows
                Dim strValue As String = objRow(0) & ""
                Dim strText As String = objRow(Math.Min(1, parDT.Columns.Count - 1)) & ""
                parDDL.Items.Add(New ListItem(If(parShowValueInText, strValue & " " & strText, strText), strValue))
            Next
        End Sub
    End Class

    Public Class GridViewTool
        ''' <summary>Shows the header row of a grid that was bound to no rows.</summary>
        Public Shared Sub EmptyGridShowHeader(ByVal parGridView As GridView)
            If parGridView.Rows.Count = 0 AndAlso Not parGridView.ShowHeaderWhenEmpty Then
                parGridView.ShowHeaderWhenEmpty = True
                parGridView.DataBind()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Controls found by id inside a row or item: a CheckBox gives Checked, a TextBox or Label its
    ''' Text, a hidden field its Value.
    ''' </summary>
    Public Class ObjCtrlTool
        Public Shared Function FindCtrl(ByVal parContainer As Control, ByVal parID As String) As Control
            Return parContainer.FindControl(parID)
        End Function

        Public Shared Function GetCtrlVal(ByVal parContainer As Control, ByVal parID As String) As Object
            Dim objCtrl As Control = FindCtrl(parContainer, parID)
            If TypeOf objCtrl Is CheckBox Then Return CType(objCtrl, CheckBox).Checked
            If TypeOf objCtrl Is ITextControl Then Return CType(objCtrl, ITextControl).Text
            If TypeOf objCtrl Is HiddenField Then Return CType(objCtrl, HiddenField).Value
            If TypeOf objCtrl Is HtmlControls.HtmlInputControl Then Return CType(objCtrl, HtmlControls.HtmlInputControl).Value
            Return Nothing
        End Function

        Public Shared Sub SetCtrlVal(ByVal parCtrl As Control, ByVal parValue As Object)
            If TypeOf parCtrl Is CheckBox Then
                CType(parCtrl, CheckBox).Checked = CBool(parValue)
            ElseIf TypeOf parCtrl Is ITextControl Then
                CType(parCtrl, ITextControl).Text = parValue & ""
            End If
        End Sub

        Public Shared Sub SetCtrlEnabled(ByVal parCtrl As Control, ByVal parEnabled As Boolean)
            CType(parCtrl, WebControl).Enabled = parEnabled
        End Sub

        Public Shared Sub SetCtrlEnabled(ByVal parContainer As Control, ByVal parID As String, ByVal parEnabled As Boolean)
            SetCtrlEnabled(FindCtrl(parContainer, parID), parEnabled)
        End Sub

        Public Shared Sub SetCtrlToolTip(ByVal parContainer As Control, ByVal parID As String, ByVal parToolTip As String)
            CType(FindCtrl(parContainer, parID), WebControl).ToolTip = parToolTip
        End Sub

        Public Shared Function GetCtrlToolTip(ByVal parContainer As Control, ByVal parID As String) As String
            Return CType(FindCtrl(parContainer, parID), WebControl).ToolTip
        End Function
    End Class

End Namespace

Namespace MyWebScriptTools

    Public Class ScriptTool
        ''' <summary>Closes the browser window once the current page has loaded, without asking.</summary>
        Public Shared Sub CloseWebPageNoMsg()
            Dim objPage As Page = HttpContext.Current.Handler
            objPage.ClientScript.RegisterStartupScript(GetType(ScriptTool), "CloseWebPageNoMsg", "window.open('', '_self'); window.close();", True)
        End Sub
    End Class

End Namespace
