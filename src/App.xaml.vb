''' <summary>
''' Interaction logic for App.xaml
''' </summary>
Partial Public Class App
End Class
