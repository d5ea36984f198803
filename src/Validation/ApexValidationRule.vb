' Runs a typed validation delegate on an object and wraps the outcome in an ApexValidationResult.
' When the rule passes, it runs its child rules on either the object itself or the value of the
' property named by PropertyName. Enumerable values have each element checked separately. Every
' child result is folded into the parent's counters, so one call returns the totals for the whole
' subtree.
Namespace Validation
    Public Class ApexValidationRule(Of T)
        Inherits ApexValidationRuleBase

        ''' <summary>
        ''' Receives the object and this rule, so the delegate can read rule settings such as
        ''' PropertyName.
        ''' </summary>
        Public Property ValidationFunction As Func(Of T, ApexValidationRuleBase, Boolean)

        Public Sub New()
        End Sub

        Public Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, validationFunc As Func(Of T, GARTERO.Validation.ApexValidationRuleBase, Boolean))
            MyBase.New(name, group, message, validationType)
            Me.ValidationFunction = validationFunc
        End Sub

        Friend Function Validate(dataContext As T, inverse As Boolean) As ApexValidationResult
            If dataContext Is Nothing Then Throw New ArgumentNullException("dataContext", "ApexValidationRule(Of T).Validate: Parameter dataContext cannot be null")
            If Me.ValidationFunction Is Nothing Then Throw New NullReferenceException("ApexValidationRule(Of T).Validate: ValidationFunction cannot be null")

            Dim result As Boolean = Me.ValidationFunction.Invoke(dataContext, Me)
            ' Inverse flips the outcome before the result is built, so the counters and Result
            ' reflect the inverted value.
            If inverse Then result = Not result

            Dim finalResult As New ApexValidationResult(result, dataContext, Me)
            ' If the rule completes successfully, then lets check the childrules
            If result AndAlso Me.ChildRules.Count > 0 Then
                ' Reached only when this rule passed; a failed rule reports just itself.
                Dim child As ApexValidationResult = Nothing
                Dim ctx As Object = dataContext
                Dim ctxType As Type = dataContext.[GetType]().DeclaringType

                ' Without PropertyName, child rules check the same object; with one, only the part
                ' before the first '.' names the property read.
                If String.IsNullOrWhiteSpace(Me.PropertyName) = False Then
                    Dim pi As Reflection.PropertyInfo = dataContext.[GetType]().GetProperty(Me.PropertyName.Split("."c)(0))
                    ctxType = pi.PropertyType
                    ' If the context type is a generic, check if it is a list, if yes just get inner type
                    If ctxType.IsGenericType Then
                        ' A property whose type has more than one generic argument, such as a
                        ' dictionary, throws here.
                        If ctxType.GetGenericArguments().Count() > 1 Then
                            Throw New NotImplementedException("ApexValidationRule(Of T).Validate: Multiple generics are not implemented")
                        End If

                        ctxType = ctxType.GetGenericArguments()(0)
                    End If

                    'Retrieve value
                    ctx = pi.GetValue(dataContext, Nothing)
                    ' A property that holds no value has nothing for the child rules to check.
                    If ctx Is Nothing Then Return finalResult
                End If

                ' Children are held as the base type and called late bound through a one-argument
                ' Validate.
                For Each childRule As Object In Me.ChildRules
                    child = Nothing
                    ' Any value implementing IEnumerable, including a String, is walked element by
                    ' element, and each element gives its own child result.
                    If ctx.[GetType]().GetInterface(GetType(System.Collections.IEnumerable).Name) IsNot Nothing Then
                        Dim arrayList As IEnumerable(Of Object) = CType(ctx, IEnumerable).Cast(Of Object)()
                        For idx As Integer = 0 To arrayList.Count() - 1
                            child = childRule.Validate(arrayList(idx))
                            finalResult.AddChildResult(child)
                        Next

                    Else
                        child = CType(childRule.Validate(ctx), ApexValidationResult)
                        finalResult.AddChildResult(child)
                    End If
                Next
            End If

            Return finalResult
        End Function

        Public Overridable Function Validate(dataContext As T) As ApexValidationResult
            Return Me.Validate(dataContext, False)
        End Function
    End Class

End Namespace
