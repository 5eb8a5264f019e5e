Partial Public Class POUpdtVPAY
    Inherits System.Windows.Forms.Form

#Region "Command Button Click Event Codes"
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        TabControl1.SelectedTab = TabPage1
        If AddMode Then Exit Sub
        Dim VDT As Date
        Dim msgret
        VDT = vochdate.Value
        ' A failed cancel increments misErrors below, so later clicks stop here until misErrors is
        ' cleared.
        If misErrors > 0 Then Exit Sub
        msgret = MsgBox("Are You Sure, Cancel this document ?", MsgBoxStyle.YesNo, "Question")
        If msgret <> MsgBoxResult.Yes Then Exit Sub
        'proceed to cancel
        misErrors = 0
        mErrMessage = ""
        MQuery = "Update gltran" & sYearTag & " set "
        MQuery = MQuery & "iscancel=1 "
        ' brancode goes in unquoted as a number through Val, so non-numeric text matches branch 0.
        MQuery = MQuery & "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, MQuery)
        ' The header is marked cancelled only when the transaction update returned no error text.
        If Len(Trim(mErrMessage)) = 0 Then
            MQuery = "Update glmast" & sYearTag & " set "
            MQuery = MQuery & "iscancel=1,"
            MQuery = MQuery & "cancuser='" & SqlText(sUserId) & "',"
            ' The cancel time is stored as text to the minute, without seconds.
            MQuery = MQuery & "cancdate='" & Format(Now, "yyyy/MM/dd HH:mm") & "' "
            MQuery = MQuery & "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, MQuery)
        End If
        RemoveGLLink(brancode.Text, vochtype.Text, vochno.Text)
        If Len(Trim(mErrMessage)) > 0 Then
            misErrors = misErrors + 1
            txtMessage.Text = mErrMessage
            MsgBox("Deletion Failed ...... " + Trim(mErrMessage))
            Exit Sub
        End If
        MsgBox("Document Deletion/Cancelled Seccessfully!")
        vochno.Text = ""
        AddMode = Nothing : CurRec = Nothing
        InitReco()
    End Sub
#End Region

    ''' <summary>
    ''' Doubles each single quote so user text stays inside its quoted SQL literal. For example, A'B
    ''' becomes A''B.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function
End Class
