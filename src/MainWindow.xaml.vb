Public Class MainWindow
    Private Sub Browse_Click(sender As Object, e As RoutedEventArgs) Handles Browse.Click
        Dim Dialog As New Microsoft.Win32.OpenFileDialog
        Dialog.Filter = "Wavefront OBJ (*.obj)|*.obj|All files (*.*)|*.*"
        If Dialog.ShowDialog() = True Then
            FilePathBox.Text = Dialog.FileName
        End If
    End Sub

    ''' <summary>
    ''' Queues the chosen file; each item starts its own thread, so items run side by side.
    ''' </summary>
    Private Sub Process_Click(sender As Object, e As RoutedEventArgs) Handles Process.Click
        Dim Coefficient As Double
        Dim Iteration As Integer
        Dim Gamma As Double
        If FilePathBox.Text = "" Then
            MessageBox.Show("Choose a file first.", "Wrong Input Manner", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        ElseIf Not (Double.TryParse(CoefficientBox.Text, Coefficient) AndAlso Integer.TryParse(IterationBox.Text, Iteration) AndAlso Double.TryParse(GammaBox.Text, Gamma)) Then
            MessageBox.Show("The coefficient, the number of iterations and gamma must be numbers.", "Wrong Input Manner", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Else
            ' AxisNumber 0, 1, 2 is X, Y, Z; Algorithm 1 is the shortest path, 2 the shortest cycle.
            QueueSpace.Children.Add(New ProcessingItem(FilePathBox.Text, AxisBox.SelectedIndex, Coefficient, Iteration, Gamma, AlgorithmBox.SelectedIndex + 1, Me))
        End If
    End Sub

    ''' <summary>
    ''' Scales every card's bar against the slowest card, whose bar fills its bar space.
    ''' </summary>
    Public Sub AdjustInfographics()
        ' A card that was just added has no height until it is laid out.
        UpdateLayout()
        Dim MaxTime As Double = 0
        For Each Card As Infographic In InfoSpace.Children
            MaxTime = Math.Max(MaxTime, Double.Parse(Card.ElapseTime.Text.Substring(0, Card.ElapseTime.Text.IndexOf(" "))))
        Next
        For Each Card As Infographic In InfoSpace.Children
            Card.AdjustBar(MaxTime, Card.BarSpace.ActualHeight)
        Next
    End Sub
End Class
