Imports System.Math
Imports System.Text
Imports System.Xml.XPath

Imports SpreadsheetGear

Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmCoordination
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These fields are Shared, so one set of values serves every instance of this form and keeps
    ''' its values after the window closes, until the process ends.
    ''' </summary>
    Public Shared CurrRow As Integer
    ''' <summary>
    ''' Every Integer field here starts at 0 and every String or object field starts as Nothing,
    ''' because none of them has an initializer; they keep those values until code assigns them.
    ''' </summary>
    Public Shared CurrCol As Integer
    Public Shared currRange As IRange
    Public Shared IDString As String
    Public Shared StatusString As String
    ''' <summary>
    ''' A new window can rely on this Revit handle only after it has been assigned, since it starts
    ''' as Nothing.
    ''' </summary>
    Public Shared Rvtapp As UIApplication
    Public Shared ElSet As String
    Public Shared RunIDS As String
    ''' <summary>
    ''' Unlike the fields around it, this one belongs to each form instance and starts empty in
    ''' every new window.
    ''' </summary>
    Private strIDSwop As String
    Public Shared CompActive As Integer
    Public Shared CurrentDocType As String
    Public Shared CurrentDocName As String
    Public Shared CompareDocName As String
    Public Shared IDMode As Integer
    Public Shared ActiveSheetName As String

    ''' <summary>
    ''' InitializeComponent must run before any control field is used, because each WithEvents field
    ''' is Nothing until it is created there.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is released even if releasing the component
        ' list throws.
        Try
            ' Components are released only on an explicit Dispose, not when the finalizer runs.
            If disposing AndAlso components IsNot Nothing Then
                ' This releases whatever was added to the container that InitializeComponent
                ' creates first.
                components.Dispose()
            End If
        Finally
            ' The base form also disposes its child controls, which is how the ribbon, formula bar
            ' and workbook view are released.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCoordination))
        Me.WorkbookView1 = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.Ribbon1 = New System.Windows.Forms.Ribbon()
        Me.RibbonTab1 = New System.Windows.Forms.RibbonTab()
        Me.RibbonPanel1 = New System.Windows.Forms.RibbonPanel()
        Me.RibbonButton1 = New System.Windows.Forms.RibbonButton()
        Me.RibbonButton15 = New System.Windows.Forms.RibbonButton()
        Me.RibbonButton2 = New System.Windows.Forms.RibbonButton()
        Me.RibbonPanel2 = New System.Windows.Forms.RibbonPanel()
        Me.RibbonButton3 = New System.Windows.Forms.RibbonButton()
        Me.RibbonButton4 = New System.Windows.Forms.RibbonButton()
        Me.RibbonButton5 = New System.Windows.Forms.RibbonButton()
        Me.RibbonSeparator1 = New System.Windows.Forms.RibbonSeparator()
        Me.RibbonButton6 = New System.Windows.Forms.RibbonButton()
        Me.RibbonSeparator3 = New System.Windows.Forms.RibbonSeparator()
        Me.RibbonButton13 = New System.Windows.Forms.RibbonButton()
        Me.RibbonPanel3 = New System.Windows.Forms.RibbonPanel()
        Me.RibbonButton7 = New System.Windows.Forms.RibbonButton()
        Me.RibbonButton8 = New System.Windows.Forms.RibbonButton()
        Me.RibbonPanel4 = New System.Windows.Forms.RibbonPanel()
        Me.RibbonButton9 = New System.Windows.Forms.RibbonButton()
        Me.RibbonButton10 = New System.Windows.Forms.RibbonButton()
        Me.RibbonButton11 = New System.Windows.Forms.RibbonButton()
        Me.RibbonSeparator2 = New System.Windows.Forms.RibbonSeparator()
        Me.RibbonButton14 = New System.Windows.Forms.RibbonButton()
        Me.RibbonPanel5 = New System.Windows.Forms.RibbonPanel()
        Me.RibbonButton12 = New System.Windows.Forms.RibbonButton()
        Me.RibbonTab2 = New System.Windows.Forms.RibbonTab()
        Me.RibbonPanel6 = New System.Windows.Forms.RibbonPanel()
        Me.RibbonButton16 = New System.Windows.Forms.RibbonButton()
        Me.FormulaBar1 = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'WorkbookView1
        '
        Me.WorkbookView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WorkbookView1.Location = New System.Drawing.Point(0, 148)
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.Size = New System.Drawing.Size(1092, 441)
        Me.WorkbookView1.TabIndex = 5
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'Ribbon1
        '
        Me.Ribbon1.CaptionBarVisible = False
        Me.Ribbon1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Ribbon1.Location = New System.Drawing.Point(0, 0)
        Me.Ribbon1.Minimized = False
        Me.Ribbon1.Name = "Ribbon1"
        '
        '
        '
        Me.Ribbon1.OrbDropDown.BorderRoundness = 8
        Me.Ribbon1.OrbDropDown.Location = New System.Drawing.Point(0, 0)
        Me.Ribbon1.OrbDropDown.Name = ""
        Me.Ribbon1.OrbDropDown.Size = New System.Drawing.Size(527, 447)
        Me.Ribbon1.OrbDropDown.TabIndex = 0
        Me.Ribbon1.OrbImage = Nothing
        Me.Ribbon1.OrbStyle = System.Windows.Forms.RibbonOrbStyle.Office_2013
        Me.Ribbon1.OrbVisible = False
        Me.Ribbon1.RibbonTabFont = New System.Drawing.Font("Trebuchet MS", 9.0!)
        Me.Ribbon1.Size = New System.Drawing.Size(1092, 122)
        Me.Ribbon1.TabIndex = 6
        Me.Ribbon1.Tabs.Add(Me.RibbonTab1)
        Me.Ribbon1.Tabs.Add(Me.RibbonTab2)
        Me.Ribbon1.TabsMargin = New System.Windows.Forms.Padding(12, 2, 20, 0)
        Me.Ribbon1.Text = "Ribbon1"
        Me.Ribbon1.ThemeColor = System.Windows.Forms.RibbonTheme.Blue
        '
        'RibbonTab1
        '
        Me.RibbonTab1.Panels.Add(Me.RibbonPanel1)
        Me.RibbonTab1.Panels.Add(Me.RibbonPanel2)
        Me.RibbonTab1.Panels.Add(Me.RibbonPanel3)
        Me.RibbonTab1.Panels.Add(Me.RibbonPanel4)
        Me.RibbonTab1.Panels.Add(Me.RibbonPanel5)
        Me.RibbonTab1.Text = "Tools"
        '
        'RibbonPanel1
        '
        Me.RibbonPanel1.ButtonMoreVisible = False
        Me.RibbonPanel1.Items.Add(Me.RibbonButton1)
        Me.RibbonPanel1.Items.Add(Me.RibbonButton15)
        Me.RibbonPanel1.Items.Add(Me.RibbonButton2)
        Me.RibbonPanel1.Text = "Elements"
        '
        'RibbonButton1
        '
        Me.RibbonButton1.CheckOnClick = True
        Me.RibbonButton1.Image = My.Resources.link_icon
        Me.RibbonButton1.SmallImage = CType(resources.GetObject("RibbonButton1.SmallImage"), System.Drawing.Image)
        Me.RibbonButton1.Text = "Dynamic Link"
        '
        'RibbonButton15
        '
        Me.RibbonButton15.Image = My.Resources.Letter_M_blue_icon
        Me.RibbonButton15.SmallImage = CType(resources.GetObject("RibbonButton15.SmallImage"), System.Drawing.Image)
        Me.RibbonButton15.Text = "Toggle ID"
        '
        'RibbonButton2
        '
        Me.RibbonButton2.Image = My.Resources._Next
        Me.RibbonButton2.SmallImage = CType(resources.GetObject("RibbonButton2.SmallImage"), System.Drawing.Image)
        Me.RibbonButton2.Text = "Run IDs"
        '
        'RibbonPanel2
        '
        Me.RibbonPanel2.ButtonMoreVisible = False
        Me.RibbonPanel2.Items.Add(Me.RibbonButton3)
        Me.RibbonPanel2.Items.Add(Me.RibbonButton4)
        Me.RibbonPanel2.Items.Add(Me.RibbonButton5)
        Me.RibbonPanel2.Items.Add(Me.RibbonSeparator1)
        Me.RibbonPanel2.Items.Add(Me.RibbonButton6)
        Me.RibbonPanel2.Items.Add(Me.RibbonSeparator3)
        Me.RibbonPanel2.Items.Add(Me.RibbonButton13)
        Me.RibbonPanel2.Text = "Model Comparison Info"
        '
        'RibbonButton3
        '
        Me.RibbonButton3.Image = My.Resources.Actions_document_save_all_icon
        Me.RibbonButton3.SmallImage = CType(resources.GetObject("RibbonButton3.SmallImage"), System.Drawing.Image)
        Me.RibbonButton3.Text = "Save"
        '
        'RibbonButton4
        '
        Me.RibbonButton4.Image = My.Resources.Open
        Me.RibbonButton4.SmallImage = CType(resources.GetObject("RibbonButton4.SmallImage"), System.Drawing.Image)
        Me.RibbonButton4.Text = "Open"
        '
        'RibbonButton5
        '
        Me.RibbonButton5.Enabled = False
        Me.RibbonButton5.Image = My.Resources.delete_file_icon
        Me.RibbonButton5.SmallImage = CType(resources.GetObject("RibbonButton5.SmallImage"), System.Drawing.Image)
        Me.RibbonButton5.Text = "Close"
        '
        'RibbonButton6
        '
        Me.RibbonButton6.Enabled = False
        Me.RibbonButton6.Image = My.Resources.Compare_32
        Me.RibbonButton6.SmallImage = CType(resources.GetObject("RibbonButton6.SmallImage"), System.Drawing.Image)
        Me.RibbonButton6.Text = "Compare"
        '
        'RibbonButton13
        '
        Me.RibbonButton13.Image = My.Resources.Import_export_icon
        Me.RibbonButton13.SmallImage = CType(resources.GetObject("RibbonButton13.SmallImage"), System.Drawing.Image)
        Me.RibbonButton13.Text = "Status Document"
        '
        'RibbonPanel3
        '
        Me.RibbonPanel3.ButtonMoreVisible = False
        Me.RibbonPanel3.Items.Add(Me.RibbonButton7)
        Me.RibbonPanel3.Items.Add(Me.RibbonButton8)
        Me.RibbonPanel3.Text = "Model Tools (None)"
        '
        'RibbonButton7
        '
        Me.RibbonButton7.Image = My.Resources.import_icon
        Me.RibbonButton7.SmallImage = CType(resources.GetObject("RibbonButton7.SmallImage"), System.Drawing.Image)
        Me.RibbonButton7.Text = "Get ID"
        '
        'RibbonButton8
        '
        Me.RibbonButton8.Image = My.Resources.export_icon
        Me.RibbonButton8.SmallImage = CType(resources.GetObject("RibbonButton8.SmallImage"), System.Drawing.Image)
        Me.RibbonButton8.Text = "Set ID"
        '
        'RibbonPanel4
        '
        Me.RibbonPanel4.ButtonMoreVisible = False
        Me.RibbonPanel4.Items.Add(Me.RibbonButton9)
        Me.RibbonPanel4.Items.Add(Me.RibbonButton10)
        Me.RibbonPanel4.Items.Add(Me.RibbonButton11)
        Me.RibbonPanel4.Items.Add(Me.RibbonSeparator2)
        Me.RibbonPanel4.Items.Add(Me.RibbonButton14)
        Me.RibbonPanel4.Text = "Status Change"
        '
        'RibbonButton9
        '
        Me.RibbonButton9.Image = My.Resources.accept
        Me.RibbonButton9.SmallImage = CType(resources.GetObject("RibbonButton9.SmallImage"), System.Drawing.Image)
        Me.RibbonButton9.Text = "Approved"
        '
        'RibbonButton10
        '
        Me.RibbonButton10.Image = My.Resources.Pending
        Me.RibbonButton10.SmallImage = CType(resources.GetObject("RibbonButton10.SmallImage"), System.Drawing.Image)
        Me.RibbonButton10.Text = "Pending"
        '
        'RibbonButton11
        '
        Me.RibbonButton11.Image = My.Resources.Reject
        Me.RibbonButton11.SmallImage = CType(resources.GetObject("RibbonButton11.SmallImage"), System.Drawing.Image)
        Me.RibbonButton11.Text = "Reject"
        '
        'RibbonButton14
        '
        Me.RibbonButton14.Image = My.Resources.Refresh_icon
        Me.RibbonButton14.SmallImage = CType(resources.GetObject("RibbonButton14.SmallImage"), System.Drawing.Image)
        Me.RibbonButton14.Text = "Apply Status"
        '
        'RibbonPanel5
        '
        Me.RibbonPanel5.ButtonMoreVisible = False
        Me.RibbonPanel5.Items.Add(Me.RibbonButton12)
        Me.RibbonPanel5.Text = "Display"
        '
        'RibbonButton12
        '
        Me.RibbonButton12.Image = My.Resources.document_write_icon
        Me.RibbonButton12.SmallImage = CType(resources.GetObject("RibbonButton12.SmallImage"), System.Drawing.Image)
        Me.RibbonButton12.Style = System.Windows.Forms.RibbonButtonStyle.DropDown
        Me.RibbonButton12.Text = "Current Sheet"
        '
        'RibbonTab2
        '
        Me.RibbonTab2.Panels.Add(Me.RibbonPanel6)
        Me.RibbonTab2.Text = "Settings"
        '
        'RibbonPanel6
        '
        Me.RibbonPanel6.ButtonMoreVisible = False
        Me.RibbonPanel6.Items.Add(Me.RibbonButton16)
        Me.RibbonPanel6.Text = "Home"
        '
        'RibbonButton16
        '
        Me.RibbonButton16.Image = My.Resources.database_process_icon
        Me.RibbonButton16.SmallImage = CType(resources.GetObject("RibbonButton16.SmallImage"), System.Drawing.Image)
        Me.RibbonButton16.Text = "Settings"
        '
        'FormulaBar1
        '
        Me.FormulaBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FormulaBar1.Location = New System.Drawing.Point(0, 121)
        Me.FormulaBar1.Name = "FormulaBar1"
        Me.FormulaBar1.Size = New System.Drawing.Size(1092, 27)
        Me.FormulaBar1.TabIndex = 7
        Me.FormulaBar1.TabStop = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmCoordination
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1092, 589)
        Me.Controls.Add(Me.FormulaBar1)
        Me.Controls.Add(Me.Ribbon1)
        Me.Controls.Add(Me.WorkbookView1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCoordination"
        Me.Text = "Active model coordination sheet"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Handles clauses bind to these field names, so renaming a field detaches its event handlers.
    ''' </summary>
    Friend WithEvents Ribbon1 As System.Windows.Forms.Ribbon
    ''' <summary>
    ''' Panels appear on this "Tools" tab in the order InitializeComponent adds them, from Elements
    ''' through Display.
    ''' </summary>
    Friend WithEvents RibbonTab1 As System.Windows.Forms.RibbonTab
    Friend WithEvents RibbonPanel1 As System.Windows.Forms.RibbonPanel
    Friend WithEvents RibbonButton2 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonPanel2 As System.Windows.Forms.RibbonPanel
    Friend WithEvents RibbonButton3 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonButton4 As System.Windows.Forms.RibbonButton
    ''' <summary>
    ''' The Close button and the Compare button both start disabled, so clicks on them have no
    ''' effect until code sets Enabled to True.
    ''' </summary>
    Friend WithEvents RibbonButton5 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonButton6 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonPanel3 As System.Windows.Forms.RibbonPanel
    Friend WithEvents RibbonButton7 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonButton8 As System.Windows.Forms.RibbonButton
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' OpenFileDialog1 starts with FileName set to its own control name, so that text fills the
    ''' dialog's file box unless code replaces it first.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents RibbonPanel4 As System.Windows.Forms.RibbonPanel
    Friend WithEvents RibbonButton9 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonButton10 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonButton11 As System.Windows.Forms.RibbonButton
    ''' <summary>
    ''' CheckOnClick is True for this button, so each click flips its Checked state and gives it an
    ''' on/off meaning.
    ''' </summary>
    Friend WithEvents RibbonButton1 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonPanel5 As System.Windows.Forms.RibbonPanel
    ''' <summary>
    ''' This button uses the DropDown style, so its choices come from items attached to its
    ''' drop-down rather than a single click action.
    ''' </summary>
    Friend WithEvents RibbonButton12 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonSeparator1 As System.Windows.Forms.RibbonSeparator
    Friend WithEvents RibbonSeparator2 As System.Windows.Forms.RibbonSeparator
    Friend WithEvents RibbonButton14 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonButton15 As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonSeparator3 As System.Windows.Forms.RibbonSeparator
    Friend WithEvents RibbonButton13 As System.Windows.Forms.RibbonButton
    ''' <summary>
    ''' The "Settings" tab is added to the ribbon after "Tools", so it appears second.
    ''' </summary>
    Friend WithEvents RibbonTab2 As System.Windows.Forms.RibbonTab
    Friend WithEvents RibbonPanel6 As System.Windows.Forms.RibbonPanel
    Friend WithEvents RibbonButton16 As System.Windows.Forms.RibbonButton

End Class
