' Shows one run's time, Steiner point count, distance and gamma as rounded text; AdjustBar sizes
' the bar by time against a maximum, and clicking Close removes the control from its StackPanel
' parent.
Imports System.Windows.Controls

Public Class Infographic
    Public Sub New(ByVal ElapseTime As Double, ByVal SteinerPointCount As Integer, ByVal Distance As Double, ByVal Gamma As Double)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ElapseTime.Text = Math.Round(ElapseTime, 2) & " ms"
        Me.SteinerPointCount.Text = SteinerPointCount & " SP"
        Me.Distance.Text = CStr(Math.Round(Distance, 2))
        Me.Gamma.Text = Gamma & " γ"
    End Sub
    Public Sub AdjustBar(ByVal MaxTime As Double, ByVal MaxSpace As Double)
        ' Reparses the rounded time text, so "12.34 ms" with MaxTime 50 and MaxSpace 200 gives
        ' height 49.36.
        Me.Bar.Height = MaxSpace * Double.Parse(Me.ElapseTime.Text.Substring(0, Me.ElapseTime.Text.IndexOf(" "))) / MaxTime
    End Sub
    Private Sub Close_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Close.MouseUp
        CType(Me.Parent, StackPanel).Children.Remove(Me)
        Me.Finalize()
    End Sub
End Class
