''' <summary>
''' Combines with the class generated from the XAML, whose controls bind to the
''' ProxyConfigurationViewModel that ShowProxyConfiguration sets as DataContext.
''' </summary>
Public Class ProxyConfigurationDialog
End Class
