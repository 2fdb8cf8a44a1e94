' Stands in for Infragistics.Win.UltraWinProgressBar.UltraProgressBar: a WinForms ProgressBar that
' paints its own bar on the appearance's back colour, with Text shown over it ("[Formatted]" is the
' percentage done).

Namespace Infragistics.Win.UltraWinProgressBar

    Public Class UltraProgressBar
        Inherits ProgressBar

        Private WithEvents mAppearance As New Appearance()

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            MyBase.Text = "[Formatted]"
        End Sub

        Public Property Appearance As Appearance
            Get
                Return mAppearance
            End Get
            Set(value As Appearance)
                mAppearance = If(value, New Appearance())
                ShowAppearance()
            End Set
        End Property

        Private Sub ShowAppearance() Handles mAppearance.PropertyChanged
            mAppearance.ApplyTo(Me)
            Invalidate()
        End Sub

        ''' <summary>
        ''' This value is only stored: the bar is painted the same way whatever it holds.
        ''' </summary>
        Public Property UseFlatMode As DefaultableBoolean

        Public Shadows Property Value As Integer
            Get
                Return MyBase.Value
            End Get
            Set(value As Integer)
                MyBase.Value = value
                Invalidate()
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim r As Rectangle = ClientRectangle
            e.Graphics.Clear(BackColor)
            Dim span As Integer = Maximum - Minimum
            Dim done As Double = If(span > 0, (MyBase.Value - Minimum) / span, 0)
            Dim barW As Integer = CInt((r.Width - 2) * done)
            ' The filled part always uses the system highlight colour, and the appearance sets
            ' only the background and text colour; the Infragistics control takes the fill colour
            ' from its fill appearance.
            If barW > 0 Then e.Graphics.FillRectangle(SystemBrushes.Highlight, 1, 1, barW, r.Height - 2)
            ControlPaint.DrawBorder(e.Graphics, r, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            Dim s As String = MyBase.Text.Replace("[Formatted]", CInt(done * 100) & "%")
            TextRenderer.DrawText(e.Graphics, s, Font, r, If(mAppearance.ForeColor.IsEmpty, SystemColors.ControlText, mAppearance.ForeColor), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

End Namespace
