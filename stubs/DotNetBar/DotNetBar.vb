' Stand-in for DevComponents DotNetBar's ElementStyle, MetroForm, TextBoxX and CheckBoxX and for the
' Glass.GlassButton control (neither vendor library can be had here). Written from what the iGrid
' add-in uses, and nothing more: no style engine, no themes.
Namespace DevComponents.DotNetBar

    Public Enum eCornerType
        Inherit
        Square
        Rounded
        Diagonal
    End Enum

    Public Enum eStyleBorderType
        None
        Solid
        Dash
        Dot
    End Enum

    Public Enum eDotNetBarStyle
        OfficeXP
        Office2003
        VS2005
        Office2007
        Windows7
        Metro
        StyleManagerControlled
    End Enum

    ''' <summary>
    ''' Colours and borders of an element. The AdvTree draws group rows in the colours and its frame
    ''' from the borders; Class and CornerType are only recorded (corners are square).
    ''' </summary>
    Public Class ElementStyle
        Inherits Component

        Public Property Name As String
        Public Property [Class] As String
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property BackColorGradientAngle As Integer
        Public Property TextColor As Color = Color.Empty
        Public Property CornerType As eCornerType
        Public Property BorderTop As eStyleBorderType
        Public Property BorderBottom As eStyleBorderType
        Public Property BorderLeft As eStyleBorderType
        Public Property BorderRight As eStyleBorderType
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Metro

    ''' <summary>The DotNetBar Metro form: here a plain Form.</summary>
    Public Class MetroForm
        Inherits Form
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Controls

    ''' <summary>
    ''' A TextBox that shows a grey watermark text while it is empty and not focused, can keep its
    ''' own back colour when disabled and can swallow the beep of the Enter key.
    ''' </summary>
    Public Class TextBoxX
        Inherits TextBox

        Private ReadOnly watermark As New Label With {.AutoSize = False, .ForeColor = SystemColors.GrayText, .Cursor = Cursors.IBeam}
        Private enabledBackColor As Color

        Public ReadOnly Property Border As New ElementStyle ' recorded only; the TextBox keeps its border
        Public Property DisabledBackColor As Color = Color.Empty
        Public Property PreventEnterBeep As Boolean

        Public Sub New()
            Controls.Add(watermark)
            AddHandler watermark.Click, Sub() Focus()
            AddHandler TextChanged, AddressOf UpdateWatermark
            AddHandler GotFocus, AddressOf UpdateWatermark
            AddHandler LostFocus, AddressOf UpdateWatermark
            AddHandler SizeChanged, AddressOf UpdateWatermark
            AddHandler FontChanged, AddressOf UpdateWatermark
            AddHandler BackColorChanged, AddressOf UpdateWatermark
            UpdateWatermark()
        End Sub

        Public Property WatermarkText As String
            Get
                Return watermark.Text
            End Get
            Set(value As String)
                watermark.Text = value
                UpdateWatermark()
            End Set
        End Property

        Private Sub UpdateWatermark()
            watermark.Bounds = ClientRectangle
            watermark.Font = Font
            watermark.BackColor = BackColor
            watermark.Visible = TextLength = 0 AndAlso Not Focused AndAlso watermark.Text <> ""
        End Sub

        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            If Not Enabled AndAlso Not DisabledBackColor.IsEmpty Then
                enabledBackColor = BackColor
                BackColor = DisabledBackColor
            ElseIf Enabled AndAlso Not enabledBackColor.IsEmpty Then
                BackColor = enabledBackColor
                enabledBackColor = Color.Empty
            End If
            MyBase.OnEnabledChanged(e)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If PreventEnterBeep AndAlso e.KeyChar = ChrW(13) Then e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub
    End Class

    ''' <summary>A CheckBox with the vendor's style properties, which are recorded only.</summary>
    Public Class CheckBoxX
        Inherits CheckBox

        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property Style As eDotNetBarStyle
    End Class

End Namespace

Namespace Glass

    ''' <summary>
    ''' A Button with a glossy face: BackColor (black unless set) with a sheen on its upper half,
    ''' lighter under the mouse and darker while pressed; the text in ForeColor.
    ''' </summary>
    Public Class GlassButton
        Inherits Button

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            BackColor = Color.Black
            ForeColor = Color.White
            AddHandler MouseEnter, Sub() Invalidate()
            AddHandler MouseLeave, Sub() Invalidate()
            AddHandler MouseDown, Sub() Invalidate()
            AddHandler MouseUp, Sub() Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            Dim r As New Rectangle(0, 0, Width - 1, Height - 1)
            Dim hot = ClientRectangle.Contains(PointToClient(MousePosition))
            Dim face = If(hot AndAlso MouseButtons = MouseButtons.Left, ControlPaint.Dark(BackColor), If(hot, ControlPaint.Light(BackColor), BackColor))
            Using b As New SolidBrush(face)
                g.FillRectangle(b, ClientRectangle)
            End Using
            Dim upper As New Rectangle(0, 0, Width, Math.Max(Height \ 2, 1))
            Using sheen As New LinearGradientBrush(upper, Color.FromArgb(140, Color.White), Color.FromArgb(30, Color.White), 90.0F)
                g.FillRectangle(sheen, upper)
            End Using
            Using p As New Pen(Color.FromArgb(150, Color.White))
                g.DrawRectangle(p, r)
            End Using
            TextRenderer.DrawText(g, Text, Font, r, If(Enabled, ForeColor, SystemColors.GrayText),
                TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
            If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(r, -2, -2))
        End Sub
    End Class

End Namespace
