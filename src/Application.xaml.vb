''' <summary>
''' Interaction logic for Application.xaml
''' </summary>
Partial Public Class Application
End Class
