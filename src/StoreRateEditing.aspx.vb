Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Collections.Generic
Imports System.Reflection
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text.RegularExpressions
Imports System

Partial Class PharmacyStore_StoreRateEditing
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the shared helper that this page uses to run client script (ShowError, DateFunction)
    ''' and to write the error log.
    ''' </summary>
    Dim decimalCount As Decimal
    Dim _genFun As New GenFunction
    Dim _PharmacyStoreBLL As New PharmacyStoreBLL
    Dim OpStock As Double = 0
    Dim OpValue As Double = 0
    ''' <summary>
    ''' On the first request, reads the rate-editing parameters into hidden fields that the client
    ''' and btSave_Click use. On every postback, re-registers the DateFunction client script.
    ''' Exceptions are only logged, so a failed parameter load leaves the hidden fields at their
    ''' markup defaults.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        Try
            ' Runs on every request, first load or postback, before any parameter or script work.
            _genFun.CheckSession()
            If Not IsPostBack Then
                Dim dtDecimalScale As New DataTable
                dtDecimalScale = _PharmacyStoreBLL.GetParamForRateEditing()
                If IsNothing(dtDecimalScale) = False And dtDecimalScale.Rows.Count > 0 Then
                    ' The inventory decimal scale goes to the client through hdnDecimalRound. The
                    ' server side of this page does not read it back.
                    hdnDecimalRound.Value = dtDecimalScale.Rows(0)("HON_INVENTORYDECIMAL")
                    ' Only an exact "Y" turns on the reason requirement that btSave_Click enforces
                    ' through hidLogReason. Any other value sets "N".
                    If dtDecimalScale.Rows(0)("HOC_LOGREASON") = "Y" Then
                        hidLogReason.Value = "Y"
                    Else
                        hidLogReason.Value = "N"
                    End If
                End If

            Else
                ' This runs only on postbacks. Nothing in this method registers DateFunction on
                ' the first render.
                _genFun.RunScript(Me, "DateFunction();", False)
            End If

        Catch err As Exception
            ' A fresh local GenFunction is used for logging. It shadows the page field inside this
            ' handler. Each log line records the method name, the exception message and the
            ' request's raw URL.
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & err.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), err, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Validates every repeater row in order. The first failing row raises a client warning and
    ''' leaves the method, so nothing is saved. Only when all rows pass is the full list sent to
    ''' SaveRateEditing in a single call. A success then reloads the grid.
    ''' </summary>
    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click

        Dim objPharmacyStoreBLL As New PharmacyStoreBLL
        Dim rateMrp As Decimal
        Dim lstRateEditing As New List(Of RateEditingDto)
        Dim dtMinMaxRate As New DataTable
        Dim rateUnit As Decimal
        Dim isDate As Boolean
        Dim i As Integer
        Dim objRateEditingDto As RateEditingDto
        Try
            ' Both the visible item description and the hidden item code must be non-empty.
            ' Otherwise no row is examined and the "Select a valid brand" warning is shown.
            If txtItemDesc.Value.Length > 0 And hidItemCode.Value.Length > 0 Then
                With Me.rptRateEditing
                    For i = 0 To Me.rptRateEditing.Items.Count - 1
                        ' A blank MRP box counts as 0. Non-numeric text fails the implicit Decimal
                        ' conversion, and the outer handler turns that into the generic error
                        ' message.
                        If CType(.Items(i).FindControl("txtMrp"), HtmlInputText).Value.Trim.Length = 0 Then
                            rateMrp = 0
                        Else
                            rateMrp = CType(.Items(i).FindControl("txtMrp"), HtmlInputText).Value
                        End If
                        If CType(.Items(i).FindControl("txtRate"), HtmlInputText).Value.Trim.Length = 0 Then
                            rateUnit = 0
                        Else
                            rateUnit = CType(.Items(i).FindControl("txtRate"), HtmlInputText).Value
                        End If
                        ' The purchase and MRP limits are fetched for the selected item and the
                        ' session store counter. Only the first returned row is consulted.
                        dtMinMaxRate = objPharmacyStoreBLL.GetMinMaxRateForRateEditing(hidItemCode.Value.Trim, Session("StoreCounter"))
                        If IsNothing(dtMinMaxRate) = False And dtMinMaxRate.Rows.Count > 0 Then
                            ' A limit of zero or less means "no limit". With both limits positive,
                            ' the value must lie within the inclusive range. With only one
                            ' positive, only that side is checked. Example: min 10, max 0 rejects
                            ' 8, but accepts 10 and 500.
                            If dtMinMaxRate.Rows(0)("ITN_PURMINRATE") > 0 And dtMinMaxRate.Rows(0)("ITN_PURMAXRATE") > 0 Then
                                If rateUnit < dtMinMaxRate.Rows(0)("ITN_PURMINRATE") Or rateUnit > dtMinMaxRate.Rows(0)("ITN_PURMAXRATE") Then
                                    _genFun.RunScript(Me, "ShowError('Warning','Pur Rate(Batch No. -" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text & ") must be between " & dtMinMaxRate.Rows(0)("ITN_PURMINRATE") & " and " & dtMinMaxRate.Rows(0)("ITN_PURMAXRATE") & "')", False)
                                    Exit Sub
                                End If
                            ElseIf dtMinMaxRate.Rows(0)("ITN_PURMINRATE") > 0 Then
                                If rateUnit < dtMinMaxRate.Rows(0)("ITN_PURMINRATE") Then
                                    _genFun.RunScript(Me, "ShowError('Warning','Pur Rate(Batch No-" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text & ") must be greater than " & dtMinMaxRate.Rows(0)("ITN_PURMINRATE") & "')", False)
                                    Exit Sub
                                End If
                            ElseIf dtMinMaxRate.Rows(0)("ITN_PURMAXRATE") > 0 Then
                                If rateUnit > dtMinMaxRate.Rows(0)("ITN_PURMAXRATE") Then
                                    _genFun.RunScript(Me, "ShowError('Warning','Pur Rate(Batch No-" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text & ") must be less than " & dtMinMaxRate.Rows(0)("ITN_PURMAXRATE") & "')", False)
                                    Exit Sub
                                End If
                            End If
                            'end of pur rate

                            'mrp rate
                            If dtMinMaxRate.Rows(0)("ITN_MRPMINRATE") > 0 And dtMinMaxRate.Rows(0)("ITN_MRPMAXRATE") > 0 Then
                                If rateMrp < dtMinMaxRate.Rows(0)("ITN_MRPMINRATE") Or rateMrp > dtMinMaxRate.Rows(0)("ITN_MRPMAXRATE") Then
                                    _genFun.RunScript(Me, "ShowError('Warning','MRP(Batch No-" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text & ") must be between " & dtMinMaxRate.Rows(0)("ITN_MRPMINRATE") & " and " & dtMinMaxRate.Rows(0)("ITN_MRPMAXRATE") & "')", False)
                                    Exit Sub
                                End If
                            ElseIf dtMinMaxRate.Rows(0)("ITN_MRPMINRATE") > 0 Then
                                If rateMrp < dtMinMaxRate.Rows(0)("ITN_MRPMINRATE") Then
                                    _genFun.RunScript(Me, "ShowError('Warning','Selling rate(Batch No-" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text & ") must be greater than " & dtMinMaxRate.Rows(0)("ITN_MRPMINRATE") & "')", False)
                                    Exit Sub
                                End If
                            ElseIf dtMinMaxRate.Rows(0)("ITN_MRPMAXRATE") > 0 Then
                                If rateMrp > dtMinMaxRate.Rows(0)("ITN_MRPMAXRATE") Then
                                    _genFun.RunScript(Me, "ShowError('Warning','Selling rate(Batch No-" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text & ") must be less than " & dtMinMaxRate.Rows(0)("ITN_MRPMAXRATE") & "')", False)
                                    Exit Sub
                                End If
                            End If
                            'End MRP Rate
                        End If
                        ' The expiry date is mandatory. A row without a batch number is identified
                        ' by its one-based position, so the third row reports Sl# 3. Otherwise the
                        ' batch number is named.
                        If CType(.Items(i).FindControl("txtExpDate"), HtmlInputText).Value.Trim.Length = 0 And CType(.Items(i).FindControl("lblBatchNo"), Label).Text.Trim.Length = 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Should Enter Expiry Date Of Sl#  " & i + 1 & " ')", False)
                            CType(.Items(i).FindControl("txtExpDate"), HtmlInputText).Focus()
                            Exit Sub
                        ElseIf CType(.Items(i).FindControl("txtExpDate"), HtmlInputText).Value.Trim.Length = 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Should Enter Expiry Date Of Batch No-" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text & " ')", False)
                            CType(.Items(i).FindControl("txtExpDate"), HtmlInputText).Focus()
                            Exit Sub
                        End If

                        ' An MRP below the purchase rate is rejected only while hidMRPLessStk is
                        ' "N". Example: rate 50 and MRP 45 fail under "N" but pass for any other
                        ' flag value.
                        If rateMrp < rateUnit And hidMRPLessStk.Value = "N" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Selling rate(Batch No-" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text & ") should be greater than purchase rate')", False)
                            CType(.Items(i).FindControl("txtMrp"), HtmlInputText).Focus()
                            Exit Sub
                        End If

                        ' Tax follows the same required-field rule as the expiry date. In the
                        ' batch message, single quotes in the batch number are doubled before the
                        ' number is placed inside the script string.
                        If CType(.Items(i).FindControl("txtTax"), HtmlInputText).Value.Trim.Length = 0 And CType(.Items(i).FindControl("lblBatchNo"), Label).Text.Trim.Length = 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Should Enter a Tax of Sl#  " & i + 1 & " ')", False)
                            CType(.Items(i).FindControl("txtTax"), HtmlInputText).Focus()
                            Exit Sub
                        ElseIf CType(.Items(i).FindControl("txtTax"), HtmlInputText).Value.Trim.Length = 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Should Enter a Tax for Batch No-" & CType(.Items(i).FindControl("lblBatchNo"), Label).Text.Replace("'", "''") & " ')", False)
                            CType(.Items(i).FindControl("txtTax"), HtmlInputText).Focus()
                            Exit Sub
                        End If

                        ' The reason is checked through hdnremark, not the visible txtReason, and
                        ' only when Page_Load set hidLogReason to "Y". Because it sits in the
                        ' loop, the check fires on the first row.
                        If Len(Trim(hdnremark.Value)) <= 0 And hidLogReason.Value = "Y" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Reason cannot be empty')", True)
                            txtReason.Focus()
                            Exit Sub
                        End If

                        objRateEditingDto = New RateEditingDto
                        ' The expiry text must parse as dd/MM/yyyy through the helper's date
                        ' conversion. When it does not, the row is rejected before any further
                        ' field is copied into the DTO.
                        isDate = _genFun.ConvertToDate(CType(.Items(i).FindControl("txtExpDate"), HtmlInputText).Value, objRateEditingDto.ExpDate, "dd/MM/yyyy")
                        If isDate = False Then
                            _genFun.RunScript(Me, "ShowError('Warning','Not a valid date ');", True)
                            CType(.Items(i).FindControl("txtExpDate"), HtmlInputText).Focus()
                            Exit Sub
                        End If
                        ' The rate type codes N, P or B come from the dropdowns that
                        ' rptRateEditing_ItemDataBound preselected from the stored values.
                        objRateEditingDto.PurType = CType(.Items(i).FindControl("ddlRateUnit"), DropDownList).SelectedValue
                        objRateEditingDto.PurRate = Convert.ToDouble(rateUnit)

                        objRateEditingDto.MrpType = CType(.Items(i).FindControl("ddlMrpUnit"), DropDownList).SelectedValue
                        objRateEditingDto.Mrp = Convert.ToDouble(rateMrp)
                        ' The original MRP box must hold a number. A blank or non-numeric value
                        ' makes CDbl throw, and the outer handler reports the generic error.
                        objRateEditingDto.OriginalMrp = CDbl(CType(.Items(i).FindControl("txtOriginalMrp"), HtmlInputText).Value)

                        ' The tax code is taken from the hidden field only when both the visible
                        ' tax text and the hidden code are non-empty. Otherwise an empty code is
                        ' sent.
                        If CType(.Items(i).FindControl("txtTax"), HtmlInputText).Value.Length > 0 And CType(.Items(i).FindControl("hdnTax"), HtmlInputHidden).Value.Length > 0 Then
                            objRateEditingDto.TaxCode = CType(.Items(i).FindControl("hdnTax"), HtmlInputHidden).Value
                        Else
                            objRateEditingDto.TaxCode = ""
                        End If

                        ' The document number, document type and serial number identify which
                        ' stock row the edited rates belong to.
                        objRateEditingDto.ItemDocNo = CType(.Items(i).FindControl("hdnDocno"), HtmlInputHidden).Value
                        objRateEditingDto.DocType = CType(.Items(i).FindControl("hdnDocType"), HtmlInputHidden).Value

                        objRateEditingDto.SlNo = CType(.Items(i).FindControl("hdnItemSlno"), HtmlInputHidden).Value

                        lstRateEditing.Add(objRateEditingDto)
                    Next
                End With
                Dim stRes As New Object

                ' The remark has its single quotes doubled before saving. The item code and store
                ' counter are the same values used for the limit lookup.
                stRes = New PharmacyStoreBLL().SaveRateEditing(lstRateEditing, hidItemCode.Value.Trim, Session("StoreCounter"), txtItemDesc.Value, hdnremark.Value.Replace("'", "''"))
                ' The result is acted on only when it is a Boolean. Any other type produces no
                ' message at all.
                If TypeOf stRes Is Boolean Then
                    If stRes Then
                        ' On success, the reason fields are cleared so the next save must supply a
                        ' new one, and the grid is rebound to show the stored values.
                        txtReason.Value = ""
                        hdnremark.Value = ""
                        _genFun.RunScript(Me, "ShowError('Info','Data Saved Successfully')", False)
                        FillRepeater()
                    Else
                        _genFun.RunScript(Me, "ShowError('Error','There is an Error')", False)
                    End If
                End If
            Else
                _genFun.RunScript(Me, "ShowError('Warning','Select a valid brand')", True)
                Exit Sub
            End If

        Catch err As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & err.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), err, "", "")
            _genFun.RunScript(Me, "ShowError('Error','There is an Error')", False)
        End Try
    End Sub

    ''' <summary>
    ''' Serves the client's autocomplete. It returns an HTML list chosen by paramData("Type"):
    ''' "Items" searches medicines, "Tax" searches tax codes, and any other type returns an empty
    ''' string. sFilter is the search text, and CtrlId is echoed back for tax picks. Failures return
    ''' "Error Happens".
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadAjax(ByVal paramData As Dictionary(Of String, String)) As String
        Dim _PharmacyStoreBLL As New PharmacyStoreBLL
        Dim dt As New DataTable
        Dim sbHtml As New System.Text.StringBuilder()
        sbHtml.Append("")
        Try
            ' Len of a missing session value is 0, so an absent UserCode yields the Session
            ' Expired list instead of data.
            If Len(HttpContext.Current.Session("UserCode")) <= 0 Then
                sbHtml.AppendLine("<Ul>")
                sbHtml.AppendLine("<li><a><span style='color:red'>Session Expired</span></a><li>")
                sbHtml.AppendLine("</Ul>")
                Return sbHtml.ToString

            End If

            Select Case paramData("Type")
                Case "Items"

                    Dim strfilter As String = ""
                    If paramData("sFilter").Trim.Length > 0 Then
                        ' A non-empty filter adds a contains-match on item code, description or
                        ' alias. The text is upper-cased and its quotes doubled. An empty filter
                        ' adds no condition.
                        strfilter = " And (MEDDESC.IT_CODE LIKE '%" & paramData("sFilter").ToUpper.Replace("'", "''") & "%' " & " OR MEDDESC.ITC_DESC like '%" & paramData("sFilter").ToUpper.Replace("'", "''") & "%' OR MEDDESC.ITC_ALIAS LIKE '%" & paramData("sFilter").ToUpper.Replace("'", "''") & "%')"
                    End If
                    dt = _PharmacyStoreBLL.GetMedItems(strfilter)
                    If dt.Rows.Count > 0 Then
                        sbHtml.AppendLine("<Ul>")
                        For Each dr As DataRow In dt.Rows
                            ' Each entry calls SelectMedicine with the description, URL-encoded
                            ' code, alias and the MRP-less-than-stock flag. Its visible text is
                            ' "description(alias)" with the filter matches highlighted.
                            sbHtml.AppendLine("<li>" &
                                       "<a href=""javascript:SelectMedicine('" & ScriptArgument(dr("ITC_DESC").ToString()) & "','" & HttpContext.Current.Server.UrlEncode(dr("IT_CODE")) & "','" & ScriptArgument(dr("ITC_ALIAS").ToString()) & "','" & ScriptArgument(dr("ITC_MRPLESS_STOCKVAL").ToString()) & "');"">" & HighlightText(dr("ITC_DESC").ToString() & "(" & dr("ITC_ALIAS").ToString() & ")", paramData("sFilter")) & "</a></li>")
                        Next
                    End If
                    ' An empty result still returns a list, holding the single "No Data Found"
                    ' entry.
                    If dt.Rows.Count > 0 Then
                        sbHtml.AppendLine("</Ul>")
                    Else
                        sbHtml.AppendLine("<Ul>")
                        sbHtml.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                        sbHtml.AppendLine("</Ul>")
                    End If
                Case "Tax"

                    dt = _PharmacyStoreBLL.GetTax(paramData("sFilter"))
                    If dt.Rows.Count > 0 Then
                        sbHtml.AppendLine("<Ul>")
                        For Each dr As DataRow In dt.Rows
                            ' CtrlId is passed back into SelectTax so the client knows which row's
                            ' tax box the chosen code belongs to.
                            sbHtml.AppendLine("<li>" &
                                         "<a href=""javascript:SelectTax('" & ScriptArgument(dr("TXC_DESC").ToString()) & "','" & ScriptArgument(dr("TX_CODE").ToString()) & "','" & ScriptArgument(paramData("CtrlId")) & "');"">" & HighlightText(dr("TXC_DESC").ToString(), paramData("sFilter")) & "</a></li>")
                        Next
                    End If
                    If dt.Rows.Count > 0 Then
                        sbHtml.AppendLine("</Ul>")
                    Else
                        sbHtml.AppendLine("<Ul>")
                        sbHtml.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                        sbHtml.AppendLine("</Ul>")
                    End If
            End Select
            Return sbHtml.ToString
        Catch err As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & err.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), err, "", "")
            Return "Error Happens"
        End Try
    End Function

    Private Shared Function ScriptArgument(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025"))
    End Function

    ''' <summary>
    ''' Wraps every case-insensitive literal occurrence of filter in a red span, HTML-encoding the
    ''' text between matches. pos marks the end of the previous match. Example: "Paracetamol" with
    ''' "CE" gives Para&lt;span style='color:red'&gt;ce&lt;/span&gt;tamol. A null or empty filter
    ''' returns the whole text encoded.
    ''' </summary>
    Private Shared Function HighlightText(ByVal text As String, ByVal filter As String) As String
        Dim sb As New System.Text.StringBuilder()
        Dim pos As Integer = 0
        If Not String.IsNullOrEmpty(filter) Then
            For Each m As Match In Regex.Matches(text, Regex.Escape(filter), RegexOptions.IgnoreCase)
                sb.Append(HttpUtility.HtmlEncode(text.Substring(pos, m.Index - pos)))
                sb.Append("<span style='color:red'>").Append(HttpUtility.HtmlEncode(m.Value)).Append("</span>")
                pos = m.Index + m.Length
            Next
        End If
        sb.Append(HttpUtility.HtmlEncode(text.Substring(pos)))
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Loads the category, group, margin and alias of the selected item, then binds its stock rows.
    ''' hdnMarginValue must be set before FillRepeater runs, because rptRateEditing_ItemDataBound
    ''' uses it to default missing MRPs.
    ''' </summary>
    Protected Sub btnItemDetails_ServerClick(sender As Object, e As EventArgs) Handles btnItemDetails.ServerClick
        Try
            If txtItemDesc.Value.Length > 0 And hidItemCode.Value.Length > 0 Then
                Dim dtItemCatGrpDetails As New DataTable
                dtItemCatGrpDetails = _PharmacyStoreBLL.GetItemCatDetailsForRateEditing(hidItemCode.Value.Trim, Session("StoreCounter"))
                If dtItemCatGrpDetails.Rows.Count > 0 Then
                    lblCategory.Text = dtItemCatGrpDetails.Rows(0)("MCC_DESC")
                    hdnCategory.Value = dtItemCatGrpDetails.Rows(0)("MC_CODE")
                    lblGroup.Text = dtItemCatGrpDetails.Rows(0)("MGC_DESC")
                    hdnGroupID.Value = dtItemCatGrpDetails.Rows(0)("MG_CODE")
                    hdnMarginValue.Value = dtItemCatGrpDetails.Rows(0)("itn_margin")
                    lblItemCode.Text = dtItemCatGrpDetails.Rows(0)("itc_alias")

                End If
                ' The grid is rebound even when no category row was found. In that case the labels
                ' and the margin keep their previous values.
                FillRepeater()
            Else
                _genFun.RunScript(Me, "ShowError('Warning','Select a valid brand')", True)
                Exit Sub
            End If
        Catch err As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & err.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), err, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Binds the stock rows of the selected item for the session store counter. When none are
    ''' returned, the repeater is emptied and a warning is shown. Exceptions are only logged.
    ''' </summary>
    Public Sub FillRepeater()
        Try
            Dim dtItem As New DataTable
            dtItem = _PharmacyStoreBLL.GetItemStockDetailsByItemCodeForRateEditing(hidItemCode.Value.Trim, Session("StoreCounter"))
            If dtItem.Rows.Count > 0 And IsNothing(dtItem) = False Then
                Me.rptRateEditing.DataSource = dtItem
                Me.rptRateEditing.DataBind()
            Else
                Me.rptRateEditing.DataSource = Nothing
                Me.rptRateEditing.DataBind()
                _genFun.RunScript(Me, "ShowError('Warning','No stock found for this item')", False)
                Exit Sub
            End If
        Catch err As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & err.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), err, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each data row. It preselects both unit dropdowns from their hidden stored codes, so
    ''' any code other than "N" or "P" shows as "B".
    ''' </summary>
    Protected Sub rptRateEditing_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles rptRateEditing.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If CType(e.Item.FindControl("hdnPurRateType"), HtmlInputHidden).Value = "N" Then
                CType(e.Item.FindControl("ddlRateUnit"), DropDownList).SelectedValue = "N"
            ElseIf CType(e.Item.FindControl("hdnPurRateType"), HtmlInputHidden).Value = "P" Then
                CType(e.Item.FindControl("ddlRateUnit"), DropDownList).SelectedValue = "P"
            Else
                CType(e.Item.FindControl("ddlRateUnit"), DropDownList).SelectedValue = "B"
            End If

            If CType(e.Item.FindControl("hdnMrpRateType"), HtmlInputHidden).Value = "N" Then
                CType(e.Item.FindControl("ddlMrpUnit"), DropDownList).SelectedValue = "N"
            ElseIf CType(e.Item.FindControl("hdnMrpRateType"), HtmlInputHidden).Value = "P" Then
                CType(e.Item.FindControl("ddlMrpUnit"), DropDownList).SelectedValue = "P"
            Else
                CType(e.Item.FindControl("ddlMrpUnit"), DropDownList).SelectedValue = "B"
            End If

            ' When the bound MRP is zero or less and the item margin is positive, the MRP is set
            ' to rate × (1 + margin / 100). Example: rate 100 with margin 12.5 gives 112.5. The
            ' string values are compared numerically through implicit conversion.
            If CType(e.Item.FindControl("txtMrp"), HtmlInputText).Value <= 0 AndAlso hdnMarginValue.Value > 0 Then
                CType(e.Item.FindControl("txtMrp"), HtmlInputText).Value = CDec(CType(e.Item.FindControl("txtRate"), HtmlInputText).Value) + CDec(CType(e.Item.FindControl("txtRate"), HtmlInputText).Value) * CDec(hdnMarginValue.Value) / 100
            End If

        End If
    End Sub

    ''' <summary>
    ''' Formats a possibly DBNull date for display. DBNull becomes an empty string, and any other
    ''' value is converted with CDate and formatted as dd/MM/yyyy.
    ''' </summary>
    Protected Function DateNULLcheck(ObjDate As Object) As String
        If IsDBNull(ObjDate) Then
            Return ""
        Else
            Dim objGenFun As New GenFunction
            Return objGenFun.GetDateString(CDate(ObjDate), "dd/MM/yyyy")
        End If
    End Function

    ''' <summary>
    ''' Clears the visible selection and empties the grid. Clearing txtItemDesc alone makes
    ''' btSave_Click and btnItemDetails_ServerClick refuse to proceed, since both require a
    ''' non-empty description.
    ''' </summary>
    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        txtItemDesc.Value = ""
        lblItemCode.Text = ""
        lblCategory.Text = ""
        lblGroup.Text = ""
        txtReason.Value = ""
        Me.rptRateEditing.DataSource = Nothing
        Me.rptRateEditing.DataBind()
        txtItemDesc.Focus()
    End Sub
End Class
