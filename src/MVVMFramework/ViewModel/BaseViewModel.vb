' Common base for view models: Prism's NotificationObject supplies RaisePropertyChanged, and the
' IViewModel members give an initialize hook, a command-refresh hook, an unload hook and a close
' check, all empty or True here. The constructor derives DisplayName from the runtime type name,
' and ToString returns it. The attribute helpers read or rewrite private fields of the ReadOnly,
' Browsable and DisplayName attributes that TypeDescriptor reports for a property of the runtime
' type.
Imports System.ComponentModel
Imports System.Reflection
Imports GARTERO.Extensions

Namespace MVVMFramework.ViewModel
    <Serializable>
    Public MustInherit Class BaseViewModel
        Inherits Microsoft.Practices.Prism.ViewModel.NotificationObject
        Implements IViewModel

#Region "PROPERTIES"


        ''' <summary>
        ''' Raises PropertyChanged on every set, even when the value is unchanged; while True,
        ''' RaiseOnInitialized stays silent.
        ''' </summary>
        <Browsable(False)>
        Public Property IsInitializing As Boolean
            Get
                Return _isInitializing
            End Get
            Set(value As Boolean)
                _isInitializing = value
                RaisePropertyChanged("IsInitializing")
            End Set
        End Property
        Private _isInitializing As Boolean = False


#End Region


#Region "CTOR"

        Sub New()
            ' Every occurrence of "ViewModel" in the runtime type name is removed before
            ' SeparateCamelCase runs; a class named CustomerViewModel passes "Customer".
            DisplayName = Me.GetType().Name.Replace("ViewModel", "").SeparateCamelCase()
        End Sub

#End Region


#Region "OBJECTS"

        <Browsable(False), [ReadOnly](True)>
        Public ReadOnly Property Self As Object Implements IViewModel.Self
            Get
                Return Me
            End Get
        End Property

#End Region


#Region "DERIVED CODE"

        Public Overridable Sub Initialize(ByVal obj As Object, ByVal parameter As Object) Implements IViewModel.Initialize
        End Sub

        Public Overridable Sub UpdateCommandsCanExecuteStatus(ByVal parameter As String) Implements IViewModel.UpdateCommandsCanExecuteStatus
        End Sub

        Public Overridable Sub ViewUnloaded() Implements IViewModel.ViewUnloaded
        End Sub

        Protected Overridable Sub RaiseOnInitialized()
            ' While IsInitializing is True the event is dropped, not deferred; a later call made
            ' after the flag is cleared is needed to raise it.
            If Me.IsInitializing Then Return
            RaiseEvent OnInitialized()
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function

#End Region


#Region "OBJECTS"

        <Browsable(False)>
        Public Property DisplayName As String Implements IViewModel.DisplayName
            Get
                Return m_displayName
            End Get
            Set(value As String)
                ' Object.Equals handles Nothing on either side, and an unchanged value raises no
                ' notification.
                If Object.Equals(m_displayName, value) = False Then
                    m_displayName = value
                    RaisePropertyChanged("DisplayName")
                End If
            End Set
        End Property
        Private m_displayName As String

#End Region


#Region "EVENTS"

        Public Event OnInitialized()

        ''' <summary>
        ''' The change is made on the attribute object that TypeDescriptor caches for this type. It
        ''' therefore applies to every instance of the type, not only this one. It writes the
        ''' attribute's private field by reflection. A property that declares no ReadOnly attribute
        ''' only has the shared default instance, which every other property uses too, so it is left
        ''' as it is.
        ''' </summary>
        Public Sub OverridePropertyIsReadOnlyAttribute(propertyName As String, isReadOnly As Boolean)
            Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())(propertyName)
            If pd Is Nothing Then Return

            Dim attr As ReadOnlyAttribute = CType(pd.Attributes(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)
            If attr Is ReadOnlyAttribute.Default Then Return
            Dim field As FieldInfo = attr.GetType().GetField("isReadOnly", BindingFlags.Instance Or BindingFlags.NonPublic)
            If DirectCast(field.GetValue(attr), Boolean) = isReadOnly Then Return
            field.SetValue(attr, isReadOnly)
        End Sub

        ''' <summary>
        ''' Same rules as OverridePropertyIsReadOnlyAttribute: the cached attribute changes for
        ''' every instance of the type, and a property with only the shared default instance is left
        ''' as it is.
        ''' </summary>
        Public Sub OverridePropertyIsBrowsableAttribute(propertyName As String, isBrowsable As Boolean)
            Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())(propertyName)
            If pd Is Nothing Then Return

            Dim attr As BrowsableAttribute = CType(pd.Attributes(GetType(BrowsableAttribute)), BrowsableAttribute)
            If attr Is BrowsableAttribute.Default Then Return
            Dim field As FieldInfo = attr.GetType().GetField("browsable", BindingFlags.Instance Or BindingFlags.NonPublic)
            If DirectCast(field.GetValue(attr), Boolean) = isBrowsable Then Return
            field.SetValue(attr, isBrowsable)
        End Sub

        Public Function GetDisplayNameAttribute(propertyName As String) As String
            ' Reads the private field instead of the DisplayName property, so a
            ' DisplayNameAttribute subclass that overrides DisplayName is not consulted; an
            ' unknown property name gives Nothing.
            Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())(propertyName)
            If pd IsNot Nothing Then
                Dim attr As DisplayNameAttribute = CType(pd.Attributes(GetType(DisplayNameAttribute)), DisplayNameAttribute)
                Return CStr(attr.GetType().GetField("_displayName", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(attr))
            Else
                Return Nothing
            End If
        End Function

        Public Function GetBrowsableAttribute(propertyName As String) As Boolean
            ' An unknown property name gives False; a property without its own Browsable attribute
            ' reports the value held by the BrowsableAttribute.Default instance.
            Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())(propertyName)
            If pd IsNot Nothing Then
                Dim attr As BrowsableAttribute = CType(pd.Attributes(GetType(BrowsableAttribute)), BrowsableAttribute)
                Return DirectCast(attr.GetType().GetField("browsable", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(attr), Boolean)
            Else
                Return False
            End If
        End Function

#End Region

        ''' <summary>
        ''' The default answer is True; derived view models can override it to return False.
        ''' </summary>
        Public Overridable Function AllowClose() As Boolean Implements IViewModel.AllowClose
            Return True
        End Function

    End Class
End Namespace
