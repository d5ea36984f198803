' Reads operating system details from WMI once, in the constructor, and exposes them as three
' read-only properties. A property stays Nothing when its WMI attribute is null. If the query
' throws, all three hold a fixed failure text and the error is logged through
' CoreApplicationServices.
Imports System.Management


Namespace Management

    Public Class ManagementObjectData
        Public Sub New()
            ' Get some Operating System information.
            Try
                Using searcher As New ManagementObjectSearcher("select * from Win32_OperatingSystem")
                    ' We only need one entry...
                    For Each os As ManagementObject In searcher.Get
                        If os.Item("Caption") IsNot Nothing Then
                            _OperatingSystemName = os.Item("Caption").ToString
                        End If
                        If os.Item("OSArchitecture") IsNot Nothing Then
                            _OperatingSystemArchitecture = os.Item("OSArchitecture").ToString
                        End If
                        If os.Item("CSDVersion") IsNot Nothing Then
                            _OperatingSystemServicePack = os.Item("CSDVersion").ToString
                        End If
                        ' Each ManagementObject is disposed once its values have been copied out
                        ' as strings.
                        os.Dispose()
                    Next
                End Using
            Catch ex As Exception
                ' The same failure text replaces all three fields, including any values copied
                ' before the exception.
                _OperatingSystemName = "Failed to fetch ManagementObject."
                _OperatingSystemArchitecture = "Failed to fetch ManagementObject."
                _OperatingSystemServicePack = "Failed to fetch ManagementObject."
                CoreApplicationServices.LogManager.GetLogger.ErrorException("New. Failed to fetch ManagementObject.", ex)
            End Try

            ' Get Monitor Information
            'https://msdn.microsoft.com/en-us/library/aa394122(v=vs.85).aspx
            Try
                Using searcher As New ManagementObjectSearcher("SELECT * FROM Win32_DesktopMonitor")
                End Using
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Backing fields written only by the constructor.
        ''' </summary>
        Private _OperatingSystemArchitecture As String
        Private _OperatingSystemName As String
        Private _OperatingSystemServicePack As String

        Public ReadOnly Property OperatingSystemArchitecture() As String
            Get
                Return _OperatingSystemArchitecture
            End Get
        End Property

        Public ReadOnly Property OperatingSystemName() As String
            Get
                Return _OperatingSystemName
            End Get
        End Property

        Public ReadOnly Property OperatingSystemServicePack() As String
            Get
                Return _OperatingSystemServicePack
            End Get
        End Property

    End Class
End Namespace
