Imports System.Text
Imports System.Windows
Public Class TerminalWindow
    Public Sub New(ByRef Console As StringBuilder)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Console.Clear()
        ' Shows the log as it is now; later appends will not appear.
        Me.Console.Text = Console.ToString()
    End Sub

End Class
