' Exception subclass with no members of its own; only its type distinguishes it from other errors.
Namespace Data
Public Class UserCancelException
    Inherits Exception
End Class
End Namespace
