Imports System.ComponentModel.DataAnnotations
Imports GARTERO
Imports GARTERO.Extensions

Public Class ReflectionExtensionsTests

    Public Class Person
        Public Property Name As String
        Public Property Parent As Person
    End Class

    Public Enum Colour
        <Display(Name:="Bright red")> Red
        Green
    End Enum

    Public Class Numbers
        Inherits List(Of Integer)
    End Class

    ''' <summary>
    ''' Builds the chain child, then parent, then grandparent, and the grandparent's Parent is left
    ''' as Nothing.
    ''' </summary>
    Private Shared Function Family() As Person
        Return New Person With {.Name = "child", .Parent = New Person With {.Name = "parent", .Parent = New Person With {.Name = "grandparent"}}}
    End Function

    <Fact>
    Public Sub GetPropertyValue_FollowsADottedPath()
        Assert.Equal("parent", Family().GetPropertyValue("Parent.Name"))
    End Sub

    <Fact>
    Public Sub GetPropertyValue_PathRepeatingTheLastNameReachesTheEnd()
        ' Starting from child, the first Parent reaches parent and the second reaches grandparent,
        ' so each segment is resolved against the result of the one before.
        Assert.Equal("grandparent", CType(Family().GetPropertyValue("Parent.Parent"), Person).Name)
    End Sub

    <Fact>
    Public Sub GetPropertyValue_NothingBlankSpaceAndMissingNames()
        Dim p As Person = Family()
        ' A Nothing target gives Nothing and a blank path gives the object itself. A segment with
        ' a leading space raises InvalidOperationException, and an unknown property raises
        ' NullReferenceException whose message quotes the whole path.
        Assert.Null(ObjectExtensions.GetPropertyValue(Nothing, "Name"))
        Assert.Same(p, p.GetPropertyValue(" "))
        Assert.Throws(Of InvalidOperationException)(Sub() p.GetPropertyValue("Parent. Name"))
        Dim ex = Assert.Throws(Of NullReferenceException)(Sub() p.GetPropertyValue("Parent.Age"))
        Assert.Contains("'Parent.Age'", ex.Message)
    End Sub

    <Fact>
    Public Sub ToEnum_ParsesIgnoringCaseAndFallsBackOnlyInTheDefaultOverload()
        ' Without a default, parsing ignores case, empty text gives DayOfWeek's zero value Sunday,
        ' and unknown text throws ArgumentException.
        Assert.Equal(DayOfWeek.Friday, "friday".ToEnum(Of DayOfWeek)())
        Assert.Equal(DayOfWeek.Sunday, "".ToEnum(Of DayOfWeek)())
        Assert.Throws(Of ArgumentException)(Sub() Call "bogus".ToEnum(Of DayOfWeek)())
        ' With a default, unknown or Nothing text falls back to Monday, but valid text in any case
        ' still parses, so "TUESDAY" gives Tuesday.
        Assert.Equal(DayOfWeek.Monday, "bogus".ToEnum(DayOfWeek.Monday))
        Assert.Equal(DayOfWeek.Monday, CStr(Nothing).ToEnum(DayOfWeek.Monday))
        Assert.Equal(DayOfWeek.Tuesday, "TUESDAY".ToEnum(DayOfWeek.Monday))
    End Sub

    <Fact>
    Public Sub GetEnumDisplayName_ReadsTheDisplayAttribute()
        ' Red uses its Display name and Green has no attribute, so it gives its member name. 5 is
        ' not a member of Colour, so it falls back to the number's text.
        Assert.Equal("Bright red", Colour.Red.GetEnumDisplayName())
        Assert.Equal("Green", Colour.Green.GetEnumDisplayName())
        Assert.Equal("5", CType(5, Colour).GetEnumDisplayName())
    End Sub

    <Theory>
    <InlineData(Nothing, Nothing, True)>
    <InlineData("", "", True)>
    <InlineData(Nothing, "", False)>
    <InlineData("", "6f9619ff-8b86-d011-b42d-00c04fc964ff", False)>
    <InlineData("6f9619ff-8b86-d011-b42d-00c04fc964ff", Nothing, False)>
    <InlineData("6f9619ff-8b86-d011-b42d-00c04fc964ff", "6f9619ff-8b86-d011-b42d-00c04fc964ff", True)>
    <InlineData("6f9619ff-8b86-d011-b42d-00c04fc964ff", "7f9619ff-8b86-d011-b42d-00c04fc964ff", False)>
    Public Sub GuidCompare_TreatsNothingAndEmptyApart(a As String, b As String, expected As Boolean)
        ' A Nothing string maps to a Nothing Guid? and an empty string maps to Guid.Empty. The
        ' rows therefore show that two Nothings compare equal, two Empty values compare equal,
        ' Nothing and Empty do not, and two GUIDs that differ in their first character do not.
        Dim g1 As Guid? = If(a Is Nothing, CType(Nothing, Guid?), If(a = "", Guid.Empty, New Guid(a)))
        Dim g2 As Guid? = If(b Is Nothing, CType(Nothing, Guid?), If(b = "", Guid.Empty, New Guid(b)))
        Assert.Equal(expected, g1.Compare(g2))
    End Sub

    <Theory>
    <InlineData(GetType(DayOfWeek?), True)>
    <InlineData(GetType(DayOfWeek), False)>
    <InlineData(GetType(Integer?), False)>
    Public Sub IsNullableEnum_OnlyForNullableOfAnEnum(t As Type, expected As Boolean)
        ' Integer? is nullable but does not wrap an enum, and plain DayOfWeek is not nullable, so
        ' both give False.
        Assert.Equal(expected, t.IsNullableEnum())
    End Sub

    <Theory>
    <InlineData(GetType(List(Of Integer)), GetType(IEnumerable(Of )), True)>
    <InlineData(GetType(List(Of Integer)), GetType(List(Of )), True)>
    <InlineData(GetType(Numbers), GetType(List(Of )), True)>
    <InlineData(GetType(String), GetType(List(Of )), False)>
    Public Sub IsAssignableToGenericType_ChecksInterfacesSelfAndBases(given As Type, generic As Type, expected As Boolean)
        ' List(Of Integer) matches both the open interface and its own open type. Numbers matches
        ' List(Of ) through its base type, and String matches neither.
        Assert.Equal(expected, given.IsAssignableToGenericType(generic))
    End Sub

    <Theory>
    <InlineData(GetType(List(Of )), GetType(Numbers), True)>
    <InlineData(GetType(IEnumerable(Of )), GetType(Numbers), False)>
    <InlineData(GetType(List(Of )), GetType(String), False)>
    Public Sub IsSubclassOfRawGeneric_WalksBaseTypesOnly(generic As Type, toCheck As Type, expected As Boolean)
        ' Numbers passes through its base List(Of Integer) but fails for IEnumerable(Of ), which
        ' it only has as an interface.
        Assert.Equal(expected, Utils.IsSubclassOfRawGeneric(generic, toCheck))
    End Sub

    <Theory>
    <InlineData("it's 'x'", "it''s ''x''")>
    <InlineData(Nothing, "")>
    Public Sub EscapeQuoteSQL_DoublesSingleQuotes(sql As String, expected As String)
        ' Each single quote becomes two, and Nothing gives an empty string rather than Nothing.
        Assert.Equal(expected, Utils.EscapeQuoteSQL(sql))
    End Sub

    <Fact>
    Public Sub GetHexStringFromBase64_GivesLowercaseHexOrThrows()
        ' The expected result is lowercase hex with two digits per byte, and text that is not
        ' Base64 lets a FormatException through.
        Assert.Equal("0102ff", Utils.GetHexStringFromBase64("AQL/"))
        Assert.Throws(Of FormatException)(Sub() Utils.GetHexStringFromBase64("not base64!"))
    End Sub

    <Fact>
    Public Sub GetPropertyName_NamesTheMemberOrThrows()
        Dim p As New Person
        ' A lambda whose body reads a member gives that member's name. A constant body throws
        ' InvalidCastException instead.
        Assert.Equal("Name", Utils.GetPropertyName(Function() p.Name))
        Assert.Throws(Of InvalidCastException)(Sub() Utils.GetPropertyName(Function() 1))
    End Sub

End Class
