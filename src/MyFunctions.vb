Imports MySql.Data.MySqlClient

Namespace Global.MyFunctions
    Public Module Functions
        ''' <summary>
        ''' dsnCompStr is the connection string that RemoveGLLink and HelpShow pass to getdata and
        ''' exec_sql. sYearTag is appended directly to each table name.
        ''' </summary>
        Public dsnCompType, dsnCompStr, sYearTag, sUserId As String

        ''' <summary>
        ''' Values passed after the SQL are bound in order as @p0, @p1, ...
        ''' </summary>
        Private Function Command(sql As String, connection As MySqlConnection, values() As Object) As MySqlCommand
            ' The result is built through the function name. An empty ParamArray gives UBound -1,
            ' so no parameters are added. For example, values ("A", 5) bind @p0="A" and @p1=5.
            Command = New MySqlCommand(sql, connection)
            For i As Integer = 0 To UBound(values)
                Command.Parameters.AddWithValue("@p" & i, values(i))
            Next
        End Function

        ''' <summary>
        ''' The type argument is not read. Fill opens and closes the connection itself. There is no
        ''' Try here, so database errors reach the caller as exceptions, unlike exec_sql.
        ''' </summary>
        Public Function getdata(type As String, connection As String, sql As String, ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using conn As New MySqlConnection(connection)
                Call New MySqlDataAdapter(Command(sql, conn, values)).Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>
        ''' Returns "" when the statement ran, else the database's error text.
        ''' </summary>
        Public Function exec_sql(type As String, connection As String, sql As String, ParamArray values() As Object) As String
            ' Every exception is caught here, including connection failures, and turned into
            ' returned text, so callers must check the length of the result.
            Try
                Using conn As New MySqlConnection(connection)
                    conn.Open()
                    Command(sql, conn, values).ExecuteNonQuery()
                End Using
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Sub RemoveGLLink(brancode As String, vochtype As String, vochno As String)
            ' Val turns the branch into a number before binding, so non-numeric text matches
            ' branch 0. The error text that exec_sql returns is not read.
            exec_sql(dsnCompType, dsnCompStr, "update glmast" & sYearTag & " set linkvochtype=null,linkvochno=null where brancode=@p0 and linkvochtype=@p1 and linkvochno=@p2", Val(brancode), vochtype, vochno)
        End Sub

        ''' <summary>
        ''' A modal list for helpcode; Enter or a double-click returns the row's returnfield, closing returns "".
        ''' </summary>
        Public Function HelpShow(helpcode As String, formname As String, value As String, returnfield As String, cond As String) As String
            ' This account query serves every helpcode except vochno and brancode. Its @p1 is
            ' "BANK" for bankcode and "VEND" otherwise, because the bind list below always
            ' supplies both value and that type.
            Dim sql As String = "select acctcode,acctdesc from glaccts" & sYearTag & " where accttype=@p1 group by acctcode,acctdesc order by acctcode"
            Select Case helpcode
                ' Here the passed value filters by vochtype, and cmdFind passes the voucher type
                ' as value.
                Case "vochno" : sql = "select vochno,vochdate,brancode,vendcode,cheqamnt from glmast" & sYearTag & " where vochtype=@p0 order by vochno"
                Case "brancode" : sql = "select brancode,brandesc from branch order by brancode"
            End Select
            Dim list As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .MultiSelect = False,
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .DataSource = getdata(dsnCompType, dsnCompStr, sql, value, IIf(helpcode = "bankcode", "BANK", "VEND"))}
            Dim help As New Form With {.Name = "HelpShow", .Text = "Help - " & helpcode, .Size = New Size(520, 360), .StartPosition = FormStartPosition.CenterParent}
            help.Controls.Add(list)
            ' The lambda assigns the function's return variable while ShowDialog blocks, so a pick
            ' becomes the result and closing without one returns "".
            HelpShow = ""
            Dim pick = Sub()
                           If list.CurrentRow Is Nothing Then Exit Sub
                           HelpShow = list.CurrentRow.Cells(returnfield).Value.ToString
                           help.Close()
                       End Sub
            AddHandler list.CellDoubleClick, Sub() pick()
            ' Handled stops Enter from moving to the next row before pick reads CurrentRow.
            AddHandler list.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then e.Handled = True : pick()
            ' Shown runs after the grid has its rows. If several rows match, the last match
            ' becomes current.
            AddHandler help.Shown, Sub()
                                       For Each row As DataGridViewRow In list.Rows
                                           If row.Cells(0).Value.ToString = value Then list.CurrentCell = row.Cells(0)
                                       Next
                                   End Sub
            help.ShowDialog()
            help.Dispose()
        End Function
    End Module

    ''' <summary>
    ''' A text column whose edit box takes digits only, plus "." when AllowDecimal and "-" when AllowMinus.
    ''' </summary>
    Public Class DataGridViewNumericTextBoxColumn
        Inherits DataGridViewTextBoxColumn
        Public Property AllowDecimal As Boolean
        Public Property AllowMinus As Boolean
        ''' <summary>
        ''' The WithEvents field lets Handles follow whichever grid the column is attached to.
        ''' </summary>
        Private WithEvents grid As DataGridView

        Protected Overrides Sub OnDataGridViewChanged()
            MyBase.OnDataGridViewChanged()
            grid = DataGridView
        End Sub

        Private Sub grid_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grid.EditingControlShowing
            ' Editing boxes are reused across columns, so the handler is removed on every show and
            ' re-added only for this column. This keeps other columns unfiltered and avoids adding
            ' the handler twice.
            RemoveHandler e.Control.KeyPress, AddressOf EditKeyPress
            If grid.CurrentCell.OwningColumn Is Me Then AddHandler e.Control.KeyPress, AddressOf EditKeyPress
        End Sub

        Private Sub EditKeyPress(sender As Object, e As KeyPressEventArgs)
            ' Control characters pass so Backspace works. Only single keys are checked, not where
            ' "." or "-" falls or how often it is typed.
            e.Handled = Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) OrElse
                (AllowDecimal AndAlso e.KeyChar = "."c) OrElse (AllowMinus AndAlso e.KeyChar = "-"c))
        End Sub
    End Class
End Namespace
