' Stand-in for the Office-style WinForms ribbon control: a tab strip whose tabs hold titled panels
' of large image buttons. Built from plain WinForms controls; later changes of Text, Image, Enabled
' and Checked show at once.
Namespace System.Windows.Forms

    Public Enum RibbonOrbStyle
        Office_2010
        Office_2013
    End Enum

    Public Enum RibbonTheme
        Blue
    End Enum

    Public Enum RibbonButtonStyle
        Normal
        DropDown
    End Enum

    ''' <summary>
    ''' A collection that hands each added item to its owner.
    ''' </summary>
    Public Class RibbonCollection(Of T)
        Inherits Collection(Of T)
        Private ReadOnly added As Action(Of T)

        Friend Sub New(added As Action(Of T))
            Me.added = added
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            added?.Invoke(item)
        End Sub
    End Class

    ''' <summary>
    ''' The orb's drop-down: its settings are kept, the orb is not shown.
    ''' </summary>
    Public Class RibbonOrbDropDown
        Public Property BorderRoundness As Integer
        Public Property Location As Point
        Public Property Name As String
        Public Property Size As Size
        Public Property TabIndex As Integer
    End Class

    Public Class Ribbon
        Inherits TabControl
        Public ReadOnly Property Tabs As RibbonCollection(Of RibbonTab)
        Public ReadOnly Property OrbDropDown As New RibbonOrbDropDown
        Public Property CaptionBarVisible As Boolean
        ''' <summary>
        ''' Minimized is only stored and the tabs never collapse in this stub, unlike the ribbon
        ''' control, which hides its panels while minimized.
        ''' </summary>
        Public Property Minimized As Boolean
        Public Property OrbImage As Image
        Public Property OrbStyle As RibbonOrbStyle
        Public Property OrbVisible As Boolean
        Public Property RibbonTabFont As Font
        Public Property TabsMargin As Padding
        Public Property ThemeColor As RibbonTheme

        Public Sub New()
            Tabs = New RibbonCollection(Of RibbonTab)(Sub(t) TabPages.Add(t.Page))
            Dock = DockStyle.Top
        End Sub
    End Class

    Public Class RibbonTab
        Friend ReadOnly Page As New TabPage With {.BackColor = Color.AliceBlue}
        Private ReadOnly flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False}
        Public ReadOnly Property Panels As RibbonCollection(Of RibbonPanel)

        Public Sub New()
            Page.Controls.Add(flow)
            Panels = New RibbonCollection(Of RibbonPanel)(Sub(p) flow.Controls.Add(p.Box))
        End Sub

        Public Property Text As String
            Get
                Return Page.Text
            End Get
            Set(value As String)
                Page.Text = value
            End Set
        End Property
    End Class

    Public Class RibbonPanel
        Friend ReadOnly Box As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False,
            .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .BorderStyle = BorderStyle.FixedSingle}
        Private ReadOnly row As New FlowLayoutPanel With {.WrapContents = False, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Private ReadOnly title As New Label With {.AutoSize = True, .ForeColor = Color.DimGray}
        Public ReadOnly Property Items As RibbonCollection(Of RibbonItem)
        ''' <summary>
        ''' ButtonMoreVisible is only stored and no corner button is drawn in this stub, unlike the
        ''' ribbon control, which shows one on the panel when it is true.
        ''' </summary>
        Public Property ButtonMoreVisible As Boolean

        Public Sub New()
            Box.Controls.Add(row)
            Box.Controls.Add(title)
            Items = New RibbonCollection(Of RibbonItem)(Sub(i) row.Controls.Add(i.Control))
        End Sub

        Public Property Text As String
            Get
                Return title.Text
            End Get
            Set(value As String)
                title.Text = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return Box.Enabled
            End Get
            Set(value As Boolean)
                Box.Enabled = value
            End Set
        End Property
    End Class

    Public MustInherit Class RibbonItem
        Friend MustOverride ReadOnly Property Control As Control
        Public Event Click As EventHandler

        Public Overridable Property Text As String
            Get
                Return Control.Text
            End Get
            Set(value As String)
                Control.Text = value
            End Set
        End Property

        ''' <summary>
        ''' False when the item or the panel holding it is disabled.
        ''' </summary>
        Public Property Enabled As Boolean
            Get
                Return Control.Enabled
            End Get
            Set(value As Boolean)
                Control.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Clicks the item as a user does: a disabled item raises nothing.
        ''' </summary>
        Public Overridable Sub PerformClick()
            If Enabled Then RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItem
        Private ReadOnly gap As New Panel With {.Width = 6, .Height = 60}

        Friend Overrides ReadOnly Property Control As Control
            Get
                Return gap
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A large button: its Image above its Text. CheckOnClick makes it a toggle that shows pressed
    ''' while Checked; the DropDown style lists DropDownItems in a menu when clicked.
    ''' </summary>
    Public Class RibbonButton
        Inherits RibbonItem
        Private ReadOnly box As New CheckBox With {.Appearance = Appearance.Button, .AutoCheck = False,
            .TextImageRelation = TextImageRelation.ImageAboveText, .TextAlign = ContentAlignment.BottomCenter,
            .ImageAlign = ContentAlignment.TopCenter, .Size = New Size(48, 62), .Margin = New Padding(1), .FlatStyle = FlatStyle.Flat}
        Public ReadOnly Property DropDownItems As New RibbonCollection(Of RibbonItem)(Nothing)
        Public Property CheckOnClick As Boolean
        Public Property SmallImage As Image
        Public Property Style As RibbonButtonStyle

        Public Sub New()
            box.FlatAppearance.BorderColor = Color.LightSteelBlue
            AddHandler box.Click, Sub() PerformClick()
        End Sub

        Friend Overrides ReadOnly Property Control As Control
            Get
                Return box
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return box.Text
            End Get
            Set(value As String)
                box.Text = value
                box.Width = Math.Max(48, Math.Min(64, TextRenderer.MeasureText(value, box.Font).Width + 8))
            End Set
        End Property

        Public Property Image As Image
            Get
                Return box.Image
            End Get
            Set(value As Image)
                box.Image = value
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return box.Checked
            End Get
            Set(value As Boolean)
                box.Checked = value
                box.BackColor = If(value, Color.LightSkyBlue, Color.AliceBlue)
            End Set
        End Property

        Public Overrides Sub PerformClick()
            If Not Enabled Then Return
            If CheckOnClick Then Checked = Not Checked
            MyBase.PerformClick()
            ' Without a window handle, as in tests, no menu opens and the items can only be
            ' clicked through DropDownItems, unlike the ribbon control, which drops its list down
            ' on every click.
            If Style = RibbonButtonStyle.DropDown AndAlso box.IsHandleCreated Then
                Dim menu As New ContextMenuStrip
                For Each item In DropDownItems
                    Dim chosen = item
                    menu.Items.Add(item.Text, Nothing, Sub() chosen.PerformClick())
                Next
                menu.Show(box, New Point(0, box.Height))
            End If
        End Sub
    End Class

End Namespace
