' Stand-in for the maker's MyCoreTools library (the base page of every page, the page actions);
' not part of the product.
Namespace MyCoreTools

    Public Class EnumFun
        Public Enum PageAction
            None
            Add
            Create
            Insert
            Modify
            Update
            Save
            Cancel
            Search
            Pass
        End Enum
    End Class

    ''' <summary>The page's query-string values; a name that is not there reads as "".</summary>
    Public Class ParamBox
        Private ReadOnly colQuery As Specialized.NameValueCollection

        Public Sub New(ByVal parQuery As Specialized.NameValueCollection)
            colQuery = parQuery
        End Sub

        Default Public ReadOnly Property Item(ByVal parName As String) As String
            Get
                Return colQuery(parName) & ""
            End Get
        End Property

        Public ReadOnly Property Get_Mode() As String
            Get
                Return Item("mod")
            End Get
        End Property

        Public ReadOnly Property Get_AutoPassByModify() As Boolean
            Get
                Return MyExtensionsTools.ExtenBoolean.ToMyBoolean(Item("AutoPassByModify"))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The pages' base: they set CheckAuthentication, CheckSession and AddMetaNoCache in Init; before
    ''' Load a page that asks for either check and has nobody signed in goes to the sign-in stand-in,
    ''' which sends the user back here.
    ''' </summary>
    Public Class MyBasePage
        Inherits Page

        Public Property CheckAuthentication As Boolean
        Public Property CheckSession As Boolean
        Public Property AddMetaNoCache As Boolean

        Public ReadOnly Property objParamBox As ParamBox
            Get
                Return New ParamBox(Request.QueryString)
            End Get
        End Property

        Public Property PageAction As EnumFun.PageAction
            Get
                If ViewState("PageAction") Is Nothing Then Return EnumFun.PageAction.None
                Return ViewState("PageAction")
            End Get
            Set(ByVal value As EnumFun.PageAction)
                ViewState("PageAction") = value
            End Set
        End Property

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            If AddMetaNoCache Then Response.Cache.SetCacheability(HttpCacheability.NoCache)
            If (CheckAuthentication OrElse CheckSession) AndAlso MySessionTools.SessionManager.Login_UserName = "" Then
                Response.Redirect(ResolveUrl("~/SignIn.axd") & "?ReturnUrl=" & HttpUtility.UrlEncode(Request.RawUrl), True)
            End If
            MyBase.OnLoad(e)
        End Sub
    End Class

End Namespace
