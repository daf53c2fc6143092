<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class wcPortfolioSet
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose call, never from a finalizer,
        ' because they are managed objects that may already be collected by then.
        If disposing AndAlso components IsNot Nothing Then
            ' This disposes ToolTip1, which was created with Me.components as its container;
            ' the controls themselves are released through the Controls collection by the base
            ' class.
            components.Dispose()
        End If
        ' Always called, even when disposing is False, so the base class can still release the
        ' window handle.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(wcPortfolioSet))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.ComboBox_AutoComplete = New System.Windows.Forms.ComboBox
        Me.tbPrice = New System.Windows.Forms.TextBox
        Me.tbQty = New System.Windows.Forms.TextBox
        Me.tbLower = New System.Windows.Forms.TextBox
        Me.tbUpper = New System.Windows.Forms.TextBox
        Me.tbSellPrice = New System.Windows.Forms.TextBox
        Me.tbSellQty = New System.Windows.Forms.TextBox
        Me.PerProfitLossTextBox = New System.Windows.Forms.TextBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.tstxtTotalPPL = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tstxtTotalPL = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tstxtTotalCost = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.VatToolStripTextBox = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripLabel6 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel
        Me.CostMarginToolStripTextBox = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripLabel7 = New System.Windows.Forms.ToolStripLabel
        Me.tsbtnDetailsCM = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(1060, 694)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ComboBox_AutoComplete
        '
        Me.ComboBox_AutoComplete.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.ComboBox_AutoComplete.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ComboBox_AutoComplete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_AutoComplete.FormattingEnabled = True
        Me.ComboBox_AutoComplete.Location = New System.Drawing.Point(109, 607)
        Me.ComboBox_AutoComplete.Name = "ComboBox_AutoComplete"
        Me.ComboBox_AutoComplete.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox_AutoComplete.TabIndex = 1
        '
        'tbPrice
        '
        Me.tbPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbPrice.Location = New System.Drawing.Point(3, 608)
        Me.tbPrice.Name = "tbPrice"
        Me.tbPrice.Size = New System.Drawing.Size(100, 20)
        Me.tbPrice.TabIndex = 2
        '
        'tbQty
        '
        Me.tbQty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbQty.Location = New System.Drawing.Point(745, 634)
        Me.tbQty.Name = "tbQty"
        Me.tbQty.Size = New System.Drawing.Size(100, 20)
        Me.tbQty.TabIndex = 3
        '
        'tbLower
        '
        Me.tbLower.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbLower.Location = New System.Drawing.Point(109, 634)
        Me.tbLower.Name = "tbLower"
        Me.tbLower.Size = New System.Drawing.Size(100, 20)
        Me.tbLower.TabIndex = 4
        '
        'tbUpper
        '
        Me.tbUpper.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbUpper.Location = New System.Drawing.Point(3, 634)
        Me.tbUpper.Name = "tbUpper"
        Me.tbUpper.Size = New System.Drawing.Size(100, 20)
        Me.tbUpper.TabIndex = 5
        '
        'tbSellPrice
        '
        Me.tbSellPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbSellPrice.Location = New System.Drawing.Point(639, 634)
        Me.tbSellPrice.Name = "tbSellPrice"
        Me.tbSellPrice.Size = New System.Drawing.Size(100, 20)
        Me.tbSellPrice.TabIndex = 6
        '
        'tbSellQty
        '
        Me.tbSellQty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbSellQty.Location = New System.Drawing.Point(533, 634)
        Me.tbSellQty.Name = "tbSellQty"
        Me.tbSellQty.Size = New System.Drawing.Size(100, 20)
        Me.tbSellQty.TabIndex = 7
        '
        'PerProfitLossTextBox
        '
        Me.PerProfitLossTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PerProfitLossTextBox.Location = New System.Drawing.Point(215, 634)
        Me.PerProfitLossTextBox.Name = "PerProfitLossTextBox"
        Me.PerProfitLossTextBox.Size = New System.Drawing.Size(100, 20)
        Me.PerProfitLossTextBox.TabIndex = 10
        '
        'ToolTip1
        '
        Me.ToolTip1.Active = False
        Me.ToolTip1.AutomaticDelay = 1000
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.BackColor = System.Drawing.Color.White
        Me.ToolTip1.ForeColor = System.Drawing.Color.DarkBlue
        Me.ToolTip1.InitialDelay = 100
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.StripAmpersands = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Info guide"
        Me.ToolTip1.UseAnimation = False
        Me.ToolTip1.UseFading = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.ToolStrip1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 694)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1060, 28)
        Me.Panel1.TabIndex = 12
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator7, Me.tstxtTotalPPL, Me.ToolStripLabel5, Me.ToolStripSeparator4, Me.tstxtTotalPL, Me.ToolStripLabel4, Me.ToolStripSeparator3, Me.tstxtTotalCost, Me.ToolStripLabel3, Me.ToolStripSeparator2, Me.ToolStripSeparator5, Me.ToolStripLabel1, Me.VatToolStripTextBox, Me.ToolStripLabel6, Me.ToolStripSeparator6, Me.ToolStripLabel2, Me.CostMarginToolStripTextBox, Me.ToolStripLabel7, Me.tsbtnDetailsCM, Me.ToolStripSeparator1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(1058, 25)
        Me.ToolStrip1.TabIndex = 12
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'tstxtTotalPPL
        '
        Me.tstxtTotalPPL.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tstxtTotalPPL.BackColor = System.Drawing.SystemColors.Window
        Me.tstxtTotalPPL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tstxtTotalPPL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tstxtTotalPPL.Name = "tstxtTotalPPL"
        Me.tstxtTotalPPL.ReadOnly = True
        Me.tstxtTotalPPL.Size = New System.Drawing.Size(75, 25)
        Me.tstxtTotalPPL.Text = "0.00"
        Me.tstxtTotalPPL.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tstxtTotalPPL.ToolTipText = "Total Percent Profit & Lost (%PL)"
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripLabel5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ToolStripLabel5.Size = New System.Drawing.Size(78, 22)
        Me.ToolStripLabel5.Text = "TOTAL %PL :"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tstxtTotalPL
        '
        Me.tstxtTotalPL.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tstxtTotalPL.BackColor = System.Drawing.SystemColors.Window
        Me.tstxtTotalPL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tstxtTotalPL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tstxtTotalPL.Name = "tstxtTotalPL"
        Me.tstxtTotalPL.ReadOnly = True
        Me.tstxtTotalPL.Size = New System.Drawing.Size(105, 25)
        Me.tstxtTotalPL.Text = "0.00"
        Me.tstxtTotalPL.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tstxtTotalPL.ToolTipText = "Total Profit & Lost (PL)"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripLabel4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(65, 22)
        Me.ToolStripLabel4.Text = "TOTAL PL :"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tstxtTotalCost
        '
        Me.tstxtTotalCost.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tstxtTotalCost.BackColor = System.Drawing.SystemColors.Window
        Me.tstxtTotalCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tstxtTotalCost.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tstxtTotalCost.Name = "tstxtTotalCost"
        Me.tstxtTotalCost.ReadOnly = True
        Me.tstxtTotalCost.Size = New System.Drawing.Size(120, 25)
        Me.tstxtTotalCost.Text = "0.00"
        Me.tstxtTotalCost.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tstxtTotalCost.ToolTipText = "Total Cost"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripLabel3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(81, 22)
        Me.ToolStripLabel3.Text = "TOTAL COST :"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(38, 22)
        Me.ToolStripLabel1.Text = "VAT : "
        '
        'VatToolStripTextBox
        '
        Me.VatToolStripTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.VatToolStripTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.VatToolStripTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.VatToolStripTextBox.MaxLength = 5
        Me.VatToolStripTextBox.Name = "VatToolStripTextBox"
        Me.VatToolStripTextBox.Size = New System.Drawing.Size(60, 25)
        Me.VatToolStripTextBox.ToolTipText = "Value Added Tax"
        '
        'ToolStripLabel6
        '
        Me.ToolStripLabel6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel6.Name = "ToolStripLabel6"
        Me.ToolStripLabel6.Size = New System.Drawing.Size(30, 22)
        Me.ToolStripLabel6.Text = "(%)"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(30, 22)
        Me.ToolStripLabel2.Text = "CM :"
        '
        'CostMarginToolStripTextBox
        '
        Me.CostMarginToolStripTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.CostMarginToolStripTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CostMarginToolStripTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.CostMarginToolStripTextBox.MaxLength = 8
        Me.CostMarginToolStripTextBox.Name = "CostMarginToolStripTextBox"
        Me.CostMarginToolStripTextBox.Size = New System.Drawing.Size(60, 25)
        Me.CostMarginToolStripTextBox.ToolTipText = "Commission"
        '
        'ToolStripLabel7
        '
        Me.ToolStripLabel7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel7.Name = "ToolStripLabel7"
        Me.ToolStripLabel7.Size = New System.Drawing.Size(30, 22)
        Me.ToolStripLabel7.Text = "(%)"
        '
        'tsbtnDetailsCM
        '
        Me.tsbtnDetailsCM.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnDetailsCM.Image = CType(resources.GetObject("tsbtnDetailsCM.Image"), System.Drawing.Image)
        Me.tsbtnDetailsCM.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnDetailsCM.Name = "tsbtnDetailsCM"
        Me.tsbtnDetailsCM.Size = New System.Drawing.Size(23, 22)
        Me.tsbtnDetailsCM.Text = "Click for view details of the Commissions and VAT. "
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'wcPortfolioSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PerProfitLossTextBox)
        Me.Controls.Add(Me.tbSellQty)
        Me.Controls.Add(Me.tbSellPrice)
        Me.Controls.Add(Me.tbUpper)
        Me.Controls.Add(Me.tbLower)
        Me.Controls.Add(Me.tbQty)
        Me.Controls.Add(Me.tbPrice)
        Me.Controls.Add(Me.ComboBox_AutoComplete)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "wcPortfolioSet"
        Me.Size = New System.Drawing.Size(1060, 722)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private strDragSymbol As String 'temporary symbol to load on drag-drop


    Public bLoaded As Boolean

    Dim gDC As System.Drawing.Graphics

    Private intCurRow As Integer
    Dim FlagKeyDown As Boolean
    Dim FlagMouseWheel As Boolean

    Private strSymbol As String
    Private oListOfSymbols As clsListOfSymbols

    Private strUrl As String

    Private bAutoComplete As Boolean

    Private oBgColor As Color
    Private oGridColor As Color

    Private intFontSize As Integer
    Private strFontName As String
    Private oUpColor As Color
    Private oNormalColor As Color
    Private oNoChgColor As Color
    Private oDownColor As Color
    Private oFloorColor As Color
    Private oCeilingColor As Color

    ''' <summary>
    ''' As a Byte this holds 0 to 255; assigning a larger Integer raises an OverflowException
    ''' under default overflow checking.
    ''' </summary>
    Private m_Rows As Byte
    Private strSymbolList As String
    Private eColumnType As ColType
    Private bFlash As Boolean

    Private oFlashColor As System.Drawing.Color
    Private oValueColor As System.Drawing.Color

    Private oHeaderBgColor As Color
    Private oFontHeaderColor As Color

    Private oBgLinkColor As Color

    Private bToolTip As Boolean

    Private oSubHeaderBgColor As Color
    Private oSortHeaderBgColor As Color

    Private oVolumeColor As Color


    'For handle text-change event on cell
    Dim oTextBoxes As List(Of TextBox)
    Dim oToolStripTextBoxes As List(Of ToolStripTextBox)

    Private strHtmlBody As String
    Private strPath As String


    Private frmDescription As frmDescription

End Class
