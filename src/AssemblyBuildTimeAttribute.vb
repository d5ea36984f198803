''' <summary>
''' Holds an assembly's build timestamp, given directly as a DateTime or parsed from a string.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)>
Public Class AssemblyBuildTimeAttribute
    Inherits Attribute
    Property BuildTime As DateTime

    Public Sub New()

    End Sub

    Public Sub New(buildTime As String)
        MyBase.New()
        ' DateTime.Parse uses the current culture and throws on text it cannot parse.
        Me.BuildTime = DateTime.Parse(buildTime)
    End Sub

    Public Sub New(buildTime As DateTime)
        MyBase.New()
        Me.BuildTime = buildTime
    End Sub

End Class
