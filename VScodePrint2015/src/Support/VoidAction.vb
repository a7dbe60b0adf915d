' Declares a delegate type that takes no arguments and returns nothing.
Namespace Support
Friend Delegate Sub VoidAction()

End Namespace
