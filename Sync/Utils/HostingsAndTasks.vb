Imports Sync.Remoto

Namespace Utils
Partial Public Module Utils

    ''' <summary>
    ''' These are the characters Windows rejects in file names. GetValidTaskName strips each of
    ''' them.
    ''' </summary>
    Public NotValidChars As String() = New String() {"\", "/", ":", "*", "?", """", "<", ">", "|"}

    ''' <summary>
    ''' Rounds to a whole minute only when bWithoutSeconds is set. With bUp, 10:15:30 becomes
    ''' 10:16:00; without it, 10:15:00. A time already on the minute comes back unchanged, and so
    ''' does any time when the flag is off.
    ''' </summary>
    Public Function GetDate(dDate As DateTime, bWithoutSeconds As Boolean, bUp As Boolean) As DateTime
        If bWithoutSeconds Then
            ' Seconds and their fractions: what lies past the whole minute.
            Dim lPastMinute As Long = dDate.Ticks Mod TimeSpan.TicksPerMinute
            If lPastMinute > 0 Then
                If bUp Then
                    dDate = dDate.AddTicks(TimeSpan.TicksPerMinute - lPastMinute)
                Else
                    dDate = dDate.AddTicks(-lPastMinute)
                End If
            End If
        End If

        Return dDate
    End Function

    ''' <summary>
    ''' Get hostings
    ''' </summary>
    Public Function GetHostings(strUser As String, strPassWord As String) As List(Of Data.InfoHosting)
        ' The XML-RPC call returns Nothing on failure, so an empty list replaces it and the
        ' registry-stored hostings are still appended.
        Dim lsHosts As List(Of Data.InfoHosting) = XmlRpc.XmlRpc.GetHostings(strUser, strPassWord)

        If lsHosts Is Nothing Then
            lsHosts = New List(Of Data.InfoHosting)
        End If

        For Each ih As Data.InfoHosting In GetHostingsNotUser()
            lsHosts.Add(ih)
        Next

        Return lsHosts
    End Function

    Public Function GetHostingsNotUser() As List(Of Data.InfoHosting)
        Dim lsResult As New List(Of Data.InfoHosting)

        Try
            ' Each subkey under the per-user key is named after a host and holds the encrypted
            ' User and Password plus the Protocol name written by SaveHostingNotUser.
            Dim RegVar As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(k_Registry & GetCurrentNameUser, False)

            If RegVar IsNot Nothing Then
                For i As Integer = 0 To RegVar.GetSubKeyNames.Length - 1
                    Dim RegVarAux As Microsoft.Win32.RegistryKey = RegVar.OpenSubKey(RegVar.GetSubKeyNames(i), False)
                    If RegVarAux Is Nothing Then
                        Continue For
                    End If

                    'asignamos valores
                    Dim InfoAux As New Data.InfoHosting(Desencripta(RegVarAux.GetValue("User")), Desencripta(RegVarAux.GetValue("Password")), RegVar.GetSubKeyNames(i),
                                                        [Enum].Parse(GetType(Data.InfoHosting.ProtocolType), CStr(RegVarAux.GetValue("Protocol", Data.InfoHosting.ProtocolType.Unknown))))


                    ' A missing Protocol value yields Unknown. Entries that come out as Unknown
                    ' are left out, and so are entries with FTPDH, the protocol GetHostings
                    ' assigns to every XML-RPC entry.
                    If InfoAux.Protocol <> Data.InfoHosting.ProtocolType.FTPDH And InfoAux.Protocol <> Data.InfoHosting.ProtocolType.Unknown Then
                        lsResult.Add(InfoAux)
                    End If
                    RegVarAux.Close()
                Next
                RegVar.Close()
            End If
        Catch ex As Exception

        End Try

        ' Any exception ends the scan, and the hostings gathered before it are returned.
        Return lsResult
    End Function

    Public Sub SaveHostingNotUser(strHost As String, strUser As String, strPwd As String, eProtocol As Data.InfoHosting.ProtocolType)
        Try
            ' Opening for write first and creating only when the key is absent lets a second save
            ' for the same host overwrite its values.
            Dim Regroot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(k_Registry & GetCurrentNameUser & "\" & strHost, True)
            If Regroot Is Nothing Then
                Regroot = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(k_Registry & GetCurrentNameUser & "\" & strHost, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If

            Regroot.SetValue("User", Encripta(strUser))
            Regroot.SetValue("Password", Encripta(strPwd))
            ' The protocol is saved as its enum name so GetHostingsNotUser can turn it back with
            ' Enum.Parse.
            Regroot.SetValue("Protocol", [Enum].GetName(GetType(Data.InfoHosting.ProtocolType), eProtocol))

            Regroot.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub DelHostingNotUser(strHost As String)
        Try
            Dim Regroot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
            ' DeleteSubKey throws if the host key does not exist or has subkeys of its own; the
            ' error is only written to the console.
            Regroot.DeleteSubKey(k_Registry & GetCurrentNameUser & "\" & strHost)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Public Function GetValidTaskName(str As String) As String
        For i As Integer = 0 To NotValidChars.Length - 1
            ' Replacing with Nothing removes the character, so "a/b:c" becomes "abc". A name made
            ' only of such characters becomes empty.
            str = str.Replace(NotValidChars(i), Nothing)
        Next

        Return str
    End Function

    ''' <summary>
    ''' Verifica si el archivo debe ser excluido del proceso de Copia/Sincroniza acorde con las 
    ''' opciones programadas para la tarea actual
    ''' El archivo será excluido de sincronizar si:
    '''   - Tiene atributo de Oculto y Tk.ExcludeHidenFiles=True
    '''   - Tiene atributo de Sistema y Tk.ExcludeSystemFiles=True
    '''   - Es un acceso directo y Tk.ExcludeLinksFiles=True
    '''   - Tiene la extensión almacenada en tarea (Tk.ExludeFiles)
    ''' </summary>
    Public Function ExcludeFileByTask(fiFile As System.IO.FileInfo, tk As Data.Task) As Boolean
        Dim bResult As Boolean = False
        Dim strMsg As String = Nothing
        ' Attributes.ToString yields comma-separated flag names such as "Hidden, Archive", so each
        ' name is trimmed and compared by name.
        Dim arrAttributes As String() = fiFile.Attributes.ToString.Split(",")

        'Excluir por atributos....
        For Each strAttribute As String In arrAttributes
            strAttribute = strAttribute.Trim

            If strAttribute = IO.FileAttributes.Hidden.ToString AndAlso tk.ExcludeHidenFiles Then
                bResult = True
                strMsg &= vbTab & "... EXCLUIDO POR OCULTO"
            ElseIf strAttribute = IO.FileAttributes.System.ToString AndAlso tk.ExcludeSystemFiles Then
                bResult = True
                strMsg &= vbTab & "... EXCLUIDO POR SISTEMA"
            ElseIf strAttribute = IO.FileAttributes.ReparsePoint.ToString OrElse fiFile.Extension.ToLower = ".lnk" Then
                If tk.ExcludeLinksFiles Then
                    bResult = True
                    strMsg &= vbTab & "... EXCLUIDO POR ACCESO DIRECTO"
                End If
            End If
        Next


        ' Extensions are checked only when no attribute rule has already excluded the file.
        If Not bResult Then
            'Excluir por extenciones...
            Dim strFileExt As String = fiFile.Extension.Replace(".", Nothing)
            ' ExludeFiles is a pipe-separated list of extensions without dots, and appending ""
            ' turns Nothing into an empty list. With "tmp|bak", a file named x.BAK matches because
            ' both sides are lowercased.
            For Each strExcludeItem As String In (tk.ExludeFiles & "").Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
                If strExcludeItem.ToLower = strFileExt.ToLower Then
                    bResult = True
                    strMsg &= vbTab & "... EXCLUIDO POR EXTENSIÓN"
                End If
            Next

        End If

        ' Only excluded files are logged, with one reason appended for each rule that matched.
        If strMsg <> Nothing Then
            Console.WriteLine(fiFile.Name & ": " & fiFile.Attributes.ToString & vbTab & "- " & fiFile.Extension & strMsg)
        End If

        Return bResult
    End Function
End Module

End Namespace
