' Stands in for Infragistics.Win.Misc (UltraButton, UltraLabel, UltraPanel), built on the WinForms
' Button, Label and Panel; looks are shown as far as plain WinForms allows.
Imports System.ComponentModel

Namespace Infragistics.Win.Misc

    Public Class UltraButton
        Inherits Button

        Private mStyle As UIElementButtonStyle
        ''' <summary>
        ''' Only Flat, FlatBorderless, Borderless and PopUp get a look of their own here. Every
        ''' other style, Button3D and the Office and Vista ones included, falls back to the plain
        ''' WinForms button, or to the flat one when UseFlatMode is True. Infragistics draws each of
        ''' these styles in its own way.
        ''' </summary>
        Private mFlat As DefaultableBoolean

        Public Property ButtonStyle As UIElementButtonStyle
            Get
                Return mStyle
            End Get
            Set(value As UIElementButtonStyle)
                mStyle = value : ShowStyle()
            End Set
        End Property

        Public Property UseFlatMode As DefaultableBoolean
            Get
                Return mFlat
            End Get
            Set(value As DefaultableBoolean)
                mFlat = value : ShowStyle()
            End Set
        End Property

        Private Sub ShowStyle()
            FlatAppearance.BorderSize = 1
            Select Case mStyle
                Case UIElementButtonStyle.FlatBorderless, UIElementButtonStyle.Borderless
                    FlatStyle = FlatStyle.Flat
                    FlatAppearance.BorderSize = 0
                Case UIElementButtonStyle.Flat
                    FlatStyle = FlatStyle.Flat
                Case UIElementButtonStyle.PopUp
                    FlatStyle = FlatStyle.Popup
                Case Else
                    FlatStyle = If(mFlat = DefaultableBoolean.True, FlatStyle.Flat, FlatStyle.Standard)
            End Select
        End Sub
    End Class

    Public Class UltraLabel
        Inherits Label

        Private WithEvents mAppearance As New Appearance()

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
            If mAppearance.TextHAlign <> HAlign.Default OrElse mAppearance.TextVAlign <> VAlign.Default Then
                TextAlign = Global.Infragistics.Win.Appearance.ToContentAlignment(mAppearance.TextHAlign, mAppearance.TextVAlign)
            End If
        End Sub

        ' Mono's Label leaves out a line taller than the label; the text is drawn clipped instead.
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If AutoSize Then
                MyBase.OnPaint(e)
                Return
            End If
            Dim a As Integer = CInt(TextAlign)
            Dim flags As TextFormatFlags = TextFormatFlags.WordBreak
            If (a And &H70) <> 0 Then flags = flags Or TextFormatFlags.VerticalCenter
            If (a And &H700) <> 0 Then flags = flags Or TextFormatFlags.Bottom
            If (a And &H222) <> 0 Then flags = flags Or TextFormatFlags.HorizontalCenter
            If (a And &H444) <> 0 Then flags = flags Or TextFormatFlags.Right
            If Not UseMnemonic Then flags = flags Or TextFormatFlags.NoPrefix
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, If(Enabled, ForeColor, SystemColors.GrayText), flags)
        End Sub
    End Class

    ''' <summary>A panel whose child controls go into ClientArea.</summary>
    Public Class UltraPanel
        Inherits Panel

        Private WithEvents mAppearance As New Appearance()
        Private mBorder As UIElementBorderStyle
        Private ReadOnly mClient As New Panel()

        Public Sub New()
            mClient.Dock = DockStyle.Fill
            mClient.Name = "ClientArea"
            Controls.Add(mClient)
        End Sub

        Public ReadOnly Property ClientArea As Panel
            Get
                Return mClient
            End Get
        End Property

        ' The client area follows the size at once, also while layout is suspended, so controls
        ' anchored in it measure their distances against the panel's real size.
        Protected Overrides Sub OnClientSizeChanged(e As EventArgs)
            MyBase.OnClientSizeChanged(e)
            mClient.Bounds = DisplayRectangle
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
        End Sub

        Public Shadows Property BorderStyle As UIElementBorderStyle
            Get
                Return mBorder
            End Get
            Set(value As UIElementBorderStyle)
                mBorder = value
                MyBase.BorderStyle = ToWinBorder(value)
            End Set
        End Property

        ''' <summary>
        ''' The many Infragistics border styles collapse into three WinForms ones here, so Dotted,
        ''' Dashed, Rounded and TwoColor borders all show as one plain line. The Infragistics panel
        ''' draws each of these differently.
        ''' </summary>
        Friend Shared Function ToWinBorder(value As UIElementBorderStyle) As System.Windows.Forms.BorderStyle
            Select Case value
                Case UIElementBorderStyle.Default, UIElementBorderStyle.None
                    Return System.Windows.Forms.BorderStyle.None
                Case UIElementBorderStyle.Inset, UIElementBorderStyle.InsetSoft, UIElementBorderStyle.Raised,
                     UIElementBorderStyle.RaisedSoft, UIElementBorderStyle.Etched
                    Return System.Windows.Forms.BorderStyle.Fixed3D
                Case Else
                    Return System.Windows.Forms.BorderStyle.FixedSingle
            End Select
        End Function
    End Class

End Namespace
