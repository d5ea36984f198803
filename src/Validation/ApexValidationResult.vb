' Records how one validation rule fared on one object and, through child results, totals for a
' whole rule tree. The constructor maps the rule's pass or fail onto Result and one-rule counters.
' It then resolves {Member} tokens in the rule's Group and Message against the validated object by
' reflection. AddChildResult sums a child's counters into its parent, so root counts cover every
' nested rule while each node's Result describes only its own rule.
Imports System.Collections.ObjectModel
Imports System.Reflection

Namespace Validation
    Public Class ApexValidationResult
        ''' <summary>
        ''' Reads Unknown only after Reset; the constructor always sets another value or throws.
        ''' </summary>
        Public Property Result As ApexValidationRuleResultEnum = ApexValidationRuleResultEnum.Unknown

        Public Property ErrorCount As Integer

        Public Property WarningCount As Integer

        Public Property SuccessfulErrorCount As Integer

        Public Property SuccessfulWarningCount As Integer

        Public Property TotalValidationRules As Integer

        Public Property Message As String

        Public Property DataContext As Object

        Public Property Group As String

        Public Property PropertyName As String

        Public ReadOnly Property HasErrors As Boolean
            Get
                Return Me.ErrorCount > 0
            End Get
        End Property

        Public ReadOnly Property HasWarnings As Boolean
            Get
                Return Me.WarningCount > 0
            End Get
        End Property

        ''' <summary>
        ''' Fill this through AddChildResult; adding to the collection directly leaves the counters
        ''' unchanged.
        ''' </summary>
        Public Property ChildResults As New ObservableCollection(Of ApexValidationResult)

        Public Property ValidationRule As GARTERO.Validation.ApexValidationRuleBase

        Public Sub New(result As Boolean, dataContext As Object, rule As GARTERO.Validation.ApexValidationRuleBase)
            MyBase.New()

            Me.Result = ApexValidationRuleResultEnum.Successful
            ' Each result counts its own rule once, so a fresh result reports a total of 1.
            Me.TotalValidationRules += 1
            If Not result Then
                Select Case rule.ValidationType
                    Case ApexValidationRuleTypeEnum.Error
                        Me.ErrorCount += 1
                        Me.Result = ApexValidationRuleResultEnum.Error
                    Case ApexValidationRuleTypeEnum.Warning
                        Me.WarningCount += 1
                        Me.Result = ApexValidationRuleResultEnum.Warning
                    ' A failed pass-through sets PassThroughFailed but adds to no counter, so
                    ' HasErrors and HasWarnings stay false for it.
                    Case ApexValidationRuleTypeEnum.PassThrough
                        Me.Result = ApexValidationRuleResultEnum.PassThroughFailed
                    Case Else
                        Throw New NotImplementedException(String.Format("ApexValidationResult.New: Validation type '{0}' has not been implemented", rule.ValidationType.ToString()))
                End Select
            Else
                Select Case rule.ValidationType
                    Case ApexValidationRuleTypeEnum.Error : Me.SuccessfulErrorCount += 1
                    Case ApexValidationRuleTypeEnum.Warning : Me.SuccessfulWarningCount += 1
                    Case ApexValidationRuleTypeEnum.PassThrough : Me.Result = ApexValidationRuleResultEnum.Successful
                    Case Else : Throw New NotImplementedException(String.Format("ApexValidationResult.New: Validation type '{0}' has not been implemented", rule.ValidationType.ToString()))
                End Select
            End If

            Me.DataContext = dataContext
            Me.PropertyName = rule.PropertyName
            ' Example: the message 'Item {Code} is missing' on an object whose Code returns 'A1'
            ' becomes 'Item A1 is missing'.
            Me.Group = ReplaceTokens(rule.Group, dataContext)
            Me.Message = ReplaceTokens(rule.Message, dataContext)

            Me.ValidationRule = rule
        End Sub

        ''' <summary>
        ''' Appends the text before the first '{', then the value of the public member named between
        ''' that brace and the first '}', and repeats on the rest. For 'Item {Code} is missing':
        ''' start is 5 and end is 10, so 'Item ' and Code's value are appended. ' is missing' has no
        ''' '{', so it is appended after the loop.
        ''' </summary>
        Private Function ReplaceTokens(text As String, context As Object) As String
            Dim finalText As String = text

            ' Text without '{' is returned unchanged and context is never read.
            If finalText.Contains("{") Then
                'Make looking at the string a bit easier with an extra variable, not so great though bc maybe a string is big so maybe adds memory taking (not checked).
                Dim textCopy As String = finalText
                finalText = String.Empty

                While String.IsNullOrWhiteSpace(textCopy) = False
                    ' Get first part of string
                    Dim start As Integer = textCopy.IndexOf("{")
                    ' The first '}' anywhere in the remainder is taken, so 'a}b{c}' throws even
                    ' though a later brace would close the token.
                    Dim [end] As Integer = textCopy.IndexOf("}")

                    If start = -1 Then
                        ' No more tokens found
                        Exit While
                    ElseIf [end] = -1 Then
                        Throw New InvalidOperationException("ApexValidationResult.ReplaceTokens: Missing closing brace in message text")
                    ElseIf [end] < start Then
                        Throw New InvalidOperationException("ApexValidationResult.ReplaceTokens: Closing brace before start brace in message text")
                    Else
                        finalText = finalText + textCopy.Substring(0, start)

                        Dim token As String = textCopy.Substring(start + 1, [end] - start - 1)
                        ' Only the first public member with exactly that name is used.
                        Dim members = context.[GetType]().GetMembers().Where(Function(m) m.Name = token)

                        If members.Count() = 0 Then
                            Throw New InvalidOperationException(String.Format("ApexValidationResult.ReplaceTokens: Could not find member '{0}' on object '{1}'", token, context.[GetType]().FullName))
                        End If

                        Dim mi As MemberInfo = members(0)
                        Dim value As String = String.Empty

                        ' Methods run with no arguments, a property holding Nothing adds no text,
                        ' and fields and other member kinds throw.
                        If mi.MemberType = MemberTypes.Method Then
                            value = CType(context.[GetType]().GetMethod(mi.Name).Invoke(context, Nothing), String)
                        ElseIf mi.MemberType = MemberTypes.Property Then
                            Dim objValue As Object = context.[GetType]().GetProperty(mi.Name).GetValue(context, Nothing)
                            value = If(objValue Is Nothing, objValue, objValue.ToString())
                        Else
                            Throw New InvalidOperationException(String.Format("ApexValidationResult.ReplaceTokens: Invalid member '{0}' on object '{1}'", token, context.[GetType]().FullName))
                        End If

                        finalText = finalText + value
                        textCopy = textCopy.Substring([end] + 1)
                    End If
                End While

                finalText = finalText + textCopy
            End If

            Return finalText
        End Function

        ''' <summary>
        ''' Message, Group, PropertyName, DataContext and ValidationRule are kept.
        ''' </summary>
        Public Sub Reset()
            Me.Result = ApexValidationRuleResultEnum.Unknown
            Me.ChildResults.Clear()
            Me.TotalValidationRules = 0
            Me.ErrorCount = 0
            Me.WarningCount = 0
            Me.SuccessfulErrorCount = 0
            Me.SuccessfulWarningCount = 0
        End Sub

        ''' <summary>
        ''' Adds the child's already summed counters, so nesting works at any depth: a parent total
        ''' of 1 plus a child with total 3 and one error gives a total of 4 and an ErrorCount of 1.
        ''' The parent's Result is not changed.
        ''' </summary>
        Public Sub AddChildResult(childResult As GARTERO.Validation.ApexValidationResult)
            Me.ChildResults.Add(childResult)
            Me.TotalValidationRules += childResult.TotalValidationRules
            Me.ErrorCount += childResult.ErrorCount
            Me.WarningCount += childResult.WarningCount
            Me.SuccessfulErrorCount += childResult.SuccessfulErrorCount
            Me.SuccessfulWarningCount += childResult.SuccessfulWarningCount
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}", Me.Message)
        End Function
    End Class
End Namespace
