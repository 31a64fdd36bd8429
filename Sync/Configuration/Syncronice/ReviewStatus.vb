' Three review states with fixed integer values: pending, reviewed and removed.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Namespace Configuration.Syncronice
    Public Enum ReviewStatus
        PendingReview = 0
        Reviewed = 1
        Removed = 2
    End Enum
End Namespace
