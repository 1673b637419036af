' Serves a web page where discount categories are linked to accounts and shown in a paged grid
' under one of three views: pending, marked, or all. Each view button rebinds the grid through
' FillRepeater, and the view's name is kept in hdnAttrId so that paging, search and clear can
' rebind the same view through FillRepeaterByStatus. FillMarkedStatus stores the three row counts
' in the button values, and Page_Load reads those values to choose a visibility mode. LoadAjax is
' a separate static web method that returns account suggestions as an HTML list.
Imports System.Web
Imports System.Web.Services
Imports System.Text.RegularExpressions
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Collections.Generic

Public Class FA_DiscountCategoryMarking
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Both helpers are created with each page instance, so every request gets new ones; the Shared
    ''' LoadAjax cannot use them and makes its own.
    ''' </summary>
    Dim _genFun As New GenFunction
    Dim _FAInterfaceBLL As New FAInterfaceBLL

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            _genFun.CheckSession()

            If Not IsPostBack Then
                FillMarkedStatus()
                _genFun.RunScript(Me, "SetVisibility('N')", True)
            End If

            ' Page_Load runs before the click handlers, so these counts are the posted values, or
            ' the ones FillMarkedStatus just set on first load.
            If btnTotal.Value = "" Or btnTotal.Value = "0" Then
                _genFun.RunScript(Me, "SetVisibility('N')", True)
            Else
                If btnMarkPending.Value = 0 AndAlso btnMarked.Value > 0 Then
                    _genFun.RunScript(Me, "SetVisibility('T')", True)
                Else
                    _genFun.RunScript(Me, "SetVisibility('A')", True)
                End If
            End If

        Catch ex As Exception
            _genFun.AddToLogFile("FA_DiscountCategoryMarking: Page_Load:" & ex.Message, Nothing, "", "")
        End Try
    End Sub

    Protected Sub btnMarkPending_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarkPending.ServerClick
        Try
            ' Resets to the first page, because the new list may have fewer pages than the index
            ' that was current.
            grdMarking.PageIndex = 0
            Me.FillRepeater(True)
            _genFun.RunScript(Me, "SetActiveButtonClass('btnMarkPending');", True)
            Me.hdnAttrId.Value = "btnMarkPending"
            ' The search box is cleared after binding, so a view switch always shows the
            ' unfiltered list.
            txtSearch.Value = Nothing
        Catch ex As Exception
            _genFun.AddToLogFile("FA_DiscountCategoryMarking: btnMarkPending_ServerClick:" & ex.Message, Nothing, "", "")
        End Try
    End Sub

    Protected Sub btnMarked_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarked.ServerClick
        Try
            grdMarking.PageIndex = 0
            Me.FillRepeater(False)
            _genFun.RunScript(Me, "SetActiveButtonClass('btnMarked');", True)
            Me.hdnAttrId.Value = "btnMarked"
            txtSearch.Value = Nothing
        Catch ex As Exception
            _genFun.AddToLogFile("FA_DiscountCategoryMarking: btnMarked_ServerClick:" & ex.Message, Nothing, "", "")
        End Try
    End Sub

    Protected Sub btnTotal_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTotal.ServerClick
        Try
            grdMarking.PageIndex = 0
            Me.FillRepeater(False, "ALL")
            _genFun.RunScript(Me, "SetActiveButtonClass('btnTotal');", True)
            Me.hdnAttrId.Value = "btnTotal"
            txtSearch.Value = Nothing
        Catch ex As Exception
            _genFun.AddToLogFile("FA_DiscountCategoryMarking: btnTotal_ServerClick:" & ex.Message, Nothing, "", "")
        End Try
    End Sub

    Protected Sub btSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSave.ServerClick
        ' Only rows where the hidden account code and the visible account text are both non-empty
        ' go into the list; rows left blank are not sent to SaveDiscountCategoryMapping.
        Dim lstMapData As New List(Of FAAccountMapDto)
        Try
            With grdMarking
                For i = 0 To grdMarking.Rows.Count - 1
                    Dim mapdto As New FAAccountMapDto
                    If CType(.Rows(i).FindControl("hdnAccCode"), HtmlInputHidden).Value.Trim <> "" And Not CType(.Rows(i).FindControl("txtAccount"), HtmlInputText).Value.Trim = "" Then
                        mapdto.AccountCode1 = CType(.Rows(i).FindControl("hdnAccCode"), HtmlInputHidden).Value
                        mapdto.HospitalCode = Session("HoCode")
                        mapdto.MainCode = CType(.Rows(i).FindControl("hdnDisCatCode"), HtmlInputHidden).Value
                        lstMapData.Add(mapdto)
                    End If
                Next
            End With

            Dim res As Object = _FAInterfaceBLL.SaveDiscountCategoryMapping(lstMapData)

            ' A true result refreshes the counts and switches to the marked view on page 0. A
            ' false result shows an error. A non-Boolean result shows nothing.
            If TypeOf (res) Is Boolean Then
                If CType(res, Boolean) = True Then
                    _genFun.RunScript(Me, "ShowError('Info','Data Saved Successfully')", True)
                    FillMarkedStatus()
                    grdMarking.PageIndex = 0
                    Me.FillRepeater(False)
                    _genFun.RunScript(Me, "SetActiveButtonClass('btnMarked');", True)
                    Me.hdnAttrId.Value = "btnMarked"
                Else
                    _genFun.RunScript(Me, "ShowError('Error','There is an Error')", True)
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message _
                                       & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Error','There is an Error')", True)
        End Try
    End Sub

    Protected Sub grdMarking_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdMarking.PageIndexChanging
        Try
            ' Rebinds with the current search text and the view stored in hdnAttrId, so paging
            ' keeps the same filter.
            grdMarking.PageIndex = e.NewPageIndex
            FillRepeaterByStatus(txtSearch.Value)
        Catch ex As Exception
            _genFun.AddToLogFile("FA_DiscountCategoryMarking: grdMarking_PageIndexChanging:" & ex.Message, Nothing, "", "")
        End Try
    End Sub

    Protected Sub btnView_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnView.ServerClick
        Try
            FillRepeaterByStatus(txtSearch.Value)
        Catch ex As Exception
            _genFun.AddToLogFile("FA_DiscountCategoryMarking: btnView_ServerClick:" & ex.Message, Nothing, "", "")
        End Try
    End Sub

    Protected Sub btnClear_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.ServerClick
        Try
            txtSearch.Value = Nothing
            grdMarking.PageIndex = 0
            ' With the keyword cleared, the current view is rebound unfiltered from page 0.
            FillRepeaterByStatus(txtSearch.Value)
        Catch ex As Exception
            _genFun.AddToLogFile("FA_DiscountCategoryMarking: btnClear_ServerClick:" & ex.Message, Nothing, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Static page method called from client script. It checks the session itself through
    ''' HttpContext and returns either an HTML fragment or the literal text "Error Happens" when any
    ''' exception occurs, including a missing "Type", "sFilter" or "CtrlId" key in paramData.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function LoadAjax(paramData As Dictionary(Of String, String)) As String
        Dim _FAInterfaceBLL As New FAInterfaceBLL
        Dim dt As DataTable
        Dim sbHtml As New Text.StringBuilder
        Try

            ' Len of a missing session value is 0, so an absent UserCode produces the "Session
            ' Expired" list instead of results.
            If Len(HttpContext.Current.Session("UserCode")) <= 0 Then

                sbHtml.AppendLine("<Ul>")
                sbHtml.AppendLine("<li><a><span style='color:red'>Session Expired</span></a><li>")
                sbHtml.AppendLine("</Ul>")

                Return sbHtml.ToString()

            End If

            ' Only the "Account" type is handled; any other Type returns an empty string.
            Select Case paramData("Type")

                Case "Account"

                    dt = _FAInterfaceBLL.GetAccountMaster(paramData("sFilter"))

                    If dt.Rows.Count > 0 Then

                        sbHtml.AppendLine("<Ul>")
                    End If

                    For Each dr As DataRow In dt.Rows
                        ' The description and control id pass through ScriptArgument because they
                        ' sit inside a JavaScript string in a double-quoted href. NACC_CODE is
                        ' written unquoted, as a bare script literal. The visible text is
                        ' HTML-encoded, with filter matches highlighted.
                        sbHtml.AppendLine("<li><a href=" & ControlChars.Quote & "javascript:SelectAccount('" & ScriptArgument(dr("CACC_DESC").ToString) & "'," & dr("NACC_CODE") & ",'" & ScriptArgument(paramData("CtrlId")) & "');" & ControlChars.Quote & ">" & HighlightMatches(dr("CACC_DESC").ToString, paramData("sFilter")) & "</a></li>")
                    Next

                    If dt.Rows.Count > 0 Then
                        sbHtml.AppendLine("</Ul>")
                    Else
                        sbHtml.AppendLine("<Ul>")
                        sbHtml.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                        sbHtml.AppendLine("</Ul>")

                    End If
            End Select

            Return sbHtml.ToString()

        Catch ex As Exception
            Dim _genFun As New GenFunction()
            _genFun.AddToLogFile("Failed to LoadAjax :" & ex.Message, Nothing, "", "")
            Return "Error Happens"
        End Try

    End Function

    Private Shared Function ScriptArgument(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025"))
    End Function

    ''' <summary>
    ''' Splits the text at each case-insensitive literal match of the filter; Regex.Escape makes
    ''' characters such as "." match literally. Gaps and tail are HTML-encoded. Each match is output
    ''' as the encoded filter in a red span, for example text "Cash" with filter "CA" gives
    ''' "&lt;span…&gt;CA&lt;/span&gt;sh".
    ''' </summary>
    Private Shared Function HighlightMatches(ByVal text As String, ByVal filter As String) As String
        Dim sb As New Text.StringBuilder
        Dim last As Integer = 0
        If Not String.IsNullOrEmpty(filter) Then
            For Each m As Match In Regex.Matches(text, Regex.Escape(filter), RegexOptions.IgnoreCase)
                sb.Append(HttpUtility.HtmlEncode(text.Substring(last, m.Index - last)))
                sb.Append("<span style='color:red'>").Append(HttpUtility.HtmlEncode(filter)).Append("</span>")
                last = m.Index + m.Length
            Next
        End If
        sb.Append(HttpUtility.HtmlEncode(text.Substring(last)))
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The pending flag and the all marker together select the view: (True,"") is pending,
    ''' (False,"") is marked, and (False,"ALL") is every row. strKeywd is passed through as the
    ''' search filter.
    ''' </summary>
    Sub FillRepeater(ByVal pending As Boolean, Optional ByVal all As String = "", Optional ByVal strKeywd As String = Nothing)
        Try
            Dim dtMarking As DataTable = _FAInterfaceBLL.GetDiscountCategoryMapping(Session("HoCode"), pending, all, strKeywd)

            If dtMarking.Rows.Count > 0 And Not IsNothing(dtMarking) Then
                grdMarking.DataSource = dtMarking
                grdMarking.DataBind()
            Else
                ' Binding Nothing empties the grid, so stale rows from an earlier view do not
                ' remain, and a warning is shown.
                grdMarking.DataSource = Nothing
                grdMarking.DataBind()
                _genFun.RunScript(Me, "ShowError('Warning','No data Found')", False)
                Exit Sub
            End If

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message _
                                       & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs three unfiltered queries only to count rows, and stores those counts in the view
    ''' buttons' values for Page_Load to read.
    ''' </summary>
    Sub FillMarkedStatus()
        Try
            Dim dtPending As DataTable = _FAInterfaceBLL.GetDiscountCategoryMapping(Session("HoCode"), True, "", Nothing)
            If dtPending.Rows.Count > 0 And Not IsNothing(dtPending) Then
            Else
                ' When nothing is pending, registers script that clicks btnTotal in the browser,
                ' so the page moves to the all-rows view.
                _genFun.RunScript(Me, "$('#btnTotal').trigger('click')", True)
            End If
            btnMarkPending.Value = dtPending.Rows.Count

            Dim dtMarked As DataTable = _FAInterfaceBLL.GetDiscountCategoryMapping(Session("HoCode"), False, "", Nothing)
            btnMarked.Value = dtMarked.Rows.Count

            Dim dtTotal As DataTable = _FAInterfaceBLL.GetDiscountCategoryMapping(Session("HoCode"), False, "ALL", Nothing)
            btnTotal.Value = dtTotal.Rows.Count

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message _
                                       & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for database nulls, otherwise the date as dd/MM/yyyy. Being
    ''' Protected, it can be called from the page markup.
    ''' </summary>
    Protected Function DateNULLcheck(ByVal ObjDate As Object) As String
        If IsDBNull(ObjDate) Then
            Return ""
        Else
            Return _genFun.GetDateString(CDate(ObjDate), "dd/MM/yyyy")
        End If
    End Function

    ''' <summary>
    ''' Dispatches on the view name that the view buttons stored in hdnAttrId. If the field is empty
    ''' or holds any other value, nothing is bound.
    ''' </summary>
    Sub FillRepeaterByStatus(Optional ByVal strKeywd As String = Nothing)
        Try
            Select Case hdnAttrId.Value
                Case "btnMarkPending"
                    Me.FillRepeater(True, "", strKeywd)
                    _genFun.RunScript(Me, "SetActiveButtonClass('btnMarkPending');", True)
                    Me.hdnAttrId.Value = "btnMarkPending"
                Case "btnMarked"
                    Me.FillRepeater(False, "", strKeywd)
                    _genFun.RunScript(Me, "SetActiveButtonClass('btnMarked');", True)
                    Me.hdnAttrId.Value = "btnMarked"
                Case "btnTotal"
                    Me.FillRepeater(False, "ALL", strKeywd)
                    _genFun.RunScript(Me, "SetActiveButtonClass('btnTotal');", True)
                    Me.hdnAttrId.Value = "btnTotal"
            End Select
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message _
                                       & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Cuts a value to at most Len characters for display, for example "ABCDEF" with Len 4 gives
    ''' "ABCD". Database nulls give an empty string.
    ''' </summary>
    Protected Function TrimString(ByVal obj As Object, ByVal Len As Integer) As String
        If IsDBNull(obj) Then
            Return ""
        Else
            If obj.ToString.Trim.Length > Len Then
                Return obj.ToString.Substring(0, Len)
            Else
                Return obj.ToString
            End If
        End If
    End Function
End Class
