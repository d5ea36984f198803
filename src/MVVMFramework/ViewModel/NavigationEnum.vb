' Names the four record navigation moves: first, previous, next and last.
Namespace MVVMFramework.ViewModel


Public Enum NavigationEnum
    MoveFirst
    MovePrevious
    MoveNext
    MoveLast
End Enum
End Namespace
