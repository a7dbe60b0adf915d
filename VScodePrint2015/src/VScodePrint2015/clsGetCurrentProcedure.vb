' Declares a public class that has no fields, properties or methods.
Namespace VScodePrint2015
Public Class clsGetCurrentProcedure

End Class
End Namespace
