' Stands in for Infragistics.Win.UltraWinToolTip (UltraToolTipManager, UltraToolTipInfo): the tip
' text given for a control is shown through a WinForms ToolTip.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinToolTip

    Public Class UltraToolTipManager
        Inherits Component

        Private ReadOnly mTip As New System.Windows.Forms.ToolTip()

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>The form whose controls get tips (kept for the designer).</summary>
        Public Property ContainingControl As Control

        Public Sub SetUltraToolTip(ByVal control As Control, ByVal info As UltraToolTipInfo)
            mTip.SetToolTip(control, If(info Is Nothing, Nothing, info.ToolTipText))
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then mTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class UltraToolTipInfo
        Public Property ToolTipText As String = ""
    End Class

End Namespace
