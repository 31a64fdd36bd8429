Imports Microsoft.Win32
Imports System
Imports System.Runtime.InteropServices

Namespace IconUtils
''' <summary>
''' Looks up the icon registered in the Windows registry for a file extension and returns it as a
''' Bitmap.
''' </summary>
Module iConUtils
    ' Funcions para obter iconas do Windows doutro xeito
    ' Ver https://www.codeproject.com/Articles/2 ... en-different
    Private Const GCW_HMODULE As Integer = -16

    <DllImport("user32.dll", EntryPoint:="GetClassLong")>
    Private Function GetClassLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("shell32.dll", EntryPoint:="ExtractIconEx")>
    Private Function ExtractIconEx(ByVal lpszFile As String, ByVal nIconIndex As Integer, ByRef phiconLarge As Integer, ByRef phiconSmall As Integer, ByVal nIcons As UInt32) As Integer
    End Function

    <DllImport("shell32.dll", EntryPoint:="ExtractIcon")>
    Private Function ExtractIcon(ByVal hInst As Integer, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="DestroyIcon")>
    Private Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ' Función principal
    Public Function GetBitmapByExtension(ByVal strExtension As String) As Bitmap
        Dim hInst As Integer
        Dim hIcon As IntPtr
        Dim strPath As String
        Dim lIndice As Long

        ' Obtemos o manexador do módulo da clase de xanela
        hInst = GetClassLong(IntPtr.Zero, GCW_HMODULE)

        ' Inicializamos estas variables
        strPath = Nothing
        lIndice = 0

        ' Chamamos a función que obtén a información a da icona a partires da extensión
        GetInfoIconByExtension(strExtension, strPath, lIndice)

        ' Extraemos o icono do executable
        hIcon = ExtractIcon(hInst, strPath, lIndice)

        ' Devolvemos a icona en formato Bitmap
        If hIcon <> IntPtr.Zero Then
            Dim bmIcon As Bitmap = System.Drawing.Icon.FromHandle(hIcon).ToBitmap()
            DestroyIcon(hIcon)
            Return bmIcon
        Else
            ' Returned when no icon entry was found or extraction failed, so callers must handle
            ' Nothing.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Follows the extension's default value to its file type key, then reads DefaultIcon there. A
    ''' missing key, empty value or exception leaves the ByRef arguments as they were.
    ''' </summary>
    Private Sub GetInfoIconByExtension(ByVal strExtension As String, ByRef strPath As String, ByRef lIndice As Long)
        Dim oBaseKey As RegistryKey
        Dim oIconKey As RegistryKey = Nothing

        ' Abrimos o rexistro na raíz da extensión de clases
        ' Sen extensión usamos a clave "Folder"
        oBaseKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(IIf(strExtension = Nothing, "Folder", strExtension), False)
        If oBaseKey Is Nothing Then
            Exit Sub
        End If

        Try
            ' Se non é a extensión folder...
            If strExtension <> Nothing Then
                ' Obtemos o tipo de extensión, que é un apuntador a outra clave do rexistro
                ' Se existe, imos a esa clave, que é onde se garda a ruta á icona
                Dim oTypeKey As RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(oBaseKey.GetValue(""), False)
                oBaseKey.Close()
                oBaseKey = oTypeKey
                If oBaseKey Is Nothing Then
                    Exit Sub
                End If
            End If

            ' Abrimos a subclave DefaultIcon, no que se garda o nome do elemento cuxa icona nos interesa
            oIconKey = oBaseKey.OpenSubKey("DefaultIcon")
            If oIconKey Is Nothing Then
                Exit Sub
            End If

            ' Comprobamos que DefaultIcon teña valor
            Dim strIconDefault As String = oIconKey.GetValue("")
            If strIconDefault = Nothing Then
                Exit Sub
            End If

            ' Separamos a ruta do ficheiro e o índice da icona
            If strIconDefault.Contains(",") Then
                ' This splits at every comma and ignores text after a second one, so
                ' "shell32.dll,4" gives path "shell32.dll" and index 4.
                strPath = strIconDefault.Split(",")(0).Trim(""""c)
                ' The index text converts implicitly to Long. A non-numeric index throws into the
                ' Catch below, leaving strPath set and lIndice unchanged.
                lIndice = strIconDefault.Split(",")(1)
            Else
                ' Sen índice: usamos a ruta enteira e a primeira icona
                strPath = strIconDefault.Trim(""""c)
                lIndice = 0
            End If
        Catch ex As System.Exception
            Exit Sub
        Finally
            If oIconKey IsNot Nothing Then oIconKey.Close()
            If oBaseKey IsNot Nothing Then oBaseKey.Close()
        End Try
    End Sub

End Module
End Namespace
