' Lists blood bags filtered by status, component and date range, and exports the same list to
' Excel. On first load it fills both dropdowns and a default period; `SetViewButton` runs on every
' request so its hiding script is registered again for each response. A search validates the
' inputs, parses the dates, queries `BloodBankBLL` twice with identical arguments, and binds one
' result to the repeater and the other to the grid used for export. A repeater row's
' `ViewComponents` command builds an HTML table of sub-components into a hidden field and opens a
' client dialog.
Imports System.Web
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Domain

Public Class BloodBank_SelectBagsWithStatus
    Inherits System.Web.UI.Page

    Protected WithEvents divPatientTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents DRPbagStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DRPcomponent As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtFRMdate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtTOdate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents spnDateControl As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnRptrSearch As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnRptrClear As Global.System.Web.UI.WebControls.Button
    Protected WithEvents rptBloodBagStock As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents divIitem As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LBLnodata As Global.System.Web.UI.WebControls.Label
    Protected WithEvents grdBagStatus As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents divNoData As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnRegistration As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnRegClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hiddivcontent As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnExportToExcel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents UPDpanel As Global.System.Web.UI.UpdatePanel
    Protected WithEvents ltrl1 As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents btnCloseImgUpload As Global.System.Web.UI.HtmlControls.HtmlInputSubmit
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shared helper used for parsing dates and for logging exceptions.
    ''' </summary>
    Private objGenFun As New GenFunction
    ''' <summary>
    ''' Dropdowns and default dates are filled only on the first request, so later postbacks keep
    ''' the user's selections.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            LoadBagStatus()
            LoadComponents()

            assignDefaultFilterPeriod()
        End If
        SetViewButton()
    End Sub
    ''' <summary>
    ''' Items come from the business layer, keyed by the trimmed session `HoCode`. "--Select--" at
    ''' index 0 is the entry `ValidateEntries` rejects. "Discarded Items" is appended last, and
    ''' `Items.Add(String)` gives it a value equal to its text.
    ''' </summary>
    Sub LoadBagStatus()
        Dim bllBloodbank As New BloodBankBLL()
        Dim dt As New DataTable
        dt = bllBloodbank.BagTypesAccordingToStatus(Trim(Session("HoCode")))
        DRPbagStatus.Items.Clear()
        DRPbagStatus.DataSource = dt
        DRPbagStatus.DataTextField = "BAGTYPES"
        DRPbagStatus.DataValueField = "IDCODE"
        DRPbagStatus.DataBind()
        DRPbagStatus.Items.Insert(0, "--Select--")
        DRPbagStatus.Items.Add("Discarded Items")
    End Sub

    ''' <summary>
    ''' "All" sits at index 0, and the search turns index 0 into an empty component string.
    ''' </summary>
    Public Sub LoadComponents()
        Dim bllBloodbank As New BloodBankBLL()
        Dim dt As New DataTable
        dt = bllBloodbank.GetBloodComponents

        DRPcomponent.Items.Clear()
        DRPcomponent.DataSource = dt
        DRPcomponent.DataTextField = "COMPNTNAME"
        DRPcomponent.DataValueField = "COMPNTCODE"
        DRPcomponent.DataBind()
        DRPcomponent.Items.Insert(0, "All")
    End Sub

    ''' <summary>
    ''' The branch is picked by trimmed, lower-cased text, with "whole blood" tested before "ready".
    ''' For example, "Partial Whole Blood" contains both "whole blood" and "partial", so the
    ''' component is locked to Whole Blood and the date inputs are hidden.
    ''' </summary>
    Protected Sub DRPbagStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DRPbagStatus.SelectedIndexChanged
        If DRPbagStatus.SelectedItem.Text.Trim.ToLower.Contains("whole blood") Then
            DRPcomponent.SelectedIndex = DRPcomponent.Items.IndexOf(DRPcomponent.Items.FindByText("Whole Blood"))
            DRPcomponent.Enabled = False
            If DRPbagStatus.SelectedItem.Text.Trim.ToLower.Contains("partial") Then
                spnDateControl.Visible = False
            Else
                spnDateControl.Visible = True
            End If

        ElseIf DRPbagStatus.SelectedItem.Text.Trim.ToLower.Contains("ready") Then
            spnDateControl.Visible = False
            DRPcomponent.SelectedIndex = 0
            DRPcomponent.Enabled = True
        Else
            DRPcomponent.SelectedIndex = 0
            DRPcomponent.Enabled = True
            spnDateControl.Visible = True
        End If
        ' Clears the old results so they are not shown under the new status.
        rptBloodBagStock.DataSource = Nothing
        rptBloodBagStock.DataBind()
    End Sub
    ''' <summary>
    ''' `ValidateEntries` returns True when the input is invalid, which is why True exits here.
    ''' </summary>
    Protected Sub btnRptrSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRptrSearch.Click
        If ValidateEntries() Then
            Exit Sub
        End If
        Dim bllBloodbank As New BloodBankBLL()
        Dim dt As DataTable
        Dim strcomponent As String = ""
        Dim dtexcel As DataTable
        Dim convertedFrmdate As New DateTime
        Dim convertedTodate As New DateTime
        ' Index 0 ("All") leaves `strcomponent` empty.
        If DRPcomponent.SelectedIndex > 0 Then
            strcomponent = DRPcomponent.SelectedValue
        End If
        ' A blank date is skipped and keeps the `DateTime` default value, which is then passed to
        ' the query unchanged. Input must follow dd/MM/yyyy, so "05/03/…" reads as day 5, month 3.
        If Len(Trim(txtFRMdate.Value)) > 0 Then
            If Not objGenFun.ConvertToDate(txtFRMdate.Value.Trim(), convertedFrmdate, "dd/MM/yyyy") Then
                RunScript("ShowError('Warning','Invalid from date');", False)
                Exit Sub
            End If
        End If
        If Len(Trim(txtTOdate.Value)) > 0 Then
            If Not objGenFun.ConvertToDate(txtTOdate.Value.Trim(), convertedTodate, "dd/MM/yyyy") Then
                RunScript("ShowError('Warning','Invalid to date');", False)
                Exit Sub
            End If
        End If
        dt = New DataTable
        dtexcel = New DataTable

        ' Both the text and the value of the status are passed, because "Discarded Items" has no
        ' data-bound value of its own.
        dt = bllBloodbank.GetBagsDetailsWithStatus(DRPbagStatus.SelectedItem.Text, DRPbagStatus.SelectedValue, strcomponent, convertedFrmdate, convertedTodate, Trim(Session("HoCode")))
        ' Same query again, giving the grid its own `DataTable` for the Excel export.
        dtexcel = bllBloodbank.GetBagsDetailsWithStatus(DRPbagStatus.SelectedItem.Text, DRPbagStatus.SelectedValue, strcomponent, convertedFrmdate, convertedTodate, Trim(Session("HoCode")))
        If dt.Rows.Count > 0 Then
            rptBloodBagStock.DataSource = dt
            rptBloodBagStock.DataBind()
            grdBagStatus.DataSource = dtexcel
            grdBagStatus.DataBind()
            LBLnodata.Visible = False
            SetViewButton()
            divNoData.Visible = False
            divIitem.Visible = True
        Else
            ' With no rows, both controls are unbound and the no-data message replaces the item
            ' area.
            rptBloodBagStock.DataSource = Nothing
            rptBloodBagStock.DataBind()
            grdBagStatus.DataSource = Nothing
            grdBagStatus.DataBind()
            LBLnodata.Visible = True
            divNoData.Visible = True
            divIitem.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The key joins the current second with `Rnd(1500)`, so several scripts registered in one
    ''' request get different keys. `RegisterClientScriptBlock` ignores a second block with the same
    ''' type and key. With `addScriptTag` True the script is wrapped in a jQuery document-ready
    ''' handler.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
    ''' <summary>
    ''' Only the status selection is checked. Any exception is logged with the method name and
    ''' request URL, and is then reported as invalid by returning True.
    ''' </summary>
    Function ValidateEntries() As Boolean
        Try

            If DRPbagStatus.SelectedIndex = 0 Then
                RunScript("ShowError('Warning','Bag status type not selected');", False)
                SetViewButton()
                Return True
            End If


            ValidateEntries = False
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Warning','Unable to validate entries');", False)
            Return True
        End Try
    End Function
    ''' <summary>
    ''' For status values "M" and "F" nothing is registered. Any other value, including
    ''' "--Select--", hides elements with class `thtdEC` on the client.
    ''' </summary>
    Sub SetViewButton()
        If DRPbagStatus.SelectedValue = "M" Or DRPbagStatus.SelectedValue = "F" Then
        Else
            RunScript("$('.thtdEC').css('display','none');", False)
        End If

    End Sub
    ''' <summary>
    ''' Resets the filters to their first items and empties the repeater. The grid, the no-data
    ''' panels and the component dropdown's enabled state are left as they are.
    ''' </summary>
    Protected Sub btnRptrClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRptrClear.Click
        DRPbagStatus.SelectedIndex = 0
        DRPcomponent.SelectedIndex = 0
        txtFRMdate.Value = ""
        txtTOdate.Value = ""
        rptBloodBagStock.DataSource = Nothing
        rptBloodBagStock.DataBind()
    End Sub
    ''' <summary>
    ''' `CommandArgument` carries the bag key used to look up its sub-components under the session
    ''' `HoCode`.
    ''' </summary>
    Protected Sub rptBloodBagStock_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptBloodBagStock.ItemCommand
        If e.CommandName = "ViewComponents" Then
            Dim bllBloodbank As New BloodBankBLL()
            Dim dt As New DataTable
            Dim sb As New System.Text.StringBuilder
            dt = bllBloodbank.GetWholeBloodSubComponents(Trim(e.CommandArgument), Trim(Session("HoCode")))
            ' When no rows come back, the hidden field keeps whatever it held before, and the
            ' dialog is still opened below.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<table border='0' cellspacing='0' cellpadding='4' style='width: 100%; ' class='CommonTable datatable' id='tblComponents'>")
                sb.AppendLine("<thead>")
                sb.AppendLine("<tr>")
                sb.AppendLine("<th>Sl#</th>")

                sb.AppendLine("<th>Whole Blood Bag</th>")

                sb.AppendLine("<th>Bag#</th>")
                sb.AppendLine("<th>Component</th>")
                sb.AppendLine("<th>Volume</th>")
                sb.AppendLine("<th>Expiry Date</th>")
                sb.AppendLine("</tr>")
                sb.AppendLine("</thead>")
                sb.AppendLine("<tbody>")
                ' One table row per data row, with cells in the same order as the header. Cell
                ' values are appended as they come from the table.
                For index = 0 To dt.Rows.Count - 1

                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td>")
                    sb.AppendLine(dt.Rows(index).Item("SlNo"))
                    sb.AppendLine("</td>")

                    sb.AppendLine("<td>")
                    sb.AppendLine(dt.Rows(index).Item("WholeBloodBag"))
                    sb.AppendLine("</td>")

                    sb.AppendLine("<td>")
                    sb.AppendLine(dt.Rows(index).Item("BagNO"))
                    sb.AppendLine("</td>")
                    sb.AppendLine("<td>")
                    sb.AppendLine(dt.Rows(index).Item("Component"))
                    sb.AppendLine("</td>")
                    sb.AppendLine("<td>")
                    sb.AppendLine(dt.Rows(index).Item("Volume"))
                    sb.AppendLine("</td>")
                    sb.AppendLine("<td>")
                    sb.AppendLine(dt.Rows(index).Item("ExpiryDate"))
                    sb.AppendLine("</td>")
                    sb.AppendLine("</tr>")
                Next
                sb.AppendLine("</tbody>")
                sb.AppendLine("</table>")
                ' The hidden field carries the markup to the browser along with the postback
                ' response.
                hiddivcontent.Value = sb.ToString
            End If
            ' True wraps the call in document-ready, so the dialog opens once the page has loaded.
            RunScript("callComponentsDialog();", True)
        End If
    End Sub
    ''' <summary>
    ''' The repeater count is checked first, then the grid row count. The grid is what gets
    ''' exported.
    ''' </summary>
    Protected Sub btnExportToExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExportToExcel.Click
        Try
            If rptBloodBagStock.Items.Count <= 0 Then
                RunScript("ShowError('Warning','No data exists for exporting to excel');", False)
                Exit Sub
            End If
            If (grdBagStatus.Rows.Count > 0) Then
                Response.Clear()
                Response.ClearHeaders()
                Response.ClearContent()

                Response.Buffer = True
                ' The attachment header and the Excel MIME type make the browser save the grid's
                ' HTML as `BagStatus.xls`.
                Response.AddHeader("content-disposition", "attachment;filename=BagStatus.xls")
                Response.Charset = ""
                Response.ContentType = "application/vnd.ms-excel"
                Response.Cache.SetCacheability(HttpCacheability.NoCache)
                Dim sw As New System.IO.StringWriter()
                Dim hw As New HtmlTextWriter(sw)
                ' Rendering the grid outside the page's form depends on the
                ' `VerifyRenderingInServerForm` override below.
                grdBagStatus.RenderControl(hw)
                Response.Output.Write(sw.ToString())
                Response.BufferOutput = True
                Response.Flush()
                ' Ends the response here, so the page's own HTML is not appended to the downloaded
                ' file.
                Response.End()
                RunScript("ShowError('Info','Exported');", False)
            Else
                RunScript("ShowError('Warning','Excel Exporting Failed');", False)
            End If
        Catch ex As Exception
            RunScript("ShowError('Warning','Excel Exporting Failed');", False)
        End Try
    End Sub

    ''' <summary>
    ''' Left empty so that `RenderControl` on the grid does not throw for a control rendered outside
    ''' a server form.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
    End Sub


    ''' <summary>
    ''' After the 15th, the period runs from the first of this month to today. On the 15th or
    ''' earlier, it covers the whole previous month. For example, on day 10 of March: from = 1 March
    ''' minus one month = 1 February, and to = 1 March minus one day = the last day of February. In
    ''' January, `AddMonths(-1)` rolls back to December of the prior year.
    ''' </summary>
    Public Sub assignDefaultFilterPeriod()

        If Now.Day > 15 Then
            Dim fromdate As New DateTime(Now.Year, Now.Month, 1)
            Dim todate As New DateTime
            todate = Now.Date
            txtFRMdate.Value = Format(fromdate, "dd/MM/yyyy")
            txtTOdate.Value = Format(todate, "dd/MM/yyyy")
        Else
            Dim fromdate As New DateTime(Now.Year, Now.Month, 1)
            Dim previousMonth As New DateTime
            previousMonth = fromdate.AddMonths(-1)
            Dim todate As New DateTime
            todate = fromdate.AddDays(-1)
            txtFRMdate.Value = Format(previousMonth, "dd/MM/yyyy")
            txtTOdate.Value = Format(todate, "dd/MM/yyyy")


        End If

    End Sub
End Class
