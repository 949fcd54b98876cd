Namespace Global.JALDETO.GUI.Controls

    ''' <summary>
    ''' Shows Value as a bar between ScaleMin and ScaleMax, the two limits written below it. Unless
    ''' ScaleFixed, the scale widens to take in a value outside it; a fixed scale cuts the bar off
    ''' at its ends.
    ''' </summary>
    Public Class CJaldetoValueBar
        Inherits System.Windows.Forms.Control

        Private m_ScaleMin As Double = 0
        Private m_ScaleMax As Double = 100
        Private m_ScaleFixed As Boolean = False
        Private m_Value As Double = 0
        Private m_BarColor As Color = Color.Blue

        Public Sub New()
            ' Double buffering with all painting in WM_PAINT keeps the bar from flickering.
            ' ResizeRedraw repaints on every size change, because the bar's width scales with the
            ' control.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property ScaleMin() As Double
            Get
                Return m_ScaleMin
            End Get
            Set(ByVal value As Double)
                m_ScaleMin = value
                ' Each setter only stores its value and invalidates, and no setter checks ScaleMin
                ' against ScaleMax. OnPaint alone works out the limits that are drawn.
                Invalidate()
            End Set
        End Property

        Public Property ScaleMax() As Double
            Get
                Return m_ScaleMax
            End Get
            Set(ByVal value As Double)
                m_ScaleMax = value
                Invalidate()
            End Set
        End Property

        Public Property ScaleFixed() As Boolean
            Get
                Return m_ScaleFixed
            End Get
            Set(ByVal value As Boolean)
                m_ScaleFixed = value
                Invalidate()
            End Set
        End Property

        Public Property Value() As Double
            Get
                Return m_Value
            End Get
            Set(ByVal value As Double)
                m_Value = value
                Invalidate()
            End Set
        End Property

        Public Property BarColor() As Color
            Get
                Return m_BarColor
            End Get
            Set(ByVal value As Color)
                m_BarColor = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' The widened limits are local to this paint; ScaleMin and ScaleMax keep their set
            ' values. The labels show the widened limits, e.g. scale 0..100 with Value 150 labels
            ' 0 and 150 and fills the whole bar.
            Dim l_Min As Double = m_ScaleMin
            Dim l_Max As Double = m_ScaleMax
            If Not m_ScaleFixed Then
                l_Min = Math.Min(l_Min, m_Value)
                l_Max = Math.Max(l_Max, m_Value)
            End If
            Dim l_Part As Double = 0
            ' The filled fraction of the width, clamped to 0..1: with 0..100 fixed, Value 25 fills
            ' a quarter and Value -10 fills nothing. A zero or reversed span leaves it 0 instead
            ' of dividing by it.
            If l_Max > l_Min Then l_Part = Math.Min(1, Math.Max(0, (m_Value - l_Min) / (l_Max - l_Min)))
            ' The upper half holds the bar and the lower half the two limit labels. Integer
            ' division gives an odd pixel to the text area.
            Dim l_BarHeight As Integer = ClientSize.Height \ 2
            Using l_Brush As New SolidBrush(m_BarColor)
                e.Graphics.FillRectangle(l_Brush, 0, 0, CInt(ClientSize.Width * l_Part), l_BarHeight)
            End Using
            ' Drawn after the fill so the outline stays visible on top of it. Width minus one
            ' keeps the right edge inside the client area.
            e.Graphics.DrawRectangle(Pens.Gray, 0, 0, ClientSize.Width - 1, l_BarHeight)
            Dim l_TextArea As New Rectangle(0, l_BarHeight, ClientSize.Width, ClientSize.Height - l_BarHeight)
            ' Both labels share one rectangle, aligned to opposite sides, and use the default
            ' Double format of the current culture.
            TextRenderer.DrawText(e.Graphics, l_Min.ToString, Font, l_TextArea, ForeColor, TextFormatFlags.Left)
            TextRenderer.DrawText(e.Graphics, l_Max.ToString, Font, l_TextArea, ForeColor, TextFormatFlags.Right)
        End Sub

    End Class

End Namespace
