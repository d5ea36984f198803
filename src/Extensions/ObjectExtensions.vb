' Reflection helpers for inspecting types and reading values from objects, plus parsing text into
' an optional boolean. IsAssignableToGenericType matches an open generic definition against the
' type's interfaces, then the type itself, then recursively each base type until the chain ends.
' GetPropertyValue walks a dotted path one property at a time, each step reading from the value
' the previous step returned.
Namespace Extensions
Public Module ObjectExtensions

    ''' <summary>
    ''' Checks if the given type represents a 'full' generic type
    ''' </summary>
    ''' <param name="givenType">System.Type</param>
    ''' <param name="genericType">System.Type</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension>
    Public Function IsAssignableToGenericType(givenType As System.Type, genericType As System.Type) As Boolean
        ' GetInterfaces also returns inherited interfaces, so List(Of Integer) tested against
        ' GetType(IEnumerable(Of )) matches here; genericType must be an open definition, since
        ' only definitions are compared.
        Dim interfaceTypes As System.Type() = givenType.GetInterfaces()

        For Each it As System.Type In interfaceTypes
            If it.IsGenericType AndAlso it.GetGenericTypeDefinition() = genericType Then
                Return True
            End If
        Next

        If givenType.IsGenericType AndAlso givenType.GetGenericTypeDefinition() = genericType Then
            Return True
        End If
        ' Object has no base type, which ends the recursion with False.
        Dim baseType As System.Type = givenType.BaseType
        If baseType Is Nothing Then
            Return False
        End If
        Return IsAssignableToGenericType(baseType, genericType)
    End Function

    ''' <summary>
    ''' Returns true if the Type is a nullable Enum
    ''' </summary>
    ''' <param name="t"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension>
    Public Function IsNullableEnum(ByVal t As Type) As Boolean
        Return t.IsGenericType AndAlso t.GetGenericTypeDefinition() = GetType(Nullable(Of )) AndAlso t.GetGenericArguments()(0).IsEnum
    End Function

    ''' <summary>
    ''' Retrieves value of object property. No parameter can contain whitespace.
    ''' </summary>
    ''' <param name="dataContext">Object to process.</param>
    ''' <param name="propertyName">Property path (ie Property.Property.Property).</param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function GetPropertyValue(ByRef dataContext As Object, ByVal propertyName As String) As Object
        If dataContext Is Nothing Then Return Nothing
        ' An empty or blank path yields the object itself.
        If String.IsNullOrWhiteSpace(propertyName) Then Return dataContext

        If propertyName.Contains(" ") Then
            Throw New InvalidOperationException("ObjectExtensions.GetPropertyValue: Property description cannot contain whitespace")
        End If

        Dim pieces As List(Of String) = propertyName.Split("."c).ToList
        Dim current As Object = dataContext
        Dim result As Object = Nothing

        ' For Customer.Address.City the first two pieces replace current with each property's
        ' value and only the last piece's value is returned; GetProperty with just a name finds
        ' only public properties.
        For i As Integer = 0 To pieces.Count - 1
            Dim piece As String = pieces(i)
            If i = pieces.Count - 1 Then
                Dim propertyInfo = current.GetType().GetProperty(piece)

                If propertyInfo Is Nothing Then
                    Throw New NullReferenceException(String.Format("ObjectExtensions.GetPropertyValue: Cannot find property '{0}' on class '{1}'", propertyName, current.GetType().FullName))
                End If

                result = propertyInfo.GetValue(current, Nothing)
            Else
                current = current.GetType().GetProperty(piece).GetValue(current, Nothing)
            End If
        Next

        Return result
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToNullableBoolean(s As String) As Boolean?
        Dim result As Boolean
        ' Boolean.TryParse accepts True or False in any case with surrounding whitespace; any
        ' other text, including Nothing, gives an empty result.
        If Boolean.TryParse(s, result) Then
            Return result
        End If
        Return Nothing
    End Function

End Module
End Namespace
