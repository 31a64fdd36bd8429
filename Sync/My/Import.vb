Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Namespace My
    #Region "Globales de Importaciones"
    #End Region
End Namespace
