' Stand-in for the maker's MyWebTools library, which can't be had here: only the members that the
' pages call, working on the controls of the page that runs the request.
Imports System.Web.UI.HtmlControls

Namespace MyWebTools

    Public Module ObjCtrlTool

        Private ReadOnly Property CurrentPage As Control
            Get
                Return CType(HttpContext.Current.Handler, Control)
            End Get
        End Property

        ' Finds a control by ID in any letter case, within parParent's naming container, as
        ' FindControl does; the pages name some controls in another case than the views.
        Private Function FindCtrl(parParent As Control, parName As String) As Control
            For Each c As Control In parParent.Controls
                If String.Equals(c.ID, parName, StringComparison.OrdinalIgnoreCase) Then Return c
                If Not TypeOf c Is INamingContainer Then
                    Dim found = FindCtrl(c, parName)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        Public Function GetCtrlVal(parName As String) As Object
            Return GetCtrlVal(CurrentPage, parName)
        End Function

        ' The value of a control of the page, or of a grid row: "" when there is no such control.
        Public Function GetCtrlVal(parParent As Control, parName As String) As Object
            Dim c = FindCtrl(parParent, parName)
            If TypeOf c Is ICheckBoxControl Then Return DirectCast(c, ICheckBoxControl).Checked
            If TypeOf c Is ITextControl Then Return DirectCast(c, ITextControl).Text
            If TypeOf c Is HtmlInputControl Then Return DirectCast(c, HtmlInputControl).Value
            Return ""
        End Function

        Public Sub SetCtrlVal(parName As String, parValue As Object)
            Dim c = FindCtrl(CurrentPage, parName)
            If TypeOf c Is ListControl Then
                Dim lst = DirectCast(c, ListControl)
                lst.ClearSelection()
                Dim item = lst.Items.FindByValue(parValue & "")
                If item IsNot Nothing Then item.Selected = True
            ElseIf TypeOf c Is ITextControl Then
                DirectCast(c, ITextControl).Text = parValue & ""
            ElseIf TypeOf c Is HtmlInputControl Then
                DirectCast(c, HtmlInputControl).Value = parValue & ""
            End If
        End Sub

        Public Sub SetCtrlEnabled(parName As String, parEnabled As Boolean)
            Dim c = TryCast(FindCtrl(CurrentPage, parName), WebControl)
            If c IsNot Nothing Then c.Enabled = parEnabled
        End Sub

        Public Function GetCtrlToolTip(parParent As Control, parName As String) As String
            Return DirectCast(FindCtrl(parParent, parName), WebControl).ToolTip
        End Function

    End Module

    Public Module DDLTools
        ' Fills a list from the first two columns of parDT (value, text), after an item parFirstText
        ' whose value is empty.
        Public Sub BindData(parList As ListControl, parDT As DataTable, Optional parFirstText As String = Nothing, Optional parSelectedValue As String = Nothing, Optional parShowValue As Boolean = False, Optional parAutoPostBack As Boolean = False)
            parList.Items.Clear()
            If parFirstText IsNot Nothing Then parList.Items.Add(New ListItem(parFirstText, ""))
            For Each row As DataRow In parDT.Rows
                parList.Items.Add(New ListItem(If(parShowValue, row(0) & " ", "") & row(1), row(0) & ""))
            Next
            If parList.Items.FindByValue(parSelectedValue & "") IsNot Nothing Then parList.SelectedValue = parSelectedValue
            parList.AutoPostBack = parAutoPostBack
        End Sub
    End Module

    Public Class WebMsgBox
        ' Shows parMessage in an alert box when the page has loaded in the browser.
        Public Shared Sub Show(parMessage As String)
            Dim page = CType(HttpContext.Current.Handler, Page)
            page.ClientScript.RegisterStartupScript(GetType(WebMsgBox), parMessage, "alert(" & HttpUtility.JavaScriptStringEncode(parMessage, True) & ");", True)
        End Sub
    End Class

    Public Class UrlTool
        ' The parameters of the request's URL.
        Public Class GetUrlParams
            Public Function GetUrlParam(parName As String) As String
                Return HttpContext.Current.Request.QueryString(parName)
            End Function
        End Class
    End Class

End Namespace
