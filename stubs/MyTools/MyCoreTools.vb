' Stand-in for the maker's MyCoreTools, MySessionTools, MyExtensionsTools and
' InformationSecurityDefense libraries, which can't be had here: only the members that the pages
' call. SignIn stands for the larger program's sign-in.
Imports System.Web.SessionState
Imports System.Web.UI.HtmlControls

Namespace MyCoreTools

    ' A page that, when asked, lets only a signed-in session in and tells browsers not to cache it.
    Public Class MyBasePage
        Inherits Page

        Public Property CheckAuthentication As Boolean
        Public Property CheckSession As Boolean
        Public Property AddMetaNoCache As Boolean
        Public ReadOnly Property objParamBox As New ParamBox

        ' The page's own Init handler has set the checks by now.
        Protected Overrides Sub OnLoad(e As EventArgs)
            If (CheckAuthentication AndAlso MySessionTools.SessionManager.Login_UserName = "") OrElse
               (CheckSession AndAlso MySessionTools.SessionManager.Default_Year = 0) Then
                Response.Redirect("SignIn.ashx?ReturnUrl=" & HttpUtility.UrlEncode(Request.RawUrl))
            End If
            If AddMetaNoCache Then
                Header.Controls.Add(New HtmlMeta With {.HttpEquiv = "Pragma", .Content = "no-cache"})
                Header.Controls.Add(New HtmlMeta With {.HttpEquiv = "Cache-Control", .Content = "no-cache"})
                Header.Controls.Add(New HtmlMeta With {.HttpEquiv = "Expires", .Content = "0"})
            End If
            MyBase.OnLoad(e)
        End Sub
    End Class

    ' The program parameters of a page, read from its URL.
    Public Class ParamBox
        Default Public ReadOnly Property Item(parName As String) As String
            Get
                Return HttpContext.Current.Request.QueryString(parName) & ""
            End Get
        End Property

        Public Function Get_AcmKidNum() As String
            Return Item("acmKidNum")
        End Function
    End Class

    ' Stand-in for the larger program's sign-in: asks for a user name and the working year, keeps
    ' them in the session where the pages read them, and goes back to ReturnUrl.
    Public Class SignIn
        Implements IHttpHandler, IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(parContext As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim strMessage As String = ""
            With parContext
                If .Request.HttpMethod = "POST" Then
                    Dim strUser As String = Trim(.Request.Form("UserName"))
                    Dim intYear As Integer = Val(.Request.Form("Year"))
                    If strUser <> "" AndAlso intYear > 0 Then
                        .Session("Login_UserName") = strUser
                        .Session("Default_Year") = intYear
                        .Response.Redirect(If(.Request.QueryString("ReturnUrl"), "FrmActMain1AssSearch.aspx"))
                    End If
                    strMessage = "請輸入使用者名稱及工作年度。"
                End If
                .Response.ContentType = "text/html; charset=utf-8"
                .Response.Write("<!DOCTYPE html><html><head><meta charset=""utf-8""><title>登入</title></head><body><form method=""post"">" &
                                "<p>" & strMessage & "</p>使用者名稱 <input name=""UserName""> 工作年度 <input name=""Year""> <input type=""submit"" value=""登入""></form></body></html>")
            End With
        End Sub
    End Class

End Namespace

Namespace MySessionTools
    ' The values that the sign-in keeps in the session.
    Public Class SessionManager
        Public Shared ReadOnly Property Login_UserName As String
            Get
                Return HttpContext.Current.Session("Login_UserName") & ""
            End Get
        End Property

        Public Shared ReadOnly Property Default_Year As Integer
            Get
                Return Val(HttpContext.Current.Session("Default_Year") & "")
            End Get
        End Property
    End Class
End Namespace

Namespace MyExtensionsTools
    Public Module ExtenNum
        ' "12345.5" gives "12,345.5"; text that is no number comes back as it is.
        Public Function ToMyNumberFormat(parValue As String) As String
            If Not IsNumeric(parValue) Then Return parValue
            Return CDec(parValue).ToString("#,##0.####")
        End Function

        Public Function ToMyNumberNonFormat(parValue As String) As String
            Return Replace(parValue & "", ",", "")
        End Function

        Public Function ToMyInteger(parValue As String) As Integer
            Return Val(ToMyNumberNonFormat(parValue))
        End Function
    End Module
End Namespace

Namespace InformationSecurityDefense
    Public Module Defense_XSS
        ' HTML-encodes text that came from the browser; parMode 0, the plain encoding, is the only
        ' one that the pages ask for.
        Public Function XSSHtmlEncode(parValue As String, parMode As Integer) As String
            Return HttpUtility.HtmlEncode(parValue)
        End Function

        Public Function XSSHtmlEncodeV1(parValue As String, parMode As Integer) As String
            Return XSSHtmlEncode(parValue, parMode)
        End Function
    End Module
End Namespace
