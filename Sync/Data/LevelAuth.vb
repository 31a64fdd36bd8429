Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Namespace Data
''' <summary>
''' Values are set explicitly, so reordering members leaves each number unchanged.
''' </summary>
Public Enum LevelAuth
    [MUST] = 0 'metodo por lo que se atacará
    [OPTIONAL] = 1 'metodo alternativo, en caso de que falle por el metodo requerido
    [REQUIRED] = 2 'metodo de la mejora de seguridad que se utiliza para falicitar y buscar el estado de atacar o parer alguno de los otros 2 metodos
End Enum
End Namespace
