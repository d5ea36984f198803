' Declares the dialog operations that view models use to ask the user for input: text and number
' prompts checked by IInputValidationRule rules, message boxes, single, multi and hierarchical
' selection lists, colour and date pickers, and hosting an arbitrary view in a window. Prompts
' pass their values back through ByRef arguments and return a Boolean, while selection dialogs
' return the chosen items. The many overloads differ mostly in which owner window, size, resize
' and persistence options they accept.
Imports System.Windows
Imports GARTERO.MVVMFramework.DialogService
Imports GARTERO.Validation
Imports GARTERO.Data

Namespace MVVMFramework.DialogService


#Region "IDialogService"

    Public Interface IDialogService

        ''' <summary>
        ''' Both strings are ByRef, so an implementation can write the two entered values back into
        ''' the caller's variables. Each box gets its own rule list, unlike InputBox, whose rules
        ''' are a ParamArray.
        ''' </summary>
        Function DualInputBox(ByRef inputString1 As String,
                              ByRef inputString2 As String,
                              title As String,
                              caption1 As String,
                              caption2 As String,
                              validationRules1 As List(Of IInputValidationRule),
                              validationRules2 As List(Of IInputValidationRule)) As Boolean

        ''' <summary>
        ''' Same shape as the string version but with Double values. The types of the first two
        ''' variables choose between the two overloads, so String variables bind to the previous
        ''' declaration.
        ''' </summary>
        Function DualInputBox(ByRef inputValue1 As Double,
                              ByRef inputValue2 As Double,
                              title As String,
                              caption1 As String,
                              caption2 As String,
                              validationRules1 As List(Of IInputValidationRule),
                              validationRules2 As List(Of IInputValidationRule)) As Boolean

        ''' <summary>
        ''' The constraint T As IHierarchy(Of T) lets the dialog walk each node's Children and
        ''' Parent. The selection argument is typed as the interface while the result is the
        ''' concrete T; for example, INode satisfies the constraint.
        ''' </summary>
        Function HierarchicalSingleSelectionDialog(Of T As IHierarchy(Of T))(
                                       caption As String,
                                       title As String,
                                       selection As IHierarchy(Of T)) As T

        ''' <summary>
        ''' Because validationRules is a ParamArray, a call that lists no rules passes an empty
        ''' array, not Nothing, and callers can list rules directly after the caption.
        ''' </summary>
        Function InputBox(ByRef inputString As String,
                          title As String,
                          caption As String,
                          ParamArray validationRules As IInputValidationRule()) As Boolean

        ''' <summary>
        ''' A numeric fourth argument picks this overload: InputBox(s, t, c, 300) binds here, with
        ''' 300 widened to Double.
        ''' </summary>
        Function InputBox(ByRef inputString As String,
                          title As String,
                          caption As String,
                          Width As Double,
                          ParamArray validationRules As IInputValidationRule()) As Boolean

        ''' <summary>
        ''' A Boolean followed by a Double after the caption selects this overload, so InputBox(s,
        ''' t, c, True, 300) binds here.
        ''' </summary>
        Function InputBox(ByRef inputString As String,
                          title As String,
                          caption As String,
                          allowSpellChecking As Boolean,
                          Width As Double,
                          ParamArray validationRules As IInputValidationRule()) As Boolean

        ''' <summary>
        ''' Two Booleans after the caption select this overload, so InputBox(s, t, c, True, False)
        ''' passes True as allowSpellChecking and False as allowCancel rather than a width.
        ''' </summary>
        Function InputBox(ByRef inputString As String,
                          title As String,
                          caption As String,
                          allowSpellChecking As Boolean,
                          allowCancel As Boolean,
                          ParamArray validationRules As IInputValidationRule()) As Boolean

        ''' <summary>
        ''' Multi-line counterpart of InputBox. The longer overloads add a resize flag, a persistKey
        ''' string, a select-all flag and a text-wrapping flag, in that fixed positional order.
        ''' </summary>
        Function InputBoxMultiLine(ByRef inputString As String,
                                   title As String,
                                   caption As String,
                                   allowSpellChecking As Boolean,
                                   ParamArray validationRules As IInputValidationRule()) As Boolean

        Function InputBoxMultiLine(ByRef inputString As String,
                                   title As String,
                                   caption As String,
                                   allowSpellChecking As Boolean,
                                   allowResize As Boolean,
                                   persistKey As String,
                                   selectAll As Boolean,
                                   ParamArray validationRules As IInputValidationRule()) As Boolean

        ''' <summary>
        ''' Differs from the previous overload only by wrapText before the rules, so adding or
        ''' removing that Boolean changes which overload a call binds to.
        ''' </summary>
        Function InputBoxMultiLine(ByRef inputString As String,
                                   title As String,
                                   caption As String,
                                   allowSpellChecking As Boolean,
                                   allowResize As Boolean,
                                   persistKey As String,
                                   selectAll As Boolean,
                                   wrapText As Boolean,
                                   ParamArray validationRules As IInputValidationRule()) As Boolean

        ''' <summary>
        ''' checkedValue is ByRef like inputString, so both the text and the check box state can
        ''' flow back to the caller.
        ''' </summary>
        Function InputBoxWithCheckBox(ByRef inputString As String,
                                      ByRef checkedValue As Boolean,
                                      title As String,
                                      caption As String,
                                      checkedCaption As String,
                                      allowSpellChecking As Boolean,
                                      allowCancel As Boolean,
                                      ParamArray validationRules As IInputValidationRule()) As Boolean

        ''' <summary>
        ''' Takes no validation rules; suggestions and invalidValues are two separate lists of
        ''' strings.
        ''' </summary>
        Function InputBoxWithSuggestions(ByRef inputString As String,
                                         title As String,
                                         caption As String,
                                         suggestions As List(Of String),
                                         invalidValues As List(Of String)) As Boolean

        ''' <summary>
        ''' The MessageBox overloads differ by their fifth argument: an owner Window here, an
        ''' optional nullable width, a check box caption with a ByRef Boolean, or a single ByRef
        ''' Boolean. All of them return the WPF MessageBoxResult.
        ''' </summary>
        Function MessageBox(caption As String,
                            title As String,
                            button As MessageBoxButton,
                            icon As MessageBoxImage,
                            ownerWindow As Window,
                            Optional width As Double? = Nothing) As MessageBoxResult

        ''' <summary>
        ''' Leaving width out passes a Double? with no value, not zero.
        ''' </summary>
        Function MessageBox(caption As String,
                            title As String,
                            button As MessageBoxButton,
                            icon As MessageBoxImage,
                            Optional width As Double? = Nothing) As MessageBoxResult

        ''' <summary>
        ''' checkboxIsChecked is ByRef, so the implementation can write the check box state back
        ''' into the caller's variable.
        ''' </summary>
        Function MessageBox(caption As String,
                            title As String,
                            button As MessageBoxButton,
                            icon As MessageBoxImage,
                            checkboxText As String,
                            ByRef checkboxIsChecked As Boolean) As MessageBoxResult

        Function MessageBox(caption As String,
                            title As String,
                            button As MessageBoxButton,
                            icon As MessageBoxImage,
                            ByRef dontShowMessageAgain As Boolean) As MessageBoxResult

        ''' <summary>
        ''' Shortest form, taking only the caption and an optional width, so MessageBox("text")
        ''' binds here.
        ''' </summary>
        Function MessageBox(caption As String,
                            Optional width As Double? = Nothing) As MessageBoxResult

        ''' <summary>
        ''' minimumSelection and maximumSelection are plain Integers with no declared limits.
        ''' selectedItems and disabledItems, where present, are lists of the same T as selection,
        ''' and every overload returns an IList(Of T).
        ''' </summary>
        Function MultiSelectionDialog(Of T)(caption As String,
                                            title As String,
                                            allowCancel As Boolean,
                                            selection As IList(Of T),
                                            selectedItems As IList(Of T),
                                            minimumSelection As Integer,
                                            maximumSelection As Integer,
                                            ownerWindow As Window) As IList(Of T)

        ''' <summary>
        ''' The only MultiSelectionDialog overload without a selectedItems list.
        ''' </summary>
        Function MultiSelectionDialog(Of T)(caption As String,
                                            title As String,
                                            allowCancel As Boolean,
                                            selection As IList(Of T),
                                            minimumSelection As Integer,
                                            maximumSelection As Integer) As IList(Of T)

        Function MultiSelectionDialog(Of T)(caption As String,
                                            title As String,
                                            allowCancel As Boolean,
                                            selection As IList(Of T),
                                            selectedItems As IList(Of T),
                                            minimumSelection As Integer,
                                            maximumSelection As Integer) As IList(Of T)

        Function MultiSelectionDialog(Of T)(caption As String,
                                            title As String,
                                            allowCancel As Boolean,
                                            selection As IList(Of T),
                                            selectedItems As IList(Of T),
                                            disabledItems As IList(Of T),
                                            minimumSelection As Integer,
                                            maximumSelection As Integer) As IList(Of T)

        ''' <summary>
        ''' The colour pickers return a nullable Color, or a String for the string overload, so a
        ''' result without a colour can be represented.
        ''' </summary>
        Function SelectColor() As System.Windows.Media.Color?

        Function SelectColor(color As System.Windows.Media.Color) As System.Windows.Media.Color?

        Function SelectColor(color As String) As String

        ''' <summary>
        ''' SelectDate returns Date?. SelectDateRange returns a Tuple(Of Date, Date), a reference
        ''' type that can be Nothing even though its two items are value types.
        ''' </summary>
        Function SelectDate() As Date?

        Function SelectDate(d As Date) As Date?

        Function SelectDateRange(d1 As Date, d2 As Date) As Tuple(Of Date, Date)

        Function SelectDateRange() As Tuple(Of Date, Date)

        ''' <summary>
        ''' Show returns Object, whereas every ShowDialog overload returns Boolean.
        ''' </summary>
        Function Show(view As Object, ownerWindow As Window, width As Double, height As Double, allowResize As Boolean) As Object

        Function Show(view As Object, title As String, width As Double, height As Double, allowResize As Boolean, persistSizeKey As String) As Object

        Function ShowDialog(view As Object) As Boolean

        Function ShowDialog(view As Object, allowResize As Boolean) As Boolean

        Function ShowDialog(view As Object, title As String, allowResize As Boolean) As Boolean

        Function ShowDialog(view As Object, width As Double, height As Double) As Boolean

        ''' <summary>
        ''' Here persistSizeKey defaults to an empty string, while SingleSelectionDialog defaults it
        ''' to Nothing.
        ''' </summary>
        Function ShowDialog(view As Object, width As Double, height As Double, allowResize As Boolean, Optional persistSizeKey As String = "") As Boolean

        Function ShowDialog(view As Object, title As String, width As Double, height As Double, allowResize As Boolean, Optional persistSizeKey As String = "") As Boolean

        ''' <summary>
        ''' The ownerWindow overloads mirror the ones above, with a WPF Window added as the second
        ''' argument.
        ''' </summary>
        Function ShowDialog(view As Object, ownerWindow As Window) As Boolean

        Function ShowDialog(view As Object, ownerWindow As Window, allowResize As Boolean) As Boolean

        Function ShowDialog(view As Object, ownerWindow As Window, width As Double, height As Double, Optional persistSizeKey As String = "") As Boolean

        Function ShowDialog(view As Object, ownerWindow As Window, width As Double, height As Double, allowResize As Boolean, Optional persistSizeKey As String = "") As Boolean

        Function ShowDialog(view As Object, ownerWindow As Window, title As String, width As Double, height As Double, allowResize As Boolean, Optional persistSizeKey As String = "") As Boolean

        ''' <summary>
        ''' The second overload adds a message string before the exception.
        ''' </summary>
        Sub ShowExceptionMessageDialog(exception As Exception)

        Sub ShowExceptionMessageDialog(messge As String, exception As Exception)

        ''' <summary>
        ''' Takes a Windows Forms PrintDocument from System.Drawing.Printing, unlike the WPF types
        ''' used in the rest of this interface.
        ''' </summary>
        Sub ShowInteropPrintPreview(printDocument As System.Drawing.Printing.PrintDocument)

        ''' <summary>
        ''' selectedItem is typed T, so for a value-type T it cannot be Nothing and holds at least
        ''' the type's default. height is a nullable Double that defaults to Nothing.
        ''' </summary>
        Function SingleSelectionDialog(Of T)(
                                      caption As String,
                                      title As String,
                                      allowCancel As Boolean,
                                      selection As IList(Of T),
                                      selectedItem As T,
                                      ownerWindow As Window,
                                      Optional ByVal itemTemplate As DataTemplate = Nothing,
                                      Optional ByVal height As System.Nullable(Of Double) = Nothing,
                                      Optional ByVal persistSizeKey As String = Nothing) As T


        ''' <summary>
        ''' With no selectedItem, a four-argument call binds here, since the other two overloads
        ''' require a fifth positional argument.
        ''' </summary>
        Function SingleSelectionDialog(Of T)(
                                       caption As String,
                                       title As String,
                                       allowCancel As Boolean,
                                       selection As IList(Of T),
                                       Optional itemTemplate As DataTemplate = Nothing,
                                       Optional height As Double? = Nothing,
                                       Optional persistSizeKey As String = Nothing) As T


        ''' <summary>
        ''' This overload has no height parameter, so a caller that needs a height must use one of
        ''' the other overloads.
        ''' </summary>
        Function SingleSelectionDialog(Of T)(
                                       caption As String,
                                       title As String,
                                       allowCancel As Boolean,
                                       selection As IList(Of T),
                                       selectedItem As T,
                                       Optional itemTemplate As DataTemplate = Nothing,
                                       Optional persistSizeKey As String = Nothing) As T



    End Interface

#End Region

End Namespace
