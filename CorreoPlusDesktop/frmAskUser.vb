Public Class frmAskUser


    Friend Enum eQuestion As Integer
        ReplaceFile
        AddFile
        DelFile
    End Enum

    Private eAccionSelected As Sync.Data.Task.RespToDo = Sync.Data.Task.RespToDo.Undefined

    Private Function CallBack() As Boolean

    End Function

    ''' <summary>
    ''' Returns the button the user picked, or Undefined if the dialog is closed another way. AddFile
    ''' and ReplaceFile need fiFile. DelFile and ReplaceFile need dfFtp, and dfFtp is also read
    ''' whenever fiFile is Nothing.
    ''' </summary>
    Friend Shadows Function ShowDialog(ByVal fiFile As System.IO.FileInfo, ByVal dfFtp As Sync.Remoto.File, ByVal eWhat As eQuestion) As Sync.Data.Task.RespToDo

        Dim bmFromIcon As System.Drawing.Bitmap = Nothing

        If Not fiFile Is Nothing Then
            If Not fiFile.DirectoryName = fiFile.FullName AndAlso (fiFile.Extension = ".exe" OrElse fiFile.Extension = ".lnk") Then 'Para aplicaciones extraemos el icono directamente del archivo
                bmFromIcon = Icon.ExtractAssociatedIcon(fiFile.FullName).ToBitmap()
                If Not bmFromIcon Is Nothing Then
                    ' Replace removes every match of the extension, so "a.exe.exe" becomes "a".
                    bmFromIcon.Tag = Replace(fiFile.Name, fiFile.Extension, vbNullString) 'El Tag se usa para si el ficheno existe ya dentro de la coleccion Resources y fuerza un árbol de búsqueda
                End If
            Else 'Con los ficheros obtenemos el icono asociado por su extensión
                bmFromIcon = IconUtils.iConUtils.GetBitmapByExtension(fiFile.Extension)
                If Not bmFromIcon Is Nothing Then
                    ' Any file without an extension is tagged as a local folder too.
                    bmFromIcon.Tag = IIf(fiFile.Extension = vbNullString, "FolderLocal", Replace(fiFile.Name, fiFile.Extension, vbNullString))
                End If
            End If
        Else
            bmFromIcon = IconUtils.iConUtils.GetBitmapByExtension(IIf(dfFtp.IsDirectory, vbNullString, dfFtp.Extension))
            If Not bmFromIcon Is Nothing Then
                bmFromIcon.Tag = IIf(dfFtp.IsDirectory, "FolderFTP", dfFtp.Name)
            End If
        End If

        If bmFromIcon Is Nothing Then bmFromIcon = My.Resources.Unkown


        Select Case eWhat
            Case eQuestion.DelFile
                ' --> Acciones sobre panel REMOVE
                pnRemoveFiles.Visible = True
                ' The extra 30 leaves room for the title bar and border, giving 189 here and 260
                ' for the replace panel.
                Height = pnRemoveFiles.Height + 30

                Text = "Confirmación de eliminar archivo del servidor"

                lblDel.Text = lblDel.Text.Replace("#nombre del fichero#", dfFtp.Name)

                pbFTPDel.Image = bmFromIcon
                lblFileDel.Text = FormatNumber(dfFtp.Size) + " bytes" + Chr(13) + Chr(10) + "modificado: " + dfFtp.LastUpdate.ToLongDateString

            Case eQuestion.AddFile
                ' --> Acciones sobre panel ADD
                pnAddFiles.Visible = True
                Height = pnAddFiles.Height + 30

                Text = "Confirmación de añadir archivo al servidor"

                lblAdd.Text = lblAdd.Text.Replace("#nombre del fichero#", fiFile.Name)

                pbLocalAdd.Image = bmFromIcon

                ' Any entry with the Directory attribute counts as a folder, whatever else it has.
                If (fiFile.Attributes And IO.FileAttributes.Directory) = IO.FileAttributes.Directory Then
                    lblLocalAdd.Text = "Carpeta de archivos" + Chr(13) + Chr(10) + "modificado: " + fiFile.LastWriteTime.ToLongDateString + ", " + fiFile.LastWriteTime.ToLongTimeString
                Else
                    lblLocalAdd.Text = FormatNumber(fiFile.Length) + " bytes" + Chr(13) + Chr(10) + "modificado: " + fiFile.LastWriteTime.ToLongDateString + ", " + fiFile.LastWriteTime.ToLongTimeString
                End If
                pbWorldFTP.Visible = False

            Case eQuestion.ReplaceFile
                ' --> Acciones sobres panel REPLACE
                pnReplaceFiles.Visible = True
                Height = pnReplaceFiles.Height + 30

                Text = "Confirmación de reemplazar archivo en el servidor"

                lblReplace.Text = lblReplace.Text.Replace("#nombre del fichero#", dfFtp.Name)

                pbFTPReplace.Image = bmFromIcon
                ' Both boxes show the same bitmap, taken from the local file when there is one.
                pbLocalReplace.Image = bmFromIcon

                lblFTPReplace.Text = FormatNumber(dfFtp.Size) + " bytes" + Chr(13) + Chr(10) + "modificado: " + dfFtp.LastUpdate.ToLongDateString + ", " + dfFtp.LastUpdate.ToLongTimeString
                lblLocalReplace.Text = FormatNumber(fiFile.Length) + " bytes" + Chr(13) + Chr(10) + "modificado: " + fiFile.LastWriteTime.ToLongDateString + ", " + fiFile.LastWriteTime.ToLongTimeString
        End Select

        StartPosition = FormStartPosition.CenterScreen
        ' This blocks until a button handler calls Close. Its own result is not used.
        MyBase.ShowDialog()

        Return eAccionSelected
    End Function

    Private Sub AcceptQuestion(ByVal sender As Object, ByVal e As System.EventArgs) Handles buYesReplace.Click, buYesAdd.Click, buYesDel.Click
        eAccionSelected = Sync.Data.Task.RespToDo.Yes
        Me.Close()
    End Sub

    Private Sub AcceptAllQuestion(ByVal sender As Object, ByVal e As System.EventArgs) Handles buYesReplaceAll.Click, buYesAddAll.Click, buYesDelAll.Click
        eAccionSelected = Sync.Data.Task.RespToDo.YesToAll
        Me.Close()
    End Sub

    Private Sub DenyQuestion(ByVal sender As Object, ByVal e As System.EventArgs) Handles buNoReplace.Click, buNoAdd.Click, buNoDel.Click
        eAccionSelected = Sync.Data.Task.RespToDo.No
        Me.Close()
    End Sub

    Private Sub DenyAllQuestion(ByVal sender As Object, ByVal e As System.EventArgs) Handles buNoReplaceAll.Click, buNoAddAll.Click, buNoDelAll.Click
        eAccionSelected = Sync.Data.Task.RespToDo.NoToAll
        Me.Close()
    End Sub


    ''' <summary>
    ''' Setting Image on an AutoSize box resizes it, which runs this handler. It puts the badge in
    ''' the bottom-right corner of the box that resized, pbFTPReplace or pbFTPDel. For example, a
    ''' 32x32 icon at (94,71) with a 13x12 badge gives (113,91).
    ''' </summary>
    Private Sub LocateWorldFTP(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbFTPReplace.SizeChanged, pbFTPDel.SizeChanged
        Dim pbFTP As PictureBox = sender
        pbFTP.Parent.Controls.Add(pbWorldFTP)
        pbWorldFTP.Location = New Point(pbFTP.Left + pbFTP.Width - pbWorldFTP.Width, pbFTP.Top + pbFTP.Height - pbWorldFTP.Height)
        pbWorldFTP.SendToBack()
        pbWorldFTP.BringToFront()
        pbWorldFTP.Update()
        pbWorldFTP.BackColor = Color.Transparent
        pbWorldFTP.Refresh()

        pbWorldFTP.Visible = True 'Hacer solo visible cuando las variables se hayan inicializado

    End Sub

    ''' <summary>
    ''' The designer sets pbWorldFTP to Red, but this handler resets it to Transparent as soon as
    ''' the colour is set.
    ''' </summary>
    Private Sub PBBackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbWorldFTP.BackColorChanged, pbNew.BackColorChanged, pbDel.BackColorChanged
        sender.BackColor = Color.Transparent
    End Sub


    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.Activate()
    End Sub
End Class
