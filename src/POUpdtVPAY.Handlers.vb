' Handlers for a vendor payment voucher form. InitReco is the one refresh path: it reads the
' voucher header from glmast (plus sYearTag), fills the text fields, and looks up account names in
' glaccts. It then rebuilds the invoice grid from gltran rows and recomputes the totals. Find,
' previous, next, revert and branch switch only set vochno or brancode and then call InitReco.
' AddMode gates the editing handlers, which run only when it is 1 or more, while branch switching
' runs only when it is 0 or less. The handlers share the form-level MQuery, sYearTag, dsnCompType,
' dsnCompStr and mtranno.
Imports MySql.Data.MySqlClient
Imports System.ComponentModel
Imports MyFunctions
Partial Public Class POUpdtVPAY
    Inherits System.Windows.Forms.Form

    Private Sub cmdRev_Click(sender As System.Object, e As System.EventArgs) Handles cmdRev.Click
        ' Clearing CurRec and AddMode and reloading rewrites every bound field from the database,
        ' so unsaved edits in the controls are dropped.
        CurRec = Nothing
        AddMode = Nothing
        Call InitReco()
    End Sub
    Private Sub cmdFind_Click(sender As System.Object, e As System.EventArgs) Handles cmdFind.Click
        TabControl1.SelectedTab = TabPage1
        ' HelpShow returns the chosen voucher number; a blank result leaves the form as it was.
        Dim helpstr As String = HelpShow("vochno", Me.Name, vochtype.Text, "vochno", "")
        If Len(Trim(helpstr)) <> 0 Then
            vochno.Text = helpstr
            AddMode = Nothing
            Me.InitReco()
        End If
    End Sub
    Private Sub cmdPrev_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrev.Click
        TabControl1.SelectedTab = TabPage1
        Dim helpstr As String = ""
        ' Previous is the largest vochno below the current one for the same type and branch. An
        ' aggregate with no GROUP BY returns one row, and that row holds NULL when nothing
        ' matches.
        MQuery = "select max(vochno) as vochno From glmast" & sYearTag & " Where vochtype='" & MySqlHelper.EscapeString(vochtype.Text) & "' and vochno<'" & MySqlHelper.EscapeString(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "

        Dim db As DataTable = getdata(dsnCompType, dsnCompStr, MQuery)
        If db.Rows.Count < 1 Then
            db = Nothing
            Exit Sub
        End If

        ' The NULL from an empty MAX becomes "", so at the first voucher the length check below
        ' stops navigation.
        helpstr = IIf(IsDBNull(db.Rows(0).Item("vochno")) = True, "", db.Rows(0).Item("vochno"))
        db = Nothing

        If Len(Trim(helpstr)) <> 0 Then
            vochno.Text = helpstr
            AddMode = Nothing
            Me.InitReco()
        End If
    End Sub
    Private Sub cmdNext_Click(sender As System.Object, e As System.EventArgs) Handles cmdNext.Click
        TabControl1.SelectedTab = TabPage1
        Dim helpstr As String = ""


        ' Mirror of cmdPrev: MIN over numbers above the current one gives the next voucher, or
        ' NULL at the last one.
        MQuery = "select min(vochno) as vochno From glmast" & sYearTag & " Where vochtype='" & MySqlHelper.EscapeString(vochtype.Text) & "' and vochno>'" & MySqlHelper.EscapeString(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "

        Dim db As DataTable = getdata(dsnCompType, dsnCompStr, MQuery)
        If db.Rows.Count < 1 Then
            db = Nothing
            Exit Sub
        End If

        helpstr = IIf(IsDBNull(db.Rows(0).Item("vochno")) = True, "", db.Rows(0).Item("vochno"))
        db = Nothing

        If Len(Trim(helpstr)) <> 0 Then
            vochno.Text = helpstr
            AddMode = Nothing
            Me.InitReco()
        End If
    End Sub
    Private Sub h_corrcode_Click(sender As System.Object, e As System.EventArgs) Handles h_corrcode.Click
        ' Account lookups work only while editing; in view mode the button does nothing.
        If AddMode <1 Then Exit Sub
        corrcode.Text = HelpShow("bankcode", Me.Name, corrcode.Text, "acctcode", "")
        corrcode.Focus()
    End Sub
    Private Sub corrcode_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles corrcode.KeyDown
        If AddMode <1 Then Exit Sub
        If e.KeyCode = Windows.Forms.Keys.F2 Then
            ' F2 opens the same bankcode help list as the h_corrcode button, so both entry paths
            ' behave alike.
            corrcode.Text = HelpShow("bankcode", Me.Name, corrcode.Text, "acctcode", "")
            corrcode.Focus()
        End If
    End Sub
    Private Sub corrcode_LostFocus(sender As Object, e As System.EventArgs) Handles corrcode.LostFocus
        If AddMode <1 Then Exit Sub
        ' The description is cleared first, so a blank or unknown code never leaves an old name
        ' showing.
        corrdesc.Text = ""
        If Len(Trim(corrcode.Text)) <> 0 Then
            MQuery = "Select * from glaccts" & sYearTag & " where brancode=" & Val(brancode.Text) & " and acctcode='" & MySqlHelper.EscapeString(corrcode.Text) & "' "
            Dim DB As DataTable = getdata(dsnCompType, dsnCompStr, MQuery)
            If DB.Rows.Count < 1 Then
                ' Focus goes back to the code box, so the user stays there until the code matches
                ' a glaccts row or is cleared.
                MsgBox("Invalid Code, Please re-enter correct one!")
                corrcode.Focus()
            Else
                If IsDBNull(DB.Rows(0).Item("acctdesc")) = True Then
                Else
                    corrdesc.Text = DB.Rows(0).Item("acctdesc")
                End If
            End If
        End If
    End Sub
    Private Sub h_vendcode_Click(sender As System.Object, e As System.EventArgs) Handles h_vendcode.Click
        If AddMode <1 Then Exit Sub
        ' The vendor list is searched with the vendcode help key; the picked code is checked again
        ' when the box loses focus.
        vendcode.Text = HelpShow("vendcode", Me.Name, vendcode.Text, "acctcode", "")
        vendcode.Focus()
    End Sub
    Private Sub vendcode_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles vendcode.KeyDown
        If AddMode <1 Then Exit Sub
        If e.KeyCode = Windows.Forms.Keys.F2 Then
            vendcode.Text = HelpShow("vendcode", Me.Name, vendcode.Text, "acctcode", "")
            vendcode.Focus()
        End If
    End Sub
    Private Sub vendcode_LostFocus(sender As Object, e As System.EventArgs) Handles vendcode.LostFocus
        If AddMode <1 Then Exit Sub
        ' Only vendname is refreshed here; closbal is filled only in InitReco.
        vendname.Text = ""
        If Len(Trim(vendcode.Text)) <> 0 Then
            MQuery = "Select * from glaccts" & sYearTag & " where brancode=" & Val(brancode.Text) & " and acctcode='" & MySqlHelper.EscapeString(vendcode.Text) & "' "
            Dim DB As DataTable = getdata(dsnCompType, dsnCompStr, MQuery)
            If DB.Rows.Count < 1 Then
                If Len(Trim(vendcode.Text)) <> 0 And AddMode >= 1 Then
                    MsgBox("Invalid Code, Please re-enter correct one!")
                    vendcode.Focus()
                End If
            Else
                ' A matching account with a NULL description shows an empty name rather than
                ' failing.
                vendname.Text = IIf(IsDBNull(DB.Rows(0).Item("acctdesc")) = True, "", DB.Rows(0).Item("acctdesc"))
            End If
        End If
    End Sub

    Private Sub cmdExt_Click(sender As System.Object, e As System.EventArgs) Handles cmdExt.Click

        Me.Close()
    End Sub
    Private Sub ExitToolStripMenuItem2_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem2.Click
        Me.Close()
    End Sub
    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub cmdSwBranch_Click(sender As System.Object, e As System.EventArgs) Handles cmdSwBranch.Click
        ' The branch can change only when not editing, so a half-entered voucher is never moved to
        ' another branch.
        If AddMode >0 Then Exit Sub
        Dim mhelp As String = HelpShow("brancode", Me.Name, brancode.Text, "brancode", "")
        If Len(Trim(mhelp)) > 0 Then
            brancode.Text = mhelp
            ' Blanking vochno makes InitReco load the latest voucher of this type in the new
            ' branch.
            vochno.Text = ""
            Call InitReco()
        End If
    End Sub

    Private Sub corrcode_TextChanged(sender As Object, e As System.EventArgs) Handles corrcode.TextChanged

    End Sub
    Private Sub cheqamnt_TextChanged(sender As Object, e As System.EventArgs) Handles cheqamnt.TextChanged
        If AddMode <1 Then Exit Sub
        ' Retyping the cheque amount changes diffcheqcoll and netdiff, so totals are redone at
        ' once.
        RefrTotal()
    End Sub
    ''' <summary>
    ''' Sums the four grid money columns into header boxes, then chains the balances. Example:
    ''' invoices 1000, tax 50, paid 900, discount 20 give after-tax 950, after-paid 50,
    ''' after-discount 30. A cheque of 950 gives diffcheqcoll 50, and a checked advance of 30 gives
    ''' netdiff 20.
    ''' </summary>
    Private Sub RefrTotal()

        ' With Resume Next, a failing step is skipped and the rest still runs, so the boxes can
        ' hold partial totals.
        On Error Resume Next
        Dim ii As Integer
        ' Each header box is reset to 0 and then used as its own running sum through Val of its
        ' text.
        invamnt.Text = 0
        paidamnt.Text = 0
        whtaxamnt.Text = 0
        discamnt.Text = 0

        For ii = 0 To DataGridView1.Rows.Count - 1
            If IsDBNull(DataGridView1.Rows(ii).Cells("invamnt").Value) Then
            Else
                ' Commas are removed because Val stops at the first non-numeric character:
                ' Val("1,250") is 1, but Val("1250") is 1250.
                invamnt.Text = Val(invamnt.Text) + Val(Replace((DataGridView1.Rows(ii).Cells("invamnt").Value), ",", ""))
            End If
            If IsDBNull(DataGridView1.Rows(ii).Cells("whtaxamnt").Value) Then
            Else
                whtaxamnt.Text = Val(whtaxamnt.Text) + Val(Replace((DataGridView1.Rows(ii).Cells("whtaxamnt").Value), ",", ""))
            End If
            If IsDBNull(DataGridView1.Rows(ii).Cells("paidamnt").Value) Then
            Else
                paidamnt.Text = Val(paidamnt.Text) + Val(Replace((DataGridView1.Rows(ii).Cells("paidamnt").Value), ",", ""))
            End If
            If IsDBNull(DataGridView1.Rows(ii).Cells("discamnt").Value) Then
            Else
                discamnt.Text = Val(discamnt.Text) + Val(Replace((DataGridView1.Rows(ii).Cells("discamnt").Value), ",", ""))
            End If
        Next

        valueafterwhtax.Text = Val(invamnt.Text) - Val(whtaxamnt.Text)
        valueafterpaid.Text = Val(valueafterwhtax.Text) - Val(paidamnt.Text)
        valueafterdisc.Text = Val(valueafterpaid.Text) - Val(discamnt.Text)
        ' The cheque difference uses payments only, not tax or discount.
        diffcheqcoll.Text = Val(cheqamnt.Text) - Val(paidamnt.Text)
        netdiff.Text = Val(diffcheqcoll.Text)

        ' The advance is deducted only while the box is checked; unchecking also zeroes advamnt in
        ' chkAdvance_CheckedChanged.
        If chkAdvance.Checked Then
            netdiff.Text = Val(netdiff.Text) - Val(advamnt.Text)
        End If
        On Error GoTo 0
    End Sub
    Private Sub advamnt_TextChanged(sender As Object, e As System.EventArgs) Handles advamnt.TextChanged
        If AddMode <1 Then Exit Sub
        ' Editing the advance changes netdiff, so totals are recomputed.
        RefrTotal()
    End Sub
    Private Sub chkAdvance_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkAdvance.CheckedChanged
        If AddMode <1 Then Exit Sub
        advamnt.BackColor = IIf(advamnt.ReadOnly = True, Color.WhiteSmoke, Color.White)
        If chkAdvance.Checked Then
            advamnt.ReadOnly = False
            advamnt.BackColor = Color.White
        Else
            advamnt.ReadOnly = True
            advamnt.BackColor = Color.WhiteSmoke
            ' Setting the text to 0 raises advamnt_TextChanged, which runs RefrTotal once before
            ' the explicit call below.
            advamnt.Text = 0
        End If
        RefrTotal()
    End Sub
    ''' <summary>
    ''' Builds the ten grid columns in a fixed order. PopDataGridView adds rows by position and
    ''' RefrTotal reads cells by column Name, so order and names must both stay in step with those
    ''' methods. Editable columns (tax %, tax amount, payments, discount) are white and read-only
    ''' ones are WhiteSmoke.
    ''' </summary>
    Private Sub SetupGridView()
        Dim Col0 As New DataGridViewTextBoxColumn
        Dim Col1 As DataGridViewTextBoxColumn
        Dim Col1_1, Col2_1, Col3_1, Col4_1, Col5_1 As DataGridViewNumericTextBoxColumn
        With Col0
            .HeaderText = "#."
            .Name = "tranno"
            ' DataPropertyName matches the gltran column names, but rows are added by hand, not
            ' through a data source.
            .DataPropertyName = "tranno"
            .Width = 35
            .ValueType = GetType(Double)
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With

        Col1 = New DataGridViewTextBoxColumn
        With Col1
            .HeaderText = "InvoiceNo."
            .Name = "invno"
            .DataPropertyName = "invno"
            .Width = 90
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(String)
            .MaxInputLength = 50
            .DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With
        Col1_1 = New DataGridViewNumericTextBoxColumn
        With Col1_1
            .HeaderText = "Invoice Balance"
            ' RefrTotal reads this Name, along with whtaxamnt, paidamnt and discamnt, to build the
            ' header totals.
            .Name = "invamnt"
            .DataPropertyName = "invamnt"
            .AllowDecimal = True
            .AllowMinus = True
            .Width = 80
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With
        Col2_1 = New DataGridViewNumericTextBoxColumn
        With Col2_1
            .HeaderText = "WH_Tax_%"
            .Name = "whtaxpct"
            .DataPropertyName = "whtaxpct"
            .AllowDecimal = True
            .AllowMinus = True
            .Width = 70
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.BackColor = Color.White
        End With
        Col3_1 = New DataGridViewNumericTextBoxColumn
        With Col3_1
            .HeaderText = "WH_Tax_Amount"
            .Name = "whtaxamnt"
            .DataPropertyName = "whtaxamnt"
            .AllowDecimal = True
            .AllowMinus = True
            .Width = 70
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.BackColor = Color.White
        End With
        Col4_1 = New DataGridViewNumericTextBoxColumn
        With Col4_1
            .HeaderText = "Bal-After-Tax"
            .Name = "valueafterwhtax"
            .DataPropertyName = "valueafterwhtax"
            .AllowDecimal = True
            .AllowMinus = True
            .Width = 80
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With

        Col5_1 = New DataGridViewNumericTextBoxColumn
        With Col5_1
            .HeaderText = "Payments"
            .Name = "paidamnt"
            .DataPropertyName = "paidamnt"
            .AllowDecimal = True
            .AllowMinus = True
            .Width = 80
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.BackColor = Color.White
        End With
        Dim Col6_1 As New DataGridViewNumericTextBoxColumn
        With Col6_1
            .HeaderText = "Bal-After-Paid"
            .Name = "valueafterpaid"
            .DataPropertyName = "valueafterpaid"
            .AllowDecimal = True
            .AllowMinus = True
            .Width = 80
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With
        Dim Col7_1 As New DataGridViewNumericTextBoxColumn
        With Col7_1
            .HeaderText = "Discount"
            .Name = "discamnt"
            .DataPropertyName = "discamnt"
            .AllowDecimal = True
            .AllowMinus = True
            .Width = 80
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.BackColor = Color.White
        End With

        Dim Col8_1 As New DataGridViewNumericTextBoxColumn
        With Col8_1
            .HeaderText = "Value AfterDisc"
            .Name = "ValueafterDisc"
            .DataPropertyName = "ValueafterDisc"
            .AllowDecimal = True
            .AllowMinus = True
            .Width = 80
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(Double)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With

        With DataGridView1
            ' With no user-added rows there is no blank new row, so RefrTotal's loop covers only
            ' loaded invoices.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            ' Columns are cleared first because this runs on every load; without it each reload
            ' would append another ten columns.
            .Columns.Clear()
            .Columns.Add(Col0)
            .Columns.Add(Col1)
            .Columns.Add(Col1_1)
            .Columns.Add(Col2_1)
            .Columns.Add(Col3_1)
            .Columns.Add(Col4_1)
            .Columns.Add(Col5_1)
            .Columns.Add(Col6_1)
            .Columns.Add(Col7_1)
            .Columns.Add(Col8_1)
            .Refresh()
        End With
    End Sub

    Private Sub PopDataGridView()
        ' Rows are cleared before the columns are rebuilt, so no old row survives a change of
        ' column set.
        DataGridView1.Rows.Clear()
        SetupGridView()
        ' Selected, acctcode and invbal are fetched but not shown; acctcode is used only to skip
        ' rows below.
        MQuery = ("Select 1 as Selected,b.tranno,b.acctcode,b.invno,b.invamnt,")
        MQuery = MQuery & ("b.whtaxpct,b.whtaxamnt,b.valueafterwhtax,")
        MQuery = MQuery & ("b.paidamnt,b.valueafterpaid,b.discamnt,b.valueafterdisc,b.invbal ")
        MQuery = MQuery & ("From gltran" & sYearTag & " b ")
        ' Cancelled lines are left out: a NULL or non-positive iscancel counts as active.
        MQuery = MQuery & ("where (b.iscancel is null or b.iscancel<=0) ")
        MQuery = MQuery & ("and b.brancode=" & Val(brancode.Text) & " and b.vochtype='" & MySqlHelper.EscapeString(vochtype.Text) & "' and b.vochno='" & MySqlHelper.EscapeString(vochno.Text) & "' ")
        ' Only invoice-payment lines posted to the header's vendor are listed, so vendcode must be
        ' filled before this runs.
        MQuery = MQuery & ("and b.acctcode='" & MySqlHelper.EscapeString(Trim(vendcode.Text)) & "' ")
        MQuery = MQuery & ("and b.trantype='INVOICEPAYMENT' ")
        MQuery = MQuery & ("order by b.tranno ")
        Dim DB As DataTable = getdata(dsnCompType, dsnCompStr, MQuery)
        ' mtranno is a form-level count of the rows added to the grid; rows skipped for a NULL
        ' acctcode are not counted.
        mtranno = 0
        For mrow As Integer = 0 To DB.Rows.Count - 1
            If IsDBNull(DB.Rows(mrow).Item("acctcode")) = True Then Continue For
            mtranno = mtranno + 1
            ' The array order must match SetupGridView's column order. NULLs become 0, or a single
            ' space for invno, so every cell gets a value.
            Dim craddedrow As String() = {IIf(IsDBNull(DB.Rows(mrow).Item("tranno")) = True, 0, DB.Rows(mrow).Item("tranno")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("invno")) = True, " ", DB.Rows(mrow).Item("invno")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("invamnt")) = True, 0, DB.Rows(mrow).Item("invamnt")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("whtaxpct")) = True, 0, DB.Rows(mrow).Item("whtaxpct")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("whtaxamnt")) = True, 0, DB.Rows(mrow).Item("whtaxamnt")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("valueafterwhtax")) = True, 0, DB.Rows(mrow).Item("valueafterwhtax")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("paidamnt")) = True, 0, DB.Rows(mrow).Item("paidamnt")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("valueafterpaid")) = True, 0, DB.Rows(mrow).Item("valueafterpaid")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("discamnt")) = True, 0, DB.Rows(mrow).Item("discamnt")),
                                          IIf(IsDBNull(DB.Rows(mrow).Item("valueafterdisc")) = True, 0, DB.Rows(mrow).Item("valueafterdisc"))}
            DataGridView1.Rows.Add(craddedrow)
        Next mrow
    End Sub

    Private Sub POUpdtVPAY_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' On open the form shows whatever InitReco finds for the fields' starting branch, type and
        ' voucher number.
        InitReco()
    End Sub

    ''' <summary>
    ''' Shows the voucher named by brancode, vochtype and vochno, or the latest one of the type when vochno is
    ''' blank. With no voucher the fields are left blank.
    ''' </summary>
    Private Sub InitReco()
        ' The values are passed as @p0 to @p2 by position in getdata. When vochno is blank, the
        ' query has no @p2 and the highest vochno of the type is taken.
        MQuery = "select * from glmast" & sYearTag & " where brancode=@p0 and vochtype=@p1 "
        MQuery = MQuery & IIf(Len(Trim(vochno.Text)) = 0, "order by vochno desc limit 1", "and vochno=@p2")
        Dim DB As DataTable = getdata(dsnCompType, dsnCompStr, MQuery, Val(brancode.Text), vochtype.Text, vochno.Text)
        ' NewRow gives a row of DBNull values, so the same code below blanks the text boxes via
        ' ToString and sets the dates to Today.
        Dim r As DataRow = If(DB.Rows.Count > 0, DB.Rows(0), DB.NewRow)
        ' Each TextBox's Name must equal a glmast column name; renaming one of these controls
        ' breaks the load.
        For Each field As TextBox In {vochno, linkvochno, vendcode, corrcode, cheqno, cheqdrwn, cheqamnt, advamnt}
            field.Text = r(field.Name).ToString
        Next
        vochdate.Value = IIf(IsDBNull(r("vochdate")), Today, r("vochdate"))
        cheqdate.Value = IIf(IsDBNull(r("cheqdate")), Today, r("cheqdate"))
        ' The cancel marker is shown only when iscancel parses to a number above zero.
        isCancel.Visible = Val(r("iscancel").ToString) > 0
        ' Setting Checked raises chkAdvance_CheckedChanged, but it exits unless AddMode is 1 or
        ' more; the advance box is then locked directly.
        chkAdvance.Checked = Val(advamnt.Text) <> 0
        advamnt.ReadOnly = True
        vendname.Text = "" : closbal.Text = "" : corrdesc.Text = ""
        ' One query fetches the vendor and the correspondent account. If both codes are the same,
        ' one row fills both names.
        MQuery = "select acctcode,acctdesc,closbal from glaccts" & sYearTag & " where brancode=@p0 and acctcode in (@p1,@p2)"
        For Each acct As DataRow In getdata(dsnCompType, dsnCompStr, MQuery, Val(brancode.Text), vendcode.Text, corrcode.Text).Rows
            ' The vendor's row also supplies the closing balance shown beside the name.
            If acct("acctcode") = vendcode.Text Then vendname.Text = acct("acctdesc").ToString : closbal.Text = acct("closbal").ToString
            If acct("acctcode") = corrcode.Text Then corrdesc.Text = acct("acctdesc").ToString
        Next
        ' The grid must be filled after vendcode is set, because its query filters on it, and
        ' totals come last because they sum the grid.
        PopDataGridView()
        RefrTotal()
    End Sub

    Private Sub DataGridView1_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        ' Recalculation on a click is needed only while editing, because grid values cannot change
        ' in view mode.
        If AddMode <1 Then Exit Sub
        ' Pending window messages are processed first, so queued grid updates are handled before
        ' RefrTotal reads the cells.
        Application.DoEvents()
        Application.DoEvents()
        RefrTotal()
    End Sub
    Private Sub DataGridView1_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Handling this event and cancelling it keeps the grid's default error dialog from showing
        ' for a cell value that fails to convert.
        e.Cancel = True
    End Sub
    Private Sub DataGridView1_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        ' Grid keys are handled only while editing; F2 on an empty grid exits at once.
        If AddMode <1 Then Exit Sub
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F2
                With DataGridView1
                    If .Rows.Count < 1 Then
                        Exit Sub
                    End If
                End With
            Case Else
        End Select
    End Sub

End Class
