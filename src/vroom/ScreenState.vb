' Names each lifecycle stage that a screen's Load, Show, Update and Close methods set.
Namespace vroom
Public Enum ScreenState
	Uninitialized
    LoadingContent
    ContentLoaded
    Transitioning
    Active
    Inactive
    Closed
End Enum
End Namespace
