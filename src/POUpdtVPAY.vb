Imports MySql.Data.MySqlClient
Imports System.Data
Imports System.Math
Imports System.String
Imports System.Drawing.Printing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class POUpdtVPAY
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Dispose run even if disposing the component container throws, so
        ' the window handle and controls are still released.
        Try
            ' disposing is False when the call comes from the finalizer. Managed components must
            ' not be touched then, and components stays Nothing when the designer added no
            ' components.
            If disposing AndAlso components IsNot Nothing Then
                ' In this form InitializeComponent never assigns components, so it stays Nothing
                ' and this branch is skipped. The controls are not in it and are released through
                ' the form's control tree when the base Dispose runs.
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in other parts of this partial class bind to these controls.
    ''' Assigning a new instance to a field moves its handlers to that instance.
    ''' </summary>
    Friend WithEvents lblLine As System.Windows.Forms.Label
    ''' <summary>
    ''' StatusStrip1 holds one item, txtMessage, so text assigned to txtMessage.Text is what the
    ''' form's status bar shows.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents txtMessage As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' MenuStrip and ToolStrip are both added to the form, and InitializeComponent makes MenuStrip
    ''' the form's MainMenuStrip as its last step.
    ''' </summary>
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    ''' <summary>
    ''' General Ledger is a drop-down holding Company Profile, ToolStripSeparator8 and
    ''' ExitToolStripMenuItem2. That gives the form two Exit menu items, this nested one and the
    ''' top-level ExitToolStripMenuItem.
    ''' </summary>
    Friend WithEvents GeneralLedgerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CompanyProfileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' The toolbar buttons appear in the order they are passed to ToolStrip.Items.AddRange, with
    ''' separators grouping New/Edit, Save/Revert, Cancel Voucher, Find, Preview/Print,
    ''' Previous/Next, Switch Branch and Exit.
    ''' </summary>
    Friend WithEvents cmdNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdEdt As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdSav As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdRev As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' cmdDel is captioned "Cancel Voucher", not Delete.
    ''' </summary>
    Friend WithEvents cmdDel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdPrvw As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdPrnt As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdPrev As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdExt As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' TabControl1 has a single page, TabPage1, and fills the form.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Panel4 fills TabPage1 and is the parent of every control created through Place, Lbl and Box.
    ''' It must exist before the first of those calls.
    ''' </summary>
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Built by Box with the default locked value, so brancode is read-only like every box except
    ''' cheqno, vendcode, corrcode, cheqdrwn and cheqamnt.
    ''' </summary>
    Friend WithEvents brancode As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Placed at x 192, just right of vendcode (100 + 90 = 190), with vendname starting at 222.
    ''' </summary>
    Friend WithEvents h_vendcode As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents vendcode As System.Windows.Forms.TextBox
    Friend WithEvents vendname As System.Windows.Forms.TextBox
    Friend WithEvents linkvochno As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Created hidden with red text "CANCELLED" and only shows once Visible is set True.
    ''' </summary>
    Friend WithEvents isCancel As System.Windows.Forms.Label
    Friend WithEvents vochdate As System.Windows.Forms.DateTimePicker
    Friend WithEvents vochtype As System.Windows.Forms.TextBox
    Friend WithEvents vochno As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmdSwBranch As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtclosbal As System.Windows.Forms.Label
    Friend WithEvents closbal As System.Windows.Forms.TextBox
    Friend WithEvents h_corrcode As System.Windows.Forms.Button
    Friend WithEvents txtcorrcode As System.Windows.Forms.Label
    Friend WithEvents corrcode As System.Windows.Forms.TextBox
    Friend WithEvents corrdesc As System.Windows.Forms.TextBox
    Friend WithEvents ShowOutsInvc As System.Windows.Forms.Button
    ''' <summary>
    ''' No columns are defined for DataGridView1 here. It spans 822 by 296 pixels between the cheque
    ''' row and the divider line.
    ''' </summary>
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents cheqdate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cheqdrwn As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cheqno As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cheqamnt As System.Windows.Forms.TextBox
    Friend WithEvents paidamnt As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    ''' <summary>
    ''' diffcheqcoll and netdiff split one 110-pixel slot into two 54-pixel boxes, at x 723 and 779.
    ''' </summary>
    Friend WithEvents diffcheqcoll As System.Windows.Forms.TextBox
    ''' <summary>
    ''' advamnt is read-only and is the only box given a WhiteSmoke background.
    ''' </summary>
    Friend WithEvents advamnt As System.Windows.Forms.TextBox
    Friend WithEvents chkAdvance As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents whtaxamnt As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents valueafterwhtax As System.Windows.Forms.TextBox
    Friend WithEvents invamnt As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents valueafterpaid As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents netdiff As System.Windows.Forms.TextBox
    Friend WithEvents valueafterdisc As System.Windows.Forms.TextBox
    Friend WithEvents discamnt As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label

    ''' <summary>
    ''' Each name in a Dim list takes the type that follows it. ActiInit, CurRec, AddMode and
    ''' misErrors are therefore VariantType enum fields, not Variant or Object, and MaxCode and
    ''' CurrCode are VariantType as well.
    ''' </summary>
    Dim ActiInit, CurRec, AddMode, misErrors As VariantType, MQuery As String, MaxCode, CurrCode As VariantType

    ''' <summary>
    ''' Starts at 0 as an Integer default.
    ''' </summary>
    Dim mtranno As Integer

    ''' <summary>
    ''' dtFindHelpData is Nothing until a table is assigned to it.
    ''' </summary>
    Dim dtFindHelpData As DataTable

    ''' <summary>
    ''' These strings are Nothing, not empty, until they are first assigned.
    ''' </summary>
    Dim mFindQuery, mFindCond, mErrMessage As String

    ''' <summary>
    ''' Holds the default Date value until assigned.
    ''' </summary>
    Dim mCurrDate As Date

    ''' <summary>
    ''' Booleans start as False, so adding, editing, deleting and printing are all refused until
    ''' these flags are set.
    ''' </summary>
    Dim AlowAdd, AlowEdt, AlowDel, AlowPrnt As Boolean

    ''' <summary>
    ''' The default location code is held as a Double and starts at 0, with an empty description.
    ''' </summary>
    Dim mlocacode_defa As Double = 0
    Dim mlocadesc_defa As String = ""

    ''' <summary>
    ''' Exporting and emailing are likewise off until these flags are set.
    ''' </summary>
    Dim AlowExport, AlowEmail As Boolean

    ''' <summary>
    ''' The project code is a Decimal, while the default location code above is a Double.
    ''' </summary>
    Dim mprojcode As Decimal = 0
    ''' <summary>
    ''' Starts as an empty string, unlike mFindQuery and the others, which start as Nothing.
    ''' </summary>
    Dim mnotetypes As String = ""

    Private Sub InitializeComponent()
        Name = "POUpdtVPAY"
        Text = "Supplier Payment Voucher"
        ClientSize = New Size(850, 620)
        Panel4 = New Panel With {.Dock = DockStyle.Fill}
        Label1 = Lbl("Branch / Type", 8, 8) : brancode = Box("brancode", 100, 8, 50) : vochtype = Box("vochtype", 155, 8, 70)
        Label8 = Lbl("Voucher No.", 330, 8) : vochno = Box("vochno", 420, 8, 120)
        Label4 = Lbl("Date", 600, 8) : vochdate = Place(New DateTimePicker With {.Format = DateTimePickerFormat.Short}, 690, 8, 120)
        Label16 = Lbl("Link Voucher", 8, 34) : linkvochno = Box("linkvochno", 100, 34, 125)
        Label5 = Lbl("Cheque No.", 330, 34) : cheqno = Box("cheqno", 420, 34, 120, False)
        Label15 = Lbl("Cheque Date", 600, 34) : cheqdate = Place(New DateTimePicker With {.Format = DateTimePickerFormat.Short}, 690, 34, 120)
        Label17 = Lbl("Supplier", 8, 60) : vendcode = Box("vendcode", 100, 60, 90, False)
        h_vendcode = Place(New Button With {.Text = "..."}, 192, 58, 26, 24) : vendname = Box("vendname", 222, 60, 318)
        txtclosbal = Lbl("Balance", 600, 60) : closbal = Box("closbal", 690, 60, 120)
        txtcorrcode = Lbl("Bank Account", 8, 86) : corrcode = Box("corrcode", 100, 86, 90, False)
        h_corrcode = Place(New Button With {.Text = "..."}, 192, 84, 26, 24) : corrdesc = Box("corrdesc", 222, 86, 318)
        Label13 = Lbl("Drawn On", 600, 86) : cheqdrwn = Box("cheqdrwn", 690, 86, 120, False)
        Label2 = Lbl("Cheque Amt.", 8, 112) : cheqamnt = Box("cheqamnt", 100, 112, 125, False)
        chkAdvance = Place(New CheckBox With {.Text = "Advance"}, 330, 112, 88) : advamnt = Box("advamnt", 420, 112, 120)
        advamnt.BackColor = Color.WhiteSmoke
        isCancel = Place(New Label With {.Text = "CANCELLED", .ForeColor = Color.Red, .Visible = False}, 560, 115, 90)
        ShowOutsInvc = Place(New Button With {.Text = "Outstanding Invoices"}, 690, 110, 140, 24)
        DataGridView1 = Place(New DataGridView, 8, 140, 822, 296)
        lblLine = Place(New Label With {.BorderStyle = BorderStyle.Fixed3D}, 8, 442, 822, 2)
        Label11 = Lbl("Invoices", 8, 450) : invamnt = Box("invamnt", 93, 450, 110)
        Label7 = Lbl("WH Tax", 218, 450) : whtaxamnt = Box("whtaxamnt", 303, 450, 110)
        Label9 = Lbl("After Tax", 428, 450) : valueafterwhtax = Box("valueafterwhtax", 513, 450, 110)
        Label6 = Lbl("Payments", 638, 450) : paidamnt = Box("paidamnt", 723, 450, 110)
        Label12 = Lbl("After Paid", 8, 476) : valueafterpaid = Box("valueafterpaid", 93, 476, 110)
        Label10 = Lbl("Discount", 218, 476) : discamnt = Box("discamnt", 303, 476, 110)
        Label3 = Lbl("After Disc", 428, 476) : valueafterdisc = Box("valueafterdisc", 513, 476, 110)
        Label14 = Lbl("Chq-Paid / Net", 638, 476) : diffcheqcoll = Box("diffcheqcoll", 723, 476, 54) : netdiff = Box("netdiff", 779, 476, 54)
        TabPage1 = New TabPage("Voucher")
        TabPage1.Controls.Add(Panel4)
        TabControl1 = New TabControl With {.Dock = DockStyle.Fill}
        TabControl1.TabPages.Add(TabPage1)
        cmdNew = New ToolStripButton("New") : cmdEdt = New ToolStripButton("Edit") : cmdSav = New ToolStripButton("Save") : cmdRev = New ToolStripButton("Revert")
        cmdDel = New ToolStripButton("Cancel Voucher") : cmdFind = New ToolStripButton("Find") : cmdPrvw = New ToolStripButton("Preview") : cmdPrnt = New ToolStripButton("Print")
        cmdPrev = New ToolStripButton("Previous") : cmdNext = New ToolStripButton("Next") : cmdSwBranch = New ToolStripButton("Switch Branch") : cmdExt = New ToolStripButton("Exit")
        ToolStripSeparator1 = New ToolStripSeparator : ToolStripSeparator2 = New ToolStripSeparator : ToolStripSeparator3 = New ToolStripSeparator
        ToolStripSeparator4 = New ToolStripSeparator : ToolStripSeparator5 = New ToolStripSeparator : ToolStripSeparator6 = New ToolStripSeparator
        ToolStripSeparator7 = New ToolStripSeparator : ToolStripSeparator8 = New ToolStripSeparator : ToolStripSeparator10 = New ToolStripSeparator
        ToolStrip = New ToolStrip
        ToolStrip.Items.AddRange({cmdNew, cmdEdt, ToolStripSeparator1, cmdSav, cmdRev, ToolStripSeparator2, cmdDel, ToolStripSeparator3, cmdFind, ToolStripSeparator5,
            cmdPrvw, cmdPrnt, ToolStripSeparator10, cmdPrev, cmdNext, ToolStripSeparator4, cmdSwBranch, ToolStripSeparator7, cmdExt, ToolStripSeparator6})
        CompanyProfileToolStripMenuItem = New ToolStripMenuItem("Company Profile") : ExitToolStripMenuItem2 = New ToolStripMenuItem("Exit")
        GeneralLedgerToolStripMenuItem = New ToolStripMenuItem("General Ledger", Nothing, CompanyProfileToolStripMenuItem, ToolStripSeparator8, ExitToolStripMenuItem2)
        ExitToolStripMenuItem = New ToolStripMenuItem("Exit")
        MenuStrip = New MenuStrip
        MenuStrip.Items.AddRange({GeneralLedgerToolStripMenuItem, ExitToolStripMenuItem})
        txtMessage = New ToolStripStatusLabel
        StatusStrip1 = New StatusStrip
        StatusStrip1.Items.Add(txtMessage)
        Controls.AddRange({TabControl1, ToolStrip, MenuStrip, StatusStrip1})
        MainMenuStrip = MenuStrip
    End Sub

    ''' <summary>
    ''' Generic so the caller gets back the same typed control, which lets one line both position it
    ''' and store it in its field. A NullReferenceException follows if this is called before Panel4
    ''' is assigned.
    ''' </summary>
    Private Function Place(Of T As Control)(item As T, x As Integer, y As Integer, width As Integer, Optional height As Integer = 21) As T
        ' Sets left, top, width and height together. For example, h_vendcode gets 192, 58, 26, 24,
        ' while text boxes fall back to the default height of 21.
        item.SetBounds(x, y, width, height)
        Panel4.Controls.Add(item)
        ' The instance passed in is returned, not a copy, so the field and the panel hold the same
        ' control.
        Return item
    End Function

    ''' <summary>
    ''' Each label is moved down 3 pixels and sized 84 by 18, so a label asked for at y 8 sits at y
    ''' 11. Its text then lines up with a 21-pixel box at y 8, and a label at x 8 ends at x 92, just
    ''' before boxes at 93 or 100.
    ''' </summary>
    Private Function Lbl(text As String, x As Integer, y As Integer) As Label
        Return Place(New Label With {.Text = text}, x, y + 3, 84, 18)
    End Function

    ''' <summary>
    ''' locked defaults to True, so a box is read-only unless the caller passes False. The Name
    ''' given matches the field the box is stored in.
    ''' </summary>
    Private Function Box(name As String, x As Integer, y As Integer, width As Integer, Optional locked As Boolean = True) As TextBox
        Return Place(New TextBox With {.Name = name, .ReadOnly = locked}, x, y, width)
    End Function

    ''' <summary>
    ''' InitializeComponent must run first. Every WithEvents control field is Nothing until it does,
    ''' and Handles clauses on those fields only attach when the fields are assigned.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
