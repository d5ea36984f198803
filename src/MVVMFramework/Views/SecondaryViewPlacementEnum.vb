' Lists where a secondary view can sit; Bottom is the only value.
Imports GARTERO.MVVMFramework.Commands

Namespace MVVMFramework.Views


Public Enum SecondaryViewPlacementEnum

    Bottom

End Enum
End Namespace
