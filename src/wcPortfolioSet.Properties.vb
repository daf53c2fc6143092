Partial Class wcPortfolioSet
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ComboBox_AutoComplete As System.Windows.Forms.ComboBox
    Friend WithEvents tbPrice As System.Windows.Forms.TextBox
    Friend WithEvents tbQty As System.Windows.Forms.TextBox
    Friend WithEvents tbLower As System.Windows.Forms.TextBox
    Friend WithEvents tbUpper As System.Windows.Forms.TextBox
    Friend WithEvents tbSellPrice As System.Windows.Forms.TextBox
    Friend WithEvents tbSellQty As System.Windows.Forms.TextBox
    Friend WithEvents PerProfitLossTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents VatToolStripTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel6 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents CostMarginToolStripTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel7 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tstxtTotalCost As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tstxtTotalPL As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tstxtTotalPPL As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbtnDetailsCM As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' The grid is public, but the setters in this class touch it only after bLoaded is True
    ''' (FlashColor checks for Nothing instead), so setting properties before the control loads only
    ''' stores values.
    ''' </summary>
    Public WithEvents oGridlist As TorneRel.Libraries.StockGridView.StockGridList
    ''' <summary>
    ''' WebService and load_ws are two separate clients of the same service type, created with the
    ''' control; the connection setters always give both the same settings.
    ''' </summary>
    Private WithEvents WebService As New TorneRel.Libraries.WebService.wsRef.Service
    Private WithEvents load_ws As New TorneRel.Libraries.WebService.wsRef.Service

    Public Event Drag As DragEventHandler
    Public Event Activated As ActivatedEventHandler
    Public Event AlertSetting As AlertSettingEventHandler
    Public Event RemoveAlert As RemoveAlertEventHandler
    ''' <summary>
    ''' The CostMargin and Vat setters raise ItemChange with index 0 and empty strings for every
    ''' symbol field, carrying only the VAT and cost margin as text, so handlers must accept such
    ''' rows.
    ''' </summary>
    Public Event ItemChange As ItemChangeEventHandler
    Public Event DoubleClickColumn As DoubleClickColumnEventHandler
    Public Event SendErrorMsg As SendErrorMsgEventHandler
    Public Event StartGetWs As StartGetWsEventHandler
    Public Event LoadComplete As LoadCompleteEventHandler
    Public Event OpenWith As OpenWithEventHandler
    Public Event MouseOverColumn As MouseOverColumnEventHandler
    Public Event MouseLeaveColumn As MouseLeaveColumnEventHandler

    ''' <summary>
    ''' Path and HtmlBody only store and return their strings, with no redraw or other side effect.
    ''' </summary>
    Public Property Path As String
        Get
            Return strPath
        End Get
        Set(value As String)
            strPath = value
        End Set
    End Property

    Public Property HtmlBody As String
        Get
            Return strHtmlBody
        End Get
        Set(value As String)
            strHtmlBody = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike most colour setters there is no equality check here, so assigning the same colour
    ''' after load still pushes it to the grid and refreshes the picture box.
    ''' </summary>
    Public Property SortHeaderBgColor As System.Drawing.Color
        Get
            Return oSortHeaderBgColor
        End Get
        Set(value As System.Drawing.Color)
            oSortHeaderBgColor = value
            If bLoaded Then
                oGridlist.SortColor = oSortHeaderBgColor
                PictureBox1.Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps the field that backs ToolStrip1; because it is declared WithEvents, its
    ''' handlers move to the new strip and leave the old one.
    ''' </summary>
    Public Property ToolStripButtom As System.Windows.Forms.ToolStrip
        Get
            Return ToolStrip1
        End Get
        Set(value As System.Windows.Forms.ToolStrip)
            ToolStrip1 = value
        End Set
    End Property

    Public Property ToolStripTextBoxes As List(Of System.Windows.Forms.ToolStripTextBox)
        Get
            Return oToolStripTextBoxes
        End Get
        Set(value As List(Of System.Windows.Forms.ToolStripTextBox))
            oToolStripTextBoxes = value
        End Set
    End Property

    Public Property TextBoxes As List(Of System.Windows.Forms.TextBox)
        Get
            Return oTextBoxes
        End Get
        Set(value As List(Of System.Windows.Forms.TextBox))
            oTextBoxes = value
        End Set
    End Property

    Public ReadOnly Property PictureBox As System.Windows.Forms.PictureBox
        Get
            Return PictureBox1
        End Get
    End Property

    ''' <summary>
    ''' Ceiling and floor colours are used only by SetFontColor in Last mode, where a last price
    ''' equal to Ceiling or Floor overrides the up and down colours.
    ''' </summary>
    Public Property CeilingColor As System.Drawing.Color
        Get
            Return oCeilingColor
        End Get
        Set(value As System.Drawing.Color)
            If oCeilingColor <> value Then
                oCeilingColor = value
                If bLoaded Then
                    SetFontColor()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Replacing the combo box rebinds its WithEvents handlers to the new instance, and the new box
    ''' keeps none of the old one's settings.
    ''' </summary>
    Public Property ComBoBox As System.Windows.Forms.ComboBox
        Get
            Return ComboBox_AutoComplete
        End Get
        Set(value As System.Windows.Forms.ComboBox)
            ComboBox_AutoComplete = value
        End Set
    End Property

    Public Property FloorColor As System.Drawing.Color
        Get
            Return oFloorColor
        End Get
        Set(value As System.Drawing.Color)
            If oFloorColor <> value Then
                oFloorColor = value
                If bLoaded Then
                    SetFontColor()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' ToolTip and BgLinkColor are only stored, and nothing in these setters redraws anything.
    ''' </summary>
    Public Property ToolTip As Boolean
        Get
            Return bToolTip
        End Get
        Set(value As Boolean)
            bToolTip = value
        End Set
    End Property

    Public Property BgLinkColor As System.Drawing.Color
        Get
            Return oBgLinkColor
        End Get
        Set(value As System.Drawing.Color)
            oBgLinkColor = value
        End Set
    End Property

    Public Property HeaderBgColor As System.Drawing.Color
        Get
            Return oHeaderBgColor
        End Get
        Set(value As System.Drawing.Color)
            If oHeaderBgColor <> value Then
                oHeaderBgColor = value
                If bLoaded Then
                    SetHeaderBgColor()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' After load the header font colour is also given to the grid's PolygonColor before the header
    ''' cells are recoloured, so both always match.
    ''' </summary>
    Public Property FontHeaderColor As System.Drawing.Color
        Get
            Return oFontHeaderColor
        End Get
        Set(value As System.Drawing.Color)
            If oFontHeaderColor <> value Then
                oFontHeaderColor = value
                If bLoaded Then
                    oGridlist.PolygonColor = oFontHeaderColor
                    SetFontHeaderColor()
                End If
            End If
        End Set
    End Property

    Public Property SubHeaderBgColor As System.Drawing.Color
        Get
            Return oSubHeaderBgColor
        End Get
        Set(value As System.Drawing.Color)
            If oSubHeaderBgColor <> value Then
                oSubHeaderBgColor = value
                If bLoaded Then
                    SetSubHeaderBgColor()
                End If
            End If
        End Set
    End Property

    Public Property ValueColor As System.Drawing.Color
        Get
            Return oValueColor
        End Get
        Set(value As System.Drawing.Color)
            If oValueColor <> value Then
                oValueColor = value
                If bLoaded Then
                    SetValueColor()
                End If
            End If
        End Set
    End Property

    Public Property VolumeColor As System.Drawing.Color
        Get
            Return oVolumeColor
        End Get
        Set(value As System.Drawing.Color)
            If oVolumeColor <> value Then
                oVolumeColor = value
                If bLoaded Then
                    SetVolumeColor()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Once loaded, the getter pushes the current VAT and cost margin into the symbol list before
    ''' building the string, so the saved list always reflects the latest values; before load it
    ''' returns whatever was last assigned.
    ''' </summary>
    Public Property SymbolList As String
        Get
            If bLoaded Then
                oListOfSymbols.VatRate = dblVat
                oListOfSymbols.CostMargin = dblCM
                strSymbolList = oListOfSymbols.GetSymbolList()
            End If
            Return strSymbolList
        End Get
        Set(value As String)
            ' The value is stored first, so a SymbolList assigned before load is kept in
            ' strSymbolList.
            strSymbolList = value
            If bLoaded Then
                VisibleControl()
                ' While a drag is in progress the new list is not run; it is only kept in
                ' strDragSymbol. Otherwise the grid is reformatted before RunSymbolList fills it.
                If Not IsDragSymbol() Then
                    SetNewFormat()
                    RunSymbolList(strSymbolList)
                Else
                    strDragSymbol = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Flash only stores the flag, and the setter redraws nothing.
    ''' </summary>
    Public Property Flash As Boolean
        Get
            Return bFlash
        End Get
        Set(value As Boolean)
            If bFlash <> value Then
                bFlash = value
            End If
        End Set
    End Property

    Public Property FlashColor As System.Drawing.Color
        Get
            Return oFlashColor
        End Get
        Set(value As System.Drawing.Color)
            If oFlashColor <> value Then
                oFlashColor = value
                ' Here the check is for a grid that exists rather than for bLoaded, so the colour
                ' reaches the grid as soon as oGridlist is assigned, even before load completes.
                If oGridlist IsNot Nothing Then
                    oGridlist.FlashColor = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting the same cost margin again does nothing, so no event is raised and nothing is
    ''' recalculated.
    ''' </summary>
    Public Property CostMargin As Double
        Get
            Return dblCM
        End Get
        Set(value As Double)
            If dblCM <> value Then
                dblCM = value
                If bLoaded Then
                    ' The event is raised before ChangedCM recalculates the rows, and it carries
                    ' both the VAT and the new cost margin; for example, setting 0.15 sends
                    ' CStr(0.15) as the last argument.
                    RaiseEvent ItemChange(0, "", "", "", "", "", "", "", "", CStr(dblVat), CStr(dblCM))
                    ' ChangedCM exits at once until FlagGetWs is set, so before the first service
                    ' load only the stored margin and this event change.
                    ChangedCM()
                End If
            End If
        End Set
    End Property

    Public Property NormalColor As System.Drawing.Color
        Get
            Return oNormalColor
        End Get
        Set(value As System.Drawing.Color)
            If oNormalColor <> value Then
                oNormalColor = value
                If bLoaded Then
                    SetNormalColor()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Vat follows the same rules as CostMargin: an unchanged value is ignored, and a change before
    ''' load is only stored.
    ''' </summary>
    Public Property Vat As Double
        Get
            Return dblVat
        End Get
        Set(value As Double)
            If dblVat <> value Then
                dblVat = value
                If bLoaded Then
                    ' The same ItemChange with index 0 goes out for a VAT change, carrying the new
                    ' VAT together with the current cost margin.
                    RaiseEvent ItemChange(0, "", "", "", "", "", "", "", "", CStr(dblVat), CStr(dblCM))
                    ' ChangedVat recalculates the Last and Sell figures of every symbol row and
                    ' then the totals, though only the active column type's values are redrawn.
                    ChangedVat()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' ColumnType switches the grid between the Last and Sell views, which decides which P/L
    ''' columns and totals are drawn.
    ''' </summary>
    Public Property ColumnType As ColType
        Get
            Return eColumnType
        End Get
        Set(value As ColType)
            If eColumnType <> value Then
                eColumnType = value
                If bLoaded Then
                    ' VisibleControl runs before SetColumnType, following the order the colour and
                    ' font setters use before they redraw.
                    VisibleControl()
                    SetColumnType()
                End If
            End If
        End Set
    End Property
End Class
