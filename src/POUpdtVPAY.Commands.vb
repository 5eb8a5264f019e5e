' Handles the cancel, edit and save buttons of a voucher form, with AddMode as the shared state: 0
' means browse, and 2, set by the edit button, means edit. Cancelling flags the year table's line
' rows and then its header row as cancelled, removes the GL link and reloads through InitReco.
' Saving writes the header, then each grid line, and stops at the first error. MQuery, mErrMessage
' and misErrors are form-level values shared across these handlers.
Partial Public Class POUpdtVPAY
    Inherits System.Windows.Forms.Form

#Region "Command Button Click Event Codes"
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click

        TabControl1.SelectedTab = TabPage1
        ' Cancelling is allowed only in browse mode, because any nonzero AddMode exits here.
        If AddMode Then Exit Sub
        Dim msgret
        ' After a failed cancel, misErrors stays above zero, so later clicks exit here until
        ' something else resets the count.
        If misErrors > 0 Then Exit Sub
        msgret = MsgBox("Are You Sure, Cancel this document ?", MsgBoxStyle.YesNo, "Question")
        If msgret <> MsgBoxResult.Yes Then Exit Sub
        'proceed to cancel
        misErrors = 0
        mErrMessage = ""
        ' sYearTag is appended to the table name, so the update goes to the year-specific table.
        MQuery = "Update gltran" & sYearTag & " set "
        MQuery = MQuery & "iscancel=1 "
        ' Val turns non-numeric branch text into 0, so that text matches branch 0 rather than
        ' raising an error.
        MQuery = MQuery & "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, MQuery)
        ' The header is flagged only when the line update returned an empty message.
        If Len(Trim(mErrMessage)) = 0 Then
            MQuery = "Update glmast" & sYearTag & " set "
            MQuery = MQuery & "iscancel=1,"
            MQuery = MQuery & "cancuser='" & SqlText(sUserId) & "',"
            MQuery = MQuery & "cancdate='" & Format(Now, "yyyy/MM/dd HH:mm") & "' "
            MQuery = MQuery & "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, MQuery)
        End If
        If Len(Trim(mErrMessage)) > 0 Then
            misErrors = misErrors + 1
            txtMessage.Text = mErrMessage
            MsgBox("Deletion Failed ...... " + Trim(mErrMessage))
            Exit Sub
        End If
        ' The GL link is removed only after both updates have succeeded.
        RemoveGLLink(brancode.Text, vochtype.Text, vochno.Text)
        MsgBox("Document Deletion/Cancelled Seccessfully!")
        vochno.Text = ""
        AddMode = Nothing : CurRec = Nothing
        InitReco()
    End Sub
    Private Sub cmdEdt_Click(sender As System.Object, e As System.EventArgs) Handles cmdEdt.Click
        TabControl1.SelectedTab = TabPage1
        If AddMode > 0 OrElse Len(Trim(vochno.Text)) = 0 Then Exit Sub
        AddMode = 2
        ' The advance amount becomes editable only while chkAdvance is checked.
        advamnt.ReadOnly = Not chkAdvance.Checked
    End Sub

    ''' <summary>
    ''' Writes the header and each grid line's editable cells back, then reloads the voucher in browse mode. On
    ''' a failure the message shows and the screen stays in edit mode.
    ''' </summary>
    Private Sub cmdSav_Click(sender As System.Object, e As System.EventArgs) Handles cmdSav.Click
        If AddMode < 1 Then Exit Sub
        MQuery = "Update glmast" & sYearTag & " set vendcode=@p0,corrcode=@p1,cheqno=@p2,cheqdate=@p3,cheqdrwn=@p4,cheqamnt=@p5,advamnt=@p6 "
        MQuery = MQuery & "Where brancode=@p7 and vochtype=@p8 and vochno=@p9"
        ' The values bind positionally to @p0 through @p9 in the order they are listed.
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, MQuery, Trim(vendcode.Text), Trim(corrcode.Text), cheqno.Text, cheqdate.Value.Date, cheqdrwn.Text,
                               Val(cheqamnt.Text), Val(advamnt.Text), Val(brancode.Text), vochtype.Text, vochno.Text)
        ' The database computes the value-after columns from other row columns, not from grid
        ' cells.
        MQuery = "Update gltran" & sYearTag & " set whtaxpct=@p0,whtaxamnt=@p1,paidamnt=@p2,discamnt=@p3,valueafterwhtax=invamnt-whtaxamnt,"
        MQuery = MQuery & "valueafterpaid=valueafterwhtax-paidamnt,valueafterdisc=valueafterpaid-discamnt Where brancode=@p4 and vochtype=@p5 and vochno=@p6 and tranno=@p7"
        For Each line As DataGridViewRow In DataGridView1.Rows
            ' A non-empty message from the header or an earlier line skips every remaining line.
            ' Lines written before the failure stay written.
            If Len(mErrMessage) = 0 Then mErrMessage = exec_sql(dsnCompType, dsnCompStr, MQuery, Val(line.Cells("whtaxpct").Value), Val(line.Cells("whtaxamnt").Value),
                Val(line.Cells("paidamnt").Value), Val(line.Cells("discamnt").Value), Val(brancode.Text), vochtype.Text, vochno.Text, Val(line.Cells("tranno").Value))
        Next
        If Len(mErrMessage) > 0 Then
            txtMessage.Text = mErrMessage
            MsgBox("Saving Failed ...... " + mErrMessage)
            Exit Sub
        End If
        AddMode = Nothing : CurRec = Nothing
        InitReco()
    End Sub
#End Region

    Private Function SqlText(ByVal value As String) As String
        ' Doubling each apostrophe lets text sit inside a quoted SQL literal, so it's becomes
        ' it''s.
        Return Replace(value, "'", "''")
    End Function
End Class
