Namespace Extensions
Public Module GUIDExtensions

    ''' <summary>
    ''' Checks if the two guids are equal. Account for nullables.
    ''' </summary>
    ''' <param name="guid1"></param>
    ''' <param name="guid2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension>
    Public Function Compare(ByRef guid1 As Nullable(Of Guid), ByRef guid2 As Nullable(Of Guid)) As Boolean
        ' Nothing equals Nothing and Guid.Empty equals Guid.Empty, but Nothing compared with
        ' Guid.Empty returns False. Empty compared with any other GUID is also False.
        If Not guid1.HasValue AndAlso Not guid2.HasValue Then
            Return True
        ElseIf (guid1.HasValue AndAlso guid1.Value = Guid.Empty) And (guid2.HasValue AndAlso guid2.Value = Guid.Empty) Then
            Return True
        ElseIf Not guid1.HasValue OrElse guid1.Value = Guid.Empty Then
            Return False
        ElseIf Not guid2.HasValue OrElse guid2.Value = Guid.Empty Then
            Return False
        Else
            Return guid1.Value = guid2.Value
        End If
    End Function

End Module
End Namespace
