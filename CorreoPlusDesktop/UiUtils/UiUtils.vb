' Finds a task row in a ListView by its Tag and updates its state text in column 2, its background
' colour and, for ending states, the time in column 3. It also sets the wait or default cursor and
' turns a local folder path into a readable trail of labels. ChangeStateItemTask writes the same
' state strings that its guard checks, so only rows reading "En ejecución" or "En espera" can
' change again.
Imports System.Windows.Forms
Imports Sync.Utils

Namespace UiUtils
Module UiUtils
    ' Solo pasamos o obxecto LV para que actualice a súa propiedade si a hay
    Public Sub ChangeStateItemTask(ByVal lv As ListView, ByVal strTag As String, ByVal eaccion As Utils.AccionWithTask)
        Dim item As ListViewItem = Nothing

        ' Buscamos o elemento cunha determinada tag para cambiarle o estado
        For Each itemL As ListViewItem In lv.Items
            ' The first row whose Tag equals strTag is used; later rows with the same Tag are
            ' never updated.
            If itemL.Tag = strTag Then
                item = itemL
                Exit For
            End If
        Next

        If item Is Nothing Then
            Console.WriteLine("Non atopou o elemento para cambiarlle o item")
            Exit Sub
        End If

        ' Se xa está cancelado ou rematado non tratamos de volver actualizalo
        If item.SubItems(2).Text <> "En ejecución" AndAlso item.SubItems(2).Text <> "En espera" Then
            Exit Sub
        End If

        ' An action not handled below leaves this label, so the row can never be updated again.
        Dim strState As String = "Desconocido"

        ' Cambiamos a cor da liña si está cancelado ou rematouse a execución
        Select Case eaccion
            Case Utils.AccionWithTask.Start
                strState = "En ejecución"

                item.BackColor = Utils.k_ColorRun
            Case Utils.AccionWithTask.Cancel
                item.BackColor = Utils.k_ColorError
                strState = "Cancelada"

                item.SubItems(3).Text = Now.ToString()
            Case Utils.AccionWithTask.CancelAll
                item.BackColor = Color.FromArgb(197, 165, 165)
                strState = "Cancelada junto con las demás"

                item.SubItems(3).Text = Now.ToString()
            Case Utils.AccionWithTask.Wait
                strState = "En espera"
            Case Utils.AccionWithTask.Finish
                item.BackColor = Utils.k_ColorFinish
                strState = "Ejecución finalizada"

                item.SubItems(3).Text = Now.ToString()
        End Select

        item.SubItems(2).Text = strState
        item.EnsureVisible()
    End Sub

    Friend Sub SetCursorWait()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
    End Sub

    Friend Sub SetCursorDefault()
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Friend Function FriendlyLocalPath(ByVal strFolder As String) As String
        ' Creamos unha versión amigable da ruta local
        Dim strFriendlyPath As String = strFolder
        strFriendlyPath = strFriendlyPath.Replace(My.Computer.FileSystem.SpecialDirectories.Desktop, "Escritorio")
        strFriendlyPath = strFriendlyPath.Replace(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Mis Documentos")
        strFriendlyPath = strFriendlyPath.Replace(My.Computer.FileSystem.SpecialDirectories.MyMusic, "Mi música")
        strFriendlyPath = strFriendlyPath.Replace(My.Computer.FileSystem.SpecialDirectories.MyPictures, "Mis imágenes")
        strFriendlyPath = strFriendlyPath.Replace(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Usuario")

        ' For example, "Mis Documentos\Work" becomes "Mis Documentos > Work".
        strFriendlyPath = strFriendlyPath.Replace("\", " > ")

        Return strFriendlyPath
    End Function

End Module
End Namespace
