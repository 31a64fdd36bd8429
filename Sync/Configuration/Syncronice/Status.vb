' Keeps, for each synced folder, the remote and local times of its files in SyncStatus.txt under
' the user's configuration folder. A line holds a folder name, then '#' and one or more entries,
' each written by SyncronizedFile.ToString as name|remote|local. GetSincronization parses every
' line for a folder into a dictionary keyed by file name. SaveSincronization rewrites the whole
' file, replacing that folder's lines with one line per entry.
Imports Sync.Utils.Utils

Namespace Configuration.Syncronice
    Public Class SyncronizedFile
        Private strFile As String
        Private dtRemote As Date
        Private dtLocal As Date
        ''' <summary>
        ''' Neither the constructors nor ToString carry the status, so an entry read back from the
        ''' file is PendingReview again.
        ''' </summary>
        Private eStatus As ReviewStatus = ReviewStatus.PendingReview

        Private Const K_Separator As String = "|"

        Public ReadOnly Property Name As String
            Get
                Return strFile
            End Get
        End Property
        Public Property Remote As Date
            Get
                Return dtRemote
            End Get
            Set(value As Date)
                dtRemote = value
            End Set
        End Property
        Public Property Local As Date
            Get
                Return dtLocal
            End Get
            Set(value As Date)
                dtLocal = value
            End Set
        End Property
        Public Property Status As ReviewStatus
            Get
                Return eStatus
            End Get
            Set(value As ReviewStatus)
                eStatus = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Splits a name|remote|local field; fewer than three parts, or a date that Date.Parse
        ''' cannot read in the current culture, throws. ToString formats in that same culture.
        ''' </summary>
        Public Sub New(strFullField As String)
            Dim arrValues() As String = strFullField.Split(K_Separator)

            strFile = arrValues(0)
            dtRemote = Date.Parse(arrValues(1))
            dtLocal = Date.Parse(arrValues(2))
        End Sub
        Public Sub New(strNewFile As String, dtNewRemote As Date, dtNewLocal As Date)
            strFile = strNewFile
            dtRemote = dtNewRemote
            dtLocal = dtNewLocal
        End Sub

        Public Overrides Function ToString() As String
            ' Dates and times are written with the current culture's short date and long time
            ' patterns, so fractions of a second are not kept and a reloaded time can be up to a
            ' second earlier.
            Return strFile & K_Separator & dtRemote.ToShortDateString & " " & dtRemote.ToLongTimeString & K_Separator & dtLocal.ToShortDateString & " " & dtLocal.ToLongTimeString
        End Function
    End Class
    Public Module Status
        Friend ReadOnly Property PathFileSincronization As String
            Get
                Return GetConfigurationUserPath() & "\SyncStatus.txt"
            End Get
        End Property

        ''' <summary>
        ''' File.Delete does not throw when the file is absent.
        ''' </summary>
        Public Sub DeleteSincronization()
            System.IO.File.Delete(PathFileSincronization)
        End Sub
        ''' <summary>
        ''' The folder must equal the text before the first '#' exactly. If no file or no line
        ''' matches, the dictionary is empty. The same file name appearing twice for one folder
        ''' makes Dictionary.Add throw.
        ''' </summary>
        Public Function GetSincronization(strFolder As String) As Dictionary(Of String, SyncronizedFile)
            Dim dict As New Dictionary(Of String, SyncronizedFile)
            Dim arrValues() As String

            If System.IO.File.Exists(PathFileSincronization) Then
                For Each strLine As String In System.IO.File.ReadAllLines(PathFileSincronization)
                    arrValues = strLine.Split("#")
                    If arrValues(0) = strFolder Then
                        For iCount As Integer = 1 To UBound(arrValues)
                            Dim syncfile As New SyncronizedFile(arrValues(iCount))
                            dict.Add(syncfile.Name, syncfile)
                        Next
                    End If
                Next
            End If

            Return dict
        End Function
        ''' <summary>
        ''' Example: a file with lines X#a and Y#b, saved for X with entries c and d, becomes Y#b,
        ''' X#c, X#d. An empty list removes the folder's lines entirely.
        ''' </summary>
        Public Sub SaveSincronization(strFolder As String, lsFiles As List(Of SyncronizedFile))
            Dim strSave As String = Nothing
            If System.IO.File.Exists(PathFileSincronization) Then
                For Each strLine As String In System.IO.File.ReadAllLines(PathFileSincronization)
                    If Not strLine.StartsWith(strFolder & "#") Then
                        strSave &= strLine & vbCrLf
                    End If
                Next
            End If

            For Each syncFile As SyncronizedFile In lsFiles
                strSave &= strFolder & "#" & syncFile.ToString & vbCrLf
            Next

            System.IO.File.WriteAllText(PathFileSincronization, strSave)
        End Sub
    End Module
End Namespace
