Namespace Sequencing
''' <summary>
''' A list of strings tagged with a Group name, whose equality compares the group and the entries
''' rather than the list instance.
''' </summary>
Public Class Sequence
    Inherits List(Of String)

    Public Property Group As String
    Public Sub New()
    End Sub
    Public Sub New(ByVal group As String)
        Me.Group = group
    End Sub
    ''' <summary>
    ''' Equal when groups match and entries match position by position, ignoring case. Order
    ''' matters.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is Sequence Then
            Dim other = DirectCast(obj, Sequence)
            ' The shared Count check keeps the loop index inside both lists, and two Nothing
            ' groups count as equal.
            If String.Equals(other.Group, Group, StringComparison.InvariantCultureIgnoreCase) And other.Count = Count Then
                For i = 0 To Count - 1
                    If Not other(i).Equals(Me(i), StringComparison.InvariantCultureIgnoreCase) Then Return False
                Next
                Return True
            End If
            Return False
        End If
        ' Any object that is not a Sequence falls back to the base reference comparison.
        Return MyBase.Equals(obj)
    End Function
End Class
End Namespace
