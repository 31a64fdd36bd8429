' Holds a name, a Utils.Utils.AccionWithTask state and a tag in public fields, all three set
' together by the constructor.
Imports Sync.Utils
Namespace Configuration.Executing
    Public Class Value
        Public Name As String
        Public State As Utils.Utils.AccionWithTask
        Public Tag As String

        Public Sub New(ByVal strName As String, ByVal aState As Utils.Utils.AccionWithTask, ByVal strTag As String)
            Name = strName
            State = aState
            Tag = strTag
        End Sub
    End Class

End Namespace
