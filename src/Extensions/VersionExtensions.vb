Imports System.Runtime.CompilerServices

Namespace Extensions
    Public Module VersionExtensions
        <Extension()>
        Public Function ToMajorMinor(version As Version) As Version
            Return New Version(version.Major, version.Minor)
        End Function
    End Module
End Namespace
