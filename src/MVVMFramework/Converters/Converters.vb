' WPF value converters, most of them also markup extensions whose ProvideValue returns the
' instance, so XAML can create them inline without a resource. Generic bases map a Boolean, a
' collection count or a set of Booleans onto a TrueValue and FalseValue of any type, and small
' subclasses fix the type and sometimes preset the pair in their constructors. The path converters
' compare a path's upper-cased text with the My Documents and Desktop folders, the pretty-path one
' also with installed cloud-drive folders, to yield a flag, a display name or a breadcrumb. Six of
' the nine ConvertBack bodies throw, so those converters suit only one-way bindings.
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging


Namespace MVVMFramework.Converters

    ''' <summary>
    ''' Converter which checks for special folder (My documents, Desktop, etc...). 
    ''' If a special folder is detected, Visibility.Visible is returned; 
    ''' otherwise Visibility.Collapsed is returned.
    ''' </summary>
    Public Class IsSpecialFolderToVisibilityConverter
        Inherits IsSpecialFolderConverter(Of Visibility)

        ''' <summary>
        ''' Presets the pair so a matching special folder shows and any other path collapses;
        ''' non-string or blank input still yields Nothing from Convert, not Collapsed.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Me.TrueValue = Visibility.Visible
            Me.FalseValue = Visibility.Collapsed
        End Sub

    End Class

    ''' <summary>
    ''' Checks for special folders (My documents, Desktop, etc...) and converts
    ''' these folders to their proper names and display property.
    ''' Because the properties <see cref="TrueValue"/> and <see cref="FalseValue"/> are of 
    ''' the type <see cref="T"/>, this can convert either to a bool, string, a brush or anything.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <remarks></remarks>
    Public Class IsSpecialFolderConverter(Of T)
        Inherits BaseMarkupConverter


        ''' <summary>
        ''' Both values start as Default(T), which is Visible for Visibility.
        ''' IsSpecialFolderToVisibilityConverter sets them to Visible and Collapsed.
        ''' </summary>
        Private _TrueValue As T
        Public Property TrueValue() As T
            Get
                Return _TrueValue
            End Get
            Set(ByVal value As T)
                _TrueValue = value
            End Set
        End Property

        Private _FalseValue As T
        Public Property FalseValue() As T
            Get
                Return _FalseValue
            End Get
            Set(ByVal value As T)
                _FalseValue = value
            End Set
        End Property

        Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            If value Is Nothing Then
                Return Nothing
            ElseIf TypeOf value Is String = False Then
                Return Nothing
            End If

            Dim pathString = CType(value, String)
            If String.IsNullOrWhiteSpace(pathString) Then
                Return Nothing
            End If


            Dim d = New DirectoryInfo(pathString)

            ' The folder paths are looked up again on every call. Only the keys matter to this
            ' converter; the display names stored as values are never returned here.
            Dim specialFolderDict As New Dictionary(Of String, String)
            specialFolderDict.Add(Environment.GetFolderPath(Environment.SpecialFolder.Personal).ToUpper(), "My Documents")
            specialFolderDict.Add(Environment.GetFolderPath(Environment.SpecialFolder.Desktop).ToUpper(), "Desktop")

            For Each kvp In specialFolderDict
                If pathString.ToUpper() = kvp.Key Then
                    Return TrueValue
                End If
            Next

            Return FalseValue
        End Function

        Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Throw New NotImplementedException()
        End Function
    End Class

    ''' <summary>
    ''' A plain IValueConverter rather than a BaseMarkupConverter, so XAML must reference it as a
    ''' resource instead of creating it inline.
    ''' </summary>
    Public Class NullableDoubleConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return value
        End Function

        ''' <summary>
        ''' Parses edited text with Double.TryParse, which reads the current thread culture and
        ''' ignores the culture argument. Nothing stays Nothing, and unparseable input is returned
        ''' as given: 2.5 yields the Double 2.5, while abc comes back as the string abc.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If value Is Nothing Then
                Return Nothing
            End If

            Dim result As Double
            If Double.TryParse(value.ToString(), result) Then
                Return result
            End If

            Return value
        End Function

    End Class

    ''' <summary>
    ''' Converts a string path to a folder, including the special folders for My Documents and Desktop.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PathToFolderConverter
        Inherits BaseMarkupConverter


        ''' <summary>
        ''' Yields My Documents or Desktop when the whole upper-cased path equals that folder,
        ''' otherwise the DirectoryInfo name, which is the last path segment: C:\Projects\Alpha
        ''' becomes Alpha. Nothing, non-string and blank input give Nothing.
        ''' </summary>
        Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            If value Is Nothing Then
                Return Nothing
            ElseIf TypeOf value Is String = False Then
                Return Nothing
            End If

            Dim pathString = CType(value, String)
            If String.IsNullOrWhiteSpace(pathString) Then
                Return Nothing
            End If


            Dim d = New DirectoryInfo(pathString)
            Dim specialFolderDict As New Dictionary(Of String, String)
            specialFolderDict.Add(Environment.GetFolderPath(Environment.SpecialFolder.Personal).ToUpper(), "My Documents")
            specialFolderDict.Add(Environment.GetFolderPath(Environment.SpecialFolder.Desktop).ToUpper(), "Desktop")

            For Each kvp In specialFolderDict
                If pathString.ToUpper() = kvp.Key Then
                    Return kvp.Value
                End If
            Next

            Return d.Name
        End Function

        Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class PathToPrettyPathConverter
        Inherits BaseMarkupConverter

        Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            If value Is Nothing Then
                Return Nothing
            ElseIf TypeOf value Is String = False Then
                Return Nothing
            End If

            Dim separator = " » "

            Dim lookupDict As New Dictionary(Of String, String)

            Dim mydocumentsFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal).ToUpper()
            Dim desktopFolder = Environment.GetFolderPath(Environment.SpecialFolder.Desktop).ToUpper()

            lookupDict.Add(mydocumentsFolder, "My Documents")
            lookupDict.Add(desktopFolder.ToUpper(), "Desktop")

            'add cloud drives
            For Each cloudDriveProvider In CoreApplicationServices.CloudDriveProviders.Items
                ' Providers that are not installed are skipped; the lookup is rebuilt on each
                ' Convert, so a newly installed drive appears on the next conversion.
                If cloudDriveProvider.IsInstalled Then
                    Dim key = cloudDriveProvider.UserFolder.ToUpper()
                    ' A cloud folder equal to My Documents or Desktop is skipped, so the shell
                    ' folder's display name wins for that exact path.
                    If lookupDict.ContainsKey(key) = False Then
                        lookupDict.Add(key, cloudDriveProvider.Name)
                    End If
                End If
            Next

            Dim path As String = CType(value, String)

            For Each kvp In lookupDict
                If path.ToUpper().StartsWith(kvp.Key) AndAlso (path.Length = kvp.Key.Length OrElse path(kvp.Key.Length) = "\"c) Then

                    'found match remove stem
                    path = path.Substring(kvp.Key.Length)

                    ' After stripping, the remainder is empty for the folder itself or begins with
                    ' a backslash, so the replace puts a separator between the display name and
                    ' the first subfolder.
                    If path.Length > 0 Then
                        'replace directory delimiters with the separator
                        path = path.Replace("\", separator)
                    End If

                    Return kvp.Value & path
                End If
            Next

            'no match in lookup
            If path.StartsWith("\\") Then
                ' Unmatched UNC paths lose their leading double backslash so the server name
                ' starts the breadcrumb: \\srv\share\dir becomes srv » share » dir, while C:\dir
                ' becomes C: » dir.
                path = path.Substring(2)
            End If

            Return path.Replace("\", separator)

        End Function

        Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Throw New NotImplementedException()
        End Function

    End Class

#Region "MarkupExtensions"

#Region "BaseMarkupConverter"
    ''' <summary>
    ''' Abstract base that lets a single-value converter serve both as a resource and inline as a
    ''' XAML markup extension.
    ''' </summary>
    Public MustInherit Class BaseMarkupConverter
        Inherits MarkupExtension
        Implements IValueConverter

        Public MustOverride Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Public MustOverride Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Protected Sub New()
        End Sub
        ''' <summary>
        ''' Returning the instance makes an inline markup usage act as the converter itself; XAML
        ''' constructs a separate instance for each such usage, so properties set in one usage do
        ''' not affect another.
        ''' </summary>
        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Me
        End Function
    End Class

    ''' <summary>
    ''' Multi-value counterpart of BaseMarkupConverter, returning itself from ProvideValue so it can
    ''' be written inline in a MultiBinding.
    ''' </summary>
    Public MustInherit Class BaseMarkupMultiValueConverter
        Inherits MarkupExtension
        Implements IMultiValueConverter

        Public MustOverride Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Public MustOverride Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack

        Protected Sub New()
        End Sub
        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Me
        End Function
    End Class

#End Region

#Region "BaseMultiBooleanConverter"
    ''' <summary>
    ''' Combines the Booleans of a MultiBinding with BooleanOperator and maps the outcome onto
    ''' TrueValue or FalseValue; it derives from MarkupExtension directly and so repeats the
    ''' ProvideValue pattern itself.
    ''' </summary>
    Public MustInherit Class BaseMultiBooleanConverter(Of T)
        Inherits MarkupExtension
        Implements IMultiValueConverter
        Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

            ' An empty values array yields FalseValue under every operator, including AND and NOR,
            ' whose counting logic below would give TrueValue with no inputs.
            If values.Count = 0 Then
                Return FalseValue
            End If
            Dim trueCount As Integer = 0
            Dim falseCount As Integer = 0

            For Each value As Object In values
                ' Any element that is not a Boolean, such as Nothing or
                ' DependencyProperty.UnsetValue from an unresolved binding, ends the loop with
                ' FalseValue regardless of operator.
                If TypeOf value Is Boolean Then
                    If CType(value, Boolean) Then
                        trueCount += 1
                    Else
                        falseCount += 1
                    End If
                Else
                    Return FalseValue
                End If
            Next
            ' For inputs True and False: AND gives FalseValue, OR TrueValue, NOR FalseValue, NAND
            ' TrueValue. Counting makes each operator apply to any number of inputs; NAND turns
            ' TrueValue as soon as one input is False.
            Select Case BooleanOperator
                Case Converters.BooleanOperatorEnum.AND
                    Return If(falseCount = 0, TrueValue, FalseValue)
                Case Converters.BooleanOperatorEnum.OR
                    Return If(trueCount > 0, TrueValue, FalseValue)
                Case Converters.BooleanOperatorEnum.NOR
                    Return If(trueCount = 0, TrueValue, FalseValue)
                Case Converters.BooleanOperatorEnum.NAND
                    Return If(falseCount = 0, FalseValue, TrueValue)
                ' Reached only for a BooleanOperator value outside the four members, such as one
                ' cast from an integer.
                Case Else
                    Return FalseValue
            End Select

        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

        Private _BooleanOperator As BooleanOperatorEnum
        Public Property BooleanOperator() As BooleanOperatorEnum
            Get
                Return _BooleanOperator
            End Get
            Set(ByVal value As BooleanOperatorEnum)
                _BooleanOperator = value
            End Set
        End Property


        Private _FalseValue As T
        Public Property FalseValue() As T
            Get
                Return _FalseValue
            End Get
            Set(ByVal value As T)
                _FalseValue = value
            End Set
        End Property

        Private _TrueValue As T
        Public Property TrueValue() As T
            Get
                Return _TrueValue
            End Get
            Set(ByVal value As T)
                _TrueValue = value
            End Set
        End Property


        Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
            Return Me
        End Function

    End Class
    ''' <summary>
    ''' AND is 0, so it is the operator used when XAML leaves BooleanOperator unset. Reordering the
    ''' members changes that default.
    ''' NOR and NAND are the negations of OR and AND. AND and OR are bracketed as keywords.
    ''' </summary>
    Public Enum BooleanOperatorEnum
        [AND]
        [OR]
        NOR
        NAND
    End Enum

    ''' <summary>
    ''' Both values start as False, so XAML must set TrueValue to True before any combination can
    ''' produce True.
    ''' </summary>
    Public Class MultiBooleanToBooleanConverter
        Inherits BaseMultiBooleanConverter(Of Boolean)

    End Class

    ''' <summary>
    ''' TrueValue and FalseValue both start as Visibility.Visible, the enum's zero member, so unless
    ''' XAML sets FalseValue every combination shows the element.
    ''' </summary>
    Public Class MultiBooleanToVisibilityConverter
        Inherits BaseMultiBooleanConverter(Of Visibility)

    End Class

#End Region

#Region "BooleanToValueConverter"

    ''' <summary>
    ''' With no constructor presets, both brushes are Nothing until XAML assigns them.
    ''' </summary>
    Public Class BooleanToBrushConverter
        Inherits BooleanToValueConverter(Of Brush)

    End Class

    ''' <summary>
    ''' Both values stay 0 until XAML sets them.
    ''' </summary>
    Public Class BooleanToDoubleConverter
        Inherits BooleanToValueConverter(Of Double)

    End Class

    Public Class BooleanToFontStyleConverter
        Inherits BooleanToValueConverter(Of FontStyle)

        Public Sub New()
            MyBase.New()

            Me.FalseValue = System.Windows.FontStyles.Normal
            Me.TrueValue = System.Windows.FontStyles.Italic
        End Sub

    End Class

    Public Class BooleanToFontWeightConverter
        Inherits BooleanToValueConverter(Of FontWeight)

        Public Sub New()
            MyBase.New()

            Me.FalseValue = System.Windows.FontWeights.Normal
            Me.TrueValue = System.Windows.FontWeights.Bold
        End Sub

    End Class

    Public Class BooleanToGridLengthConverter
        Inherits BooleanToValueConverter(Of GridLength)
    End Class

    Public Class BooleanToIntegerConverter
        Inherits BooleanToValueConverter(Of Integer)
    End Class

    ''' <summary>
    ''' Both strings are Nothing until set, so an unconfigured instance yields Nothing for every
    ''' input.
    ''' </summary>
    Public Class BooleanToStringConverter
        Inherits BooleanToValueConverter(Of String)

    End Class

    ''' <summary>
    ''' Both values default to TextAlignment.Left, the enum's zero member, until XAML sets them.
    ''' </summary>
    Public Class BooleanToTextAlignmentConverter
        Inherits BooleanToValueConverter(Of TextAlignment)

    End Class

    Public Class BooleanToTextWrappingConverter
        Inherits BooleanToValueConverter(Of TextWrapping)

        Public Sub New()
            MyBase.New()

            Me.FalseValue = TextWrapping.NoWrap
            Me.TrueValue = TextWrapping.Wrap
        End Sub

    End Class

    Public Class BooleanToThicknessConverter
        Inherits BooleanToValueConverter(Of Thickness)

        ''' <summary>
        ''' Unlike its siblings it omits the explicit MyBase.New, but VB inserts the parameterless
        ''' base call, so construction is the same. False gives a zero-width thickness and True a
        ''' uniform thickness of 1 on all four sides.
        ''' </summary>
        Public Sub New()
            Me.FalseValue = New Thickness()
            Me.TrueValue = New Thickness(1)
        End Sub

    End Class

    ''' <summary>
    ''' Base class for converting a bool type to the specific value type.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class BooleanToValueConverter(Of T)
        Inherits BaseMarkupConverter


        Private _TrueValue As T
        Public Property TrueValue() As T
            Get
                Return _TrueValue
            End Get
            Set(ByVal value As T)
                _TrueValue = value
            End Set
        End Property

        Private _FalseValue As T
        Public Property FalseValue() As T
            Get
                Return _FalseValue
            End Get
            Set(ByVal value As T)
                _FalseValue = value
            End Set
        End Property

        ''' <summary>
        ''' Coerces the input three ways: a Boolean is used directly; a string goes through
        ''' Boolean.TryParse, which ignores case and surrounding white space, so True, false and "
        ''' TRUE " all parse; anything else, including Nothing, the number 1 or the string yes,
        ''' yields FalseValue.
        ''' </summary>
        Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object

            'is the bool value true
            If value Is Nothing Then
                Return Me.FalseValue
            ElseIf TypeOf (value) Is Boolean Then
                Dim v As Boolean = CType(value, Boolean)
                Return If(v, Me.TrueValue, Me.FalseValue)

            ElseIf TypeOf (value) Is String Then
                'test if string if either "true" or "false"
                Dim v As Boolean = False
                If System.Boolean.TryParse(CType(value, String), v) Then
                    Return If(v, Me.TrueValue, Me.FalseValue)
                End If
            End If

            'could not coerce, default to false value
            Return Me.FalseValue

        End Function

        ''' <summary>
        ''' Always returns a Boolean, whatever targetType asks for. With
        ''' BooleanToVisibilityConverter, Visible gives True while Collapsed and Hidden both give
        ''' False; InvertBooleanConverter round-trips because False equals its TrueValue and so
        ''' converts back to True.
        ''' </summary>
        Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
            'Its not possible to detect whether or not the object passed in was a
            'true or false value... TrueValue and FalseValue are a type T, in
            'principle and therefore may or may not be capable of converting to bool.
            'Therefore we make a small assumption - it had better be equal to TrueValue
            'if we are to convert the corresponding value to true--otherwise it's false.
            Return If(value Is Nothing, False, value.Equals(Me.TrueValue))
        End Function


    End Class

    Public Class BooleanToVisibilityConverter
        Inherits BooleanToValueConverter(Of Visibility)

        Public Sub New()
            MyBase.New()

            Me.TrueValue = Visibility.Visible
            Me.FalseValue = Visibility.Collapsed
        End Sub

    End Class

    Public Class InvertBooleanConverter
        Inherits BooleanToValueConverter(Of Boolean)

        Public Sub New()
            MyBase.New()

            ' Because unrecognised input falls back to FalseValue, which is True here, Nothing or
            ' an unparseable string converts to True.
            Me.FalseValue = True
            Me.TrueValue = False
        End Sub

    End Class

#End Region


    Public Class ByteArrayToImageConverter
        Inherits BaseMarkupConverter

        ''' <summary>
        ''' Always returns a BitmapImage: a decoded one for a Byte() value, otherwise a new instance
        ''' that was never initialised, so Nothing or a non-array input never yields Nothing.
        ''' </summary>
        Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object

            Dim bimg As BitmapImage = New BitmapImage

            If value IsNot Nothing Then
                If TypeOf value Is Byte() Then
                    Dim buffer() As Byte = CType(value, Byte())
                    Using ms As Stream = New MemoryStream(buffer)
                        bimg.BeginInit()
                        bimg.CreateOptions = BitmapCreateOptions.PreservePixelFormat
                        bimg.CacheOption = BitmapCacheOption.OnLoad 'allows stream to be immediately closed
                        bimg.UriSource = Nothing
                        bimg.StreamSource = ms
                        bimg.EndInit()
                    End Using
                End If
            End If

            ' Freezing makes the image read-only and usable from threads other than its creator;
            ' the CanFreeze check avoids the InvalidOperationException that Freeze throws on an
            ' object that cannot be frozen.
            If bimg.CanFreeze Then
                bimg.Freeze()
            End If

            Return bimg

        End Function

        Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
            Throw New NotImplementedException()
        End Function

    End Class

    Public MustInherit Class CollectionCountToValueConverter(Of T)
        Inherits BaseMarkupConverter

        ''' <summary>
        ''' Only IList values are counted: arrays, List and ObservableCollection qualify, but a
        ''' plain IEnumerable such as a LINQ query or a HashSet gives FalseValue, as does Nothing.
        ''' </summary>
        Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
            If value Is Nothing Then
                Return Me.FalseValue
            End If

            'if the value is not a list
            'treat it as false because we cannot get a 
            'count of its items
            If Not (TypeOf value Is System.Collections.IList) Then
                Return Me.FalseValue
            End If

            Dim col As System.Collections.IList = CType(value, System.Collections.IList)

            ' With the default minimum of 1, three items give TrueValue and zero items FalseValue;
            ' a minimum of 0 makes every IList true, while Nothing and non-lists stay false.
            Return If(col.Count >= Me.MinimumValueForTrue, Me.TrueValue, Me.FalseValue)

        End Function

        Private _TrueValue As T
        Public Property TrueValue() As T
            Get
                Return _TrueValue
            End Get
            Set(ByVal value As T)
                _TrueValue = value
            End Set
        End Property

        Private _FalseValue As T
        Public Property FalseValue() As T
            Get
                Return _FalseValue
            End Get
            Set(ByVal value As T)
                _FalseValue = value
            End Set
        End Property

        Protected Sub New()
            Me.MinimumValueForTrue = 1
        End Sub

        Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
            Throw New NotImplementedException()
        End Function


        Private _MinimumValueForTrue As Integer
        Public Property MinimumValueForTrue() As Integer
            Get
                Return _MinimumValueForTrue
            End Get
            Set(ByVal value As Integer)
                _MinimumValueForTrue = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Both values start as Visibility.Visible, so an empty list hides nothing until XAML sets
    ''' FalseValue, for example to Collapsed.
    ''' </summary>
    Public Class CollectionCountToVisibilityConverter
        Inherits CollectionCountToValueConverter(Of Visibility)

    End Class

#End Region

    Public Class DateFormatConverter
        Inherits BaseMarkupConverter
        Public Sub New()
            MyBase.New()

            ' The clock is read once here, and every later Convert formats this same moment, so
            ' the displayed text never advances while the instance lives.
            SavedDate = DateTime.Now

        End Sub

#Region "Properties"
        ''' <summary>
        ''' Save the current system date to prevent drift
        ''' </summary>
        ''' <remarks></remarks>
        Private Property SavedDate() As DateTime
#End Region
        ''' <summary>
        ''' The bound value is the format pattern, not a date: yyyy-MM-dd yields the date of
        ''' construction, formatted with the current thread culture rather than the culture
        ''' argument. Nothing gives Nothing, non-strings come back unchanged, and an unknown
        ''' single-letter pattern makes ToString throw FormatException.
        ''' </summary>
        Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
            If value Is Nothing Then
                Return Nothing
            End If

            If TypeOf value Is String = False Then
                Return value
            End If

            Dim formatString As String = CType(value, String)

            Return String.Format(SavedDate.ToString(formatString))
        End Function

        ''' <summary>
        ''' Returns the value unchanged, so a two-way binding writes the target's value straight
        ''' back to the source.
        ''' </summary>
        Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
            Return value
        End Function

    End Class

End Namespace
