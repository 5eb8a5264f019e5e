''' <summary>
''' NUnit tests that drive the voucher-payment screen through its buttons, grid and text boxes
''' against a database reseeded before each test. SetUp builds the screen with Program.CreateScreen,
''' resets the branch, account, voucher header and line tables, and shows the screen on the latest
''' branch 1 VPAY voucher. Actions that open modal windows run through Answering, which answers each
''' window in turn with Pick, Yes or No and records its text. Raise calls protected On* handlers by
''' reflection to fake keys and clicks. The STA apartment is needed for Windows Forms.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ScreenTests
    ''' <summary>
    ''' Shared by every test; SetUp replaces it before each one, and the exit test replaces it again
    ''' inside its loop.
    ''' </summary>
    Private screen As POUpdtVPAY

    <SetUp>
    Public Sub OpenScreen()
        screen = Program.CreateScreen()
        ' Dropping the trigger comes first so one left behind by the failed-cancel test cannot
        ' break later setups. VINV 0005 links to VPAY 0003, and the two lines of 0003 give totals
        ' of invoice 600+400=1000, paid 500+400=900 and after discount 60-30=30.
        For Each sql As String In {"drop trigger if exists failcancel", "delete from branch", "delete from glaccts2026", "delete from glmast2026", "delete from gltran2026",
            "insert into branch values (1,'Head Office'),(2,'Branch Two')",
            "insert into glaccts2026 values (1,'S001','Acme Supplies','VEND',-5400),(1,'S002','Beta Traders','VEND',-800),(1,'B001','City Bank','BANK',120000),(1,'B002','Union Bank','BANK',0)",
            "insert into glmast2026 (brancode,vochtype,vochno,vendcode,corrcode,cheqamnt,advamnt,linkvochtype,linkvochno) values (1,'VPAY','0001','S001','B001',300,0,null,null)," &
            "(1,'VPAY','0002','S001','B001',950,0,null,null),(1,'VPAY','0003','S001','B001',1000,60,null,null),(2,'VPAY','0009','S001','B001',10,0,null,null),(1,'VINV','0005','S001',null,0,0,'VPAY','0003')",
            "insert into gltran2026 (brancode,vochtype,vochno,tranno,acctcode,trantype,invno,invamnt,whtaxpct,whtaxamnt,valueafterwhtax,paidamnt,valueafterpaid,discamnt,valueafterdisc) values " &
            "(1,'VPAY','0003',1,'S001','INVOICEPAYMENT','INV-11',600,5,30,570,500,70,10,60),(1,'VPAY','0003',2,'S001','INVOICEPAYMENT','INV-12',400,5,20,380,400,-20,10,-30)"}
            ' An empty return from exec_sql counts as success here, so a failing seed statement
            ' stops the setup.
            Assert.That(exec_sql(dsnCompType, dsnCompStr, sql), [Is].Empty)
        Next
        screen.Show()
        ' Pumps messages so the screen's load handling finishes before a test reads its fields.
        Application.DoEvents()
    End Sub

    <TearDown>
    Public Sub CloseScreen()
        ' Disposing through Answering cancels any modal window that opens while closing, so
        ' teardown cannot hang.
        Answering(AddressOf screen.Dispose)
    End Sub

    Private Function Row(sql As String) As DataRow
        ' Fails with an index error when the query returns no rows.
        Return getdata(dsnCompType, dsnCompStr, sql).Rows(0)
    End Function

    ''' <summary>
    ''' Runs act, giving each modal window that opens meanwhile the next reply (or closing it when none is left);
    ''' returns the windows' texts.
    ''' </summary>
    Private Function Answering(act As Action, ParamArray replies() As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of String)
        ' The Tick handler runs on the UI thread, and a modal window's own message loop keeps
        ' firing it while act is blocked.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Takes the most recently opened modal window that is visible,
                                   ' so each window is handled once it appears.
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                   If dialog Is Nothing Then Exit Sub
                                   ' Uses the private msgbox_text field when the window type has
                                   ' one, so message boxes report their message rather than their
                                   ' caption.
                                   Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                   seen.Add(If(text Is Nothing, dialog.Text, text.GetValue(dialog)))
                                   ' The nth window gets the nth reply and later ones get Cancel.
                                   ' With cmdDel and Yes, the confirmation gets Yes and the
                                   ' success message after it is cancelled. Setting DialogResult
                                   ' closes a modal form.
                                   If seen.Count <= replies.Length Then replies(seen.Count - 1)(dialog) Else dialog.DialogResult = DialogResult.Cancel
                               End Sub
        timer.Start()
        act()
        ' Stopped only after act returns, so no ticks reach later tests.
        timer.Dispose()
        Return seen
    End Function

    Private ReadOnly Yes As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Yes
    Private ReadOnly No As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.No

    ''' <summary>Picks the lookup row whose first cell is value, with Enter.</summary>
    Private Function Pick(value As String) As Action(Of Form)
        Return Sub(f)
                   ' Expects the lookup form's first control to be its grid.
                   Dim list As DataGridView = f.Controls(0)
                   ' First throws when no row holds the value, which fails the test.
                   list.CurrentCell = list.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value.ToString = value).Cells(0)
                   ' Enter is what makes the lookup accept the current row.
                   Raise(list, "OnKeyDown", New KeyEventArgs(Keys.Enter))
               End Sub
    End Function

    Private Sub Raise(target As Control, method As String, e As EventArgs)
        ' GetMethod with NonPublic and Instance also finds protected handlers inherited from
        ' Control, such as OnKeyDown.
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ''' <summary>
    ''' Moves focus into the box and then out to cheqno, pumping messages after each step so the
    ''' box's leave checks run. It has no effect when box is cheqno itself.
    ''' </summary>
    Private Sub Leave(box As TextBox)
        box.Focus()
        Application.DoEvents()
        screen.cheqno.Focus()
        Application.DoEvents()
    End Sub

    <Test>
    Public Sub StartShowsLatestVoucherWithLinesAndTotals()
        ' 0003 is expected because 0009 belongs to branch 2 and 0005 is a VINV.
        Assert.That({screen.brancode.Text, screen.vochtype.Text, screen.vochno.Text}, [Is].EqualTo({"1", "VPAY", "0003"}))
        Assert.That({screen.vendname.Text, screen.closbal.Text, screen.corrdesc.Text}, [Is].EqualTo({"Acme Supplies", "-5400.00", "City Bank"}))
        Assert.That(screen.DataGridView1.Rows.Count, [Is].EqualTo(2))
        ' netdiff 40 is cheque 1000 minus paid 900 minus advance 60.
        Assert.That({screen.invamnt.Text, screen.paidamnt.Text, screen.valueafterdisc.Text, screen.netdiff.Text}, [Is].EqualTo({"1000", "900", "30", "40"}))
        Assert.That(screen.chkAdvance.Checked And Not screen.isCancel.Visible)
    End Sub

    <Test>
    Public Sub CancelledVoucherShowsAsCancelled()
        ' cmdRev reloads the voucher from the database.
        exec_sql(dsnCompType, dsnCompStr, "update glmast2026 set iscancel=1 where vochno='0003'")
        screen.cmdRev.PerformClick()
        Assert.That(screen.isCancel.Visible)
    End Sub

    <Test>
    Public Sub MissingVoucherLeavesTheScreenEmpty()
        exec_sql(dsnCompType, dsnCompStr, "delete from glmast2026")
        screen.cmdRev.PerformClick()
        Assert.That({screen.vochno.Text, screen.vendname.Text, screen.cheqamnt.Text}, [Is].EqualTo({"", "", ""}))
        Assert.That(screen.DataGridView1.Rows.Count, [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub FindShowsPickedVoucher()
        Dim seen = Answering(AddressOf screen.cmdFind.PerformClick, Pick("0002"))
        Assert.That(seen, [Is].EqualTo({"Help - vochno"}))
        ' The cheque amount is shown with two decimals.
        Assert.That({screen.vochno.Text, screen.cheqamnt.Text}, [Is].EqualTo({"0002", "950.00"}))
    End Sub

    <Test>
    Public Sub LookupClosedWithoutChoiceKeepsVoucher()
        ' With no reply the lookup is cancelled, which leaves the voucher unchanged.
        Assert.That(Answering(AddressOf screen.cmdFind.PerformClick), Has.Count.EqualTo(1))
        Assert.That(screen.vochno.Text, [Is].EqualTo("0003"))
    End Sub

    <Test>
    Public Sub PreviousAndNextStopAtTheEnds()
        Dim shown As New List(Of String)
        ' Next at the latest voucher and Previous at the first voucher do not move. Vouchers of
        ' other branches and types are skipped.
        For Each button As ToolStripButton In {screen.cmdNext, screen.cmdPrev, screen.cmdPrev, screen.cmdPrev, screen.cmdNext}
            button.PerformClick()
            shown.Add(screen.vochno.Text)
        Next
        Assert.That(shown, [Is].EqualTo({"0003", "0002", "0001", "0001", "0002"}))
    End Sub

    <Test>
    Public Sub SwitchBranchShowsItsLatestVoucherAndIsRefusedWhileEditing()
        Answering(AddressOf screen.cmdSwBranch.PerformClick, Pick("2"))
        Assert.That({screen.brancode.Text, screen.vochno.Text}, [Is].EqualTo({"2", "0009"}))
        screen.cmdEdt.PerformClick()
        ' While editing, no lookup opens at all.
        Assert.That(Answering(AddressOf screen.cmdSwBranch.PerformClick), [Is].Empty)
    End Sub

    <Test>
    Public Sub CancelWithYesMarksRowsAndClearsLinks()
        ' Yes confirms, and the success message that follows is cancelled.
        Dim seen = Answering(AddressOf screen.cmdDel.PerformClick, Yes)
        Assert.That(seen, [Is].EqualTo({"Are You Sure, Cancel this document ?", "Document Deletion/Cancelled Seccessfully!"}))
        Dim head = Row("select iscancel,cancuser,cancdate from glmast2026 where vochno='0003'")
        Assert.That({head("iscancel"), head("cancuser")}, [Is].EqualTo({1, Environment.UserName}))
        Assert.That(head("cancdate"), [Is].Not.EqualTo(DBNull.Value))
        Assert.That(Row("select min(iscancel) from gltran2026 where vochno='0003'")(0), [Is].EqualTo(1))
        ' Cancelling clears links from other vouchers that pointed at 0003.
        Assert.That(Row("select linkvochno from glmast2026 where vochno='0005'")(0), [Is].EqualTo(DBNull.Value))
        Assert.That(screen.isCancel.Visible And screen.DataGridView1.Rows.Count = 0)
    End Sub

    <Test>
    Public Sub CancelWithNoLeavesTheVoucher()
        Answering(AddressOf screen.cmdDel.PerformClick, No)
        Assert.That(Row("select iscancel from glmast2026 where vochno='0003'")(0), [Is].EqualTo(0))
        Assert.That(Row("select linkvochno from glmast2026 where vochno='0005'")(0), [Is].EqualTo("0003"))
        Assert.That(screen.DataGridView1.Rows.Count, [Is].EqualTo(2))
    End Sub

    <Test>
    Public Sub FailedCancelShowsTheMessageKeepsLinksAndRefusesLaterClicks()
        ' Makes every line update fail with the message 'locked'.
        exec_sql(dsnCompType, dsnCompStr, "create trigger failcancel before update on gltran2026 for each row signal sqlstate '45000' set message_text='locked'")
        Dim seen = Answering(AddressOf screen.cmdDel.PerformClick, Yes)
        ' The second window is the failure report, and it carries the database message.
        Assert.That(seen(1), Does.StartWith("Deletion Failed ......").And.Contains("locked"))
        Assert.That(screen.txtMessage.Text, Does.Contain("locked"))
        Assert.That(Row("select linkvochno from glmast2026 where vochno='0005'")(0), [Is].EqualTo("0003"))
        ' After the failure, another click opens no window.
        Assert.That(Answering(AddressOf screen.cmdDel.PerformClick), [Is].Empty)
    End Sub

    <Test>
    Public Sub EditAndSaveWritesHeaderAndLines()
        screen.cmdEdt.PerformClick()
        screen.cheqamnt.Text = "1200"
        screen.cheqno.Text = "100555"
        screen.DataGridView1.Rows(0).Cells("paidamnt").Value = "550"
        Dim good = dsnCompStr
        ' Breaks the connection so that saving fails. The swap only works if the string holds
        ' password=erp, and it only matters because dsnCompStr is read at save time.
        dsnCompStr = good.Replace("password=erp", "password=wrong")
        Assert.That(Answering(AddressOf screen.cmdSav.PerformClick)(0), Does.StartWith("Saving Failed ......").And.Contains("Access denied"))
        dsnCompStr = good
        screen.cmdSav.PerformClick()
        Dim head = Row("select cheqamnt,cheqno from glmast2026 where vochno='0003'")
        Assert.That({head("cheqamnt"), head("cheqno")}, [Is].EqualTo({1200, "100555"}))
        Dim line = Row("select paidamnt,valueafterpaid from gltran2026 where vochno='0003' and tranno=1")
        ' valueafterpaid 20 is valueafterwhtax 570 minus the new 550 paid.
        Assert.That({line("paidamnt"), line("valueafterpaid")}, [Is].EqualTo({550, 20}))
        ' The screen total becomes 550+400=950.
        Assert.That(screen.paidamnt.Text, [Is].EqualTo("950"))
    End Sub

    <Test>
    Public Sub RevertDropsAnEdit()
        screen.cmdEdt.PerformClick()
        screen.cheqamnt.Text = "1200"
        screen.cmdRev.PerformClick()
        ' Revert drops the unsaved 1200, so this save writes the stored values back.
        screen.cmdSav.PerformClick()
        Assert.That(screen.cheqamnt.Text, [Is].EqualTo("1000.00"))
        Assert.That(Row("select cheqamnt from glmast2026 where vochno='0003'")(0), [Is].EqualTo(1000))
    End Sub

    <Test>
    Public Sub BankAccountLookupAndCheck()
        ' The bank code lookup opens from a button, while the supplier lookup opens with F2.
        LookupAndCheck(AddressOf screen.h_corrcode.PerformClick, screen.corrcode, screen.corrdesc, "B002", "Union Bank")
    End Sub

    <Test>
    Public Sub SupplierLookupAndCheck()
        LookupAndCheck(Sub() Raise(screen.vendcode, "OnKeyDown", New KeyEventArgs(Keys.F2)), screen.vendcode, screen.vendname, "S002", "Beta Traders")
    End Sub

    ''' <summary>In edit mode: opens the lookup and picks a code, leaves the box, then leaves it again with an unknown code.</summary>
    Private Sub LookupAndCheck(lookup As Action, code As TextBox, name As TextBox, picked As String, pickedName As String)
        screen.cmdEdt.PerformClick()
        Assert.That(Answering(lookup, Pick(picked)), Has.Count.EqualTo(1))
        Leave(code)
        Assert.That({code.Text, name.Text}, [Is].EqualTo({picked, pickedName}))
        code.Text = "X999"
        ' Leaving the box with an unknown code gives exactly one message and blanks the name.
        Assert.That(Answering(Sub() Leave(code)), [Is].EqualTo({"Invalid Code, Please re-enter correct one!"}))
        Assert.That(name.Text, [Is].Empty)
    End Sub

    <Test>
    Public Sub TotalsFollowChequeAdvanceAndGrid()
        screen.cmdEdt.PerformClick()
        Assert.That(screen.advamnt.ReadOnly, [Is].False)
        screen.chkAdvance.Checked = False
        ' Unchecking the advance zeroes it, so netdiff becomes 1000-900=100.
        Assert.That({screen.advamnt.Text, screen.netdiff.Text, screen.advamnt.ReadOnly}, [Is].EqualTo({"0", "100", True}))
        screen.chkAdvance.Checked = True
        screen.advamnt.Text = "25"
        screen.cheqamnt.Text = "1100"
        ' 1100-900 gives 200, and 1100-900-25 gives 175.
        Assert.That({screen.diffcheqcoll.Text, screen.netdiff.Text, screen.advamnt.ReadOnly}, [Is].EqualTo({"200", "175", False}))
        screen.DataGridView1.Rows(0).Cells("paidamnt").Value = "600"
        ' A click on a grid cell makes the screen recompute its totals from the grid.
        Raise(screen.DataGridView1, "OnCellClick", New DataGridViewCellEventArgs(6, 0))
        ' 600+400 gives 1000, and 1100-1000-25 gives 75.
        Assert.That({screen.paidamnt.Text, screen.netdiff.Text}, [Is].EqualTo({"1000", "75"}))
    End Sub

    <Test>
    Public Sub NumericColumnRefusesLetters()
        screen.cmdEdt.PerformClick()
        With screen.DataGridView1
            .CurrentCell = .Rows(0).Cells("paidamnt")
            .BeginEdit(True)
            ' The query is deferred, so each key is sent only when the assertion enumerates it. A
            ' key counts as accepted when the grid's editor leaves it unhandled.
            Dim accepted = From key In "a5.-" Let e = New KeyPressEventArgs(key) Select Not Typed(.EditingControl, e)
            Assert.That(accepted, [Is].EqualTo({False, True, True, True}))
        End With
    End Sub

    Private Function Typed(box As Control, e As KeyPressEventArgs) As Boolean
        Raise(box, "OnKeyPress", e)
        Return e.Handled
    End Function

    <Test>
    Public Sub ExitButtonAndMenuItemsCloseTheScreen()
        screen.cmdExt.PerformClick()
        Assert.That(screen.IsDisposed)
        ' Each lambda takes the screen as an argument so that it reads the menu item from the
        ' fresh screen made for that pass.
        For Each item As Func(Of POUpdtVPAY, ToolStripMenuItem) In {Function(s As POUpdtVPAY) s.ExitToolStripMenuItem, Function(s As POUpdtVPAY) s.ExitToolStripMenuItem2}
            ' A new screen is needed because the previous one is already disposed.
            screen = Program.CreateScreen()
            screen.Show()
            item(screen).PerformClick()
            Assert.That(screen.IsDisposed)
        Next
    End Sub
End Class
