''' <summary>
''' Combines with the class generated from the XAML, which holds only an empty Grid.
''' </summary>
Public Class ProxyConfigurationDialog
End Class
