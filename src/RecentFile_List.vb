Option Strict Off
Option Explicit On
''' <summary>
''' Up to 9 recent files appear as menu items after a separator and are stored as File_1 to File_n.
''' Slot 1 is the newest.
''' </summary>
Public Class RecentFile_List
    Public Event Click(ByVal FileName As String)

    Private m_MaxCount As Byte     ' Dimensions maximalen Eintraege
    ''' <summary>
    ''' Index 0 holds no file; in the menu array it is the separator.
    ''' </summary>
    Private m_FileList(9) As String     ' Array definieren, um die Dateien zu speichern
    Private m_mnuItemFileList(9) As System.Windows.Forms.MenuItem
    Private m_Count As Integer
    Private m_Recent_File_List As String

    ''' <summary>
    ''' Anzahl der zuletzt benutzten Dateien,  max. = 9
    ''' </summary>
    Public Property MaxCount() As Byte
        Get
            MaxCount = m_MaxCount
        End Get
        Set(ByVal Value As Byte)
        End Set
    End Property

    ''' <value>Index</value>
    ''' <returns>Die Dateiliste als Menue-Item</returns>
    Default ReadOnly Property MnuItem(ByVal Index As Byte) As MenuItem
        Get
            ' Index 0 returns the separator; an index above 9 throws.
            MnuItem = m_mnuItemFileList(Index)
        End Get
    End Property

    ''' <summary>Dateiliste nach einem einzufügenden Menüitem durchführen, der die Datien aufnehmen kann
    ''' </summary>
    ''' <param name="MnuItem">MnuItem, Datei Menue</param>
    ''' <param name="InsertmnuItem">an dieser Position die Menuldateiliste einfügen</param>
    ''' <param name="MaxFiles">optional Anzahl an Dateien - max 9</param>
    ''' <param name="Recent_File_List">Name der Registy Settings</param>
    Public Sub New(ByRef MnuItem As System.Windows.Forms.MenuItem, ByRef InsertmnuItem As System.Windows.Forms.MenuItem, Optional ByVal MaxFiles As Byte = 5, Optional ByVal Recent_File_List As String = "Recent_File_List")
        Me.New(MnuItem, InsertmnuItem.Index + 1, MaxFiles, Recent_File_List)
    End Sub

    ''' <param name="MnuItem">Datei-Menue</param>
    ''' <param name="InsertItemIndex">Menuindex, der die Liste aufnimmt (Position Datei/Seite einrichten)</param>
    ''' <param name="MaxFiles">Anzahl an Dateien - max 9</param>
    ''' <param name="Recent_File_List">Parameter der Registry (infos)</param>
    Public Sub New(ByRef MnuItem As System.Windows.Forms.MenuItem, ByVal InsertItemIndex As Integer, Optional ByVal MaxFiles As Byte = 5, Optional ByVal Recent_File_List As String = "Recent_File_List")
        Dim i As Integer

        m_Recent_File_List = Recent_File_List

        m_MaxCount = MaxFiles
        ' Capped to the array slots 1 to 9. 0 keeps the list empty.
        If m_MaxCount > 9 Then m_MaxCount = 9

        ' Untermenüpunkte erzeugen
        m_mnuItemFileList(0) = New MenuItem("-")
        MnuItem.MenuItems.Add(InsertItemIndex, m_mnuItemFileList(0))
        ' All 9 items are always created; Load hides them, and only filled slots become visible.
        For i = 1 To m_mnuItemFileList.GetUpperBound(0)
            m_mnuItemFileList(i) = New MenuItem(i.ToString() & " File", AddressOf m_mnuItemFileList_Click)
            MnuItem.MenuItems.Add(InsertItemIndex + i, m_mnuItemFileList(i))
        Next i

        ' Zuletzt verwendete Dateien lesen
        Load()

    End Sub

    Private Sub m_mnuItemFileList_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Datei auslesen

        Dim i As Integer
        For i = 1 To m_mnuItemFileList.GetUpperBound(0)
            ' The sender is matched by reference, and the file in the same slot is raised.
            If m_mnuItemFileList(i) Is sender Then
                RaiseEvent Click(m_FileList(i))
                Exit For
            End If
        Next i

    End Sub

    Private Sub Load()

        Dim i As Integer
        Dim strFilename As String

        m_Count = 0

        For i = 0 To m_mnuItemFileList.GetUpperBound(0)
            m_mnuItemFileList(i).Visible = False
        Next

        ' Read from the last slot so that Add, which pushes onto slot 1, leaves File_1 on top
        ' again. Empty values are skipped.
        For i = m_MaxCount To 1 Step -1

            strFilename = CStr(Setting.GetValue(m_Recent_File_List, "File_" & i, ""))

            ' Wenn eine Datei eingetragen ist, dann zur Liste dazufügen
            ' Reihenfolge von hinten aus bearbeiten
            If strFilename <> "" Then
                Add(strFilename)
            End If
        Next

    End Sub

    Public Sub Add(ByVal FileName As String)

        Dim i As Integer
        Dim Found_i As Integer

        ' Ist überhaupt eine Datei angegeben?
        If FileName = "" Then Exit Sub

        Found_i = 0
        ' Ist Datei schon in Liste enthalten? -> an oberste Position verschieben
        For i = 1 To m_MaxCount
            If m_FileList(i) <> "" Then
                ' Matching ignores case.
                If FileName.ToUpper = m_FileList(i).ToUpper Then Found_i = i
            End If
        Next i

        If Found_i = 0 _
          Then
            ' neu:
            If m_Count = 0 And m_MaxCount > 0 Then
                ' The first entry shows the separator and slot 1; later slots are shown by the
                ' shift loop.
                m_mnuItemFileList(0).Visible = True
                m_mnuItemFileList(1).Visible = True
            End If
            If m_Count < m_MaxCount Then m_Count = m_Count + 1
            ' The count grows up to MaxCount; when full, the oldest slot is overwritten by the one
            ' above it.
            For i = m_Count To 2 Step -1

                m_FileList(i) = m_FileList(i - 1)
                ' "&" makes the digit the menu access key.
                m_mnuItemFileList(i).Text = "&" & i & " " & MaxDirLen(m_FileList(i), 50)
                m_mnuItemFileList(i).Visible = True
            Next i
        Else
            ' an oberste Stelle?
            For i = Found_i To 2 Step -1
                m_FileList(i) = m_FileList(i - 1)
                m_mnuItemFileList(i).Text = "&" & i & " " & MaxDirLen(m_FileList(i), 50)
            Next i
        End If

        ' Wenn m_MaxCount <> 0, dann neue Datei als ersten Eintrag hinzufügen
        If m_MaxCount > 0 Then
            m_FileList(1) = FileName
            m_mnuItemFileList(1).Text = "&" & 1 & " " & MaxDirLen(m_FileList(1), 50)
        End If

    End Sub

    Private Function MaxDirLen(ByVal Pfad As String, ByVal MaxSize As Byte) As String

        Dim i As Integer
        Dim Str As String
        Dim Temp As String
        Dim Pos As Integer
        Dim Temparray() As String


        MaxDirLen = Pfad

        If Pfad.Length <= MaxSize _
          Then
        Else

            ' Keeps the first part, "\...\" and the file name, then inserts folders from the end
            ' while they fit. With MaxSize 18, "C:\a\bbbb\cc\file.txt" becomes
            ' "C:\...\cc\file.txt".
            Temparray = Pfad.Split("\"c)

            Str = Temparray(0) & "\" & "..." & "\"
            Pos = Str.Length
            Temp = Str & Temparray(Temparray.GetUpperBound(0))

            For i = Temparray.GetUpperBound(0) - 1 To 1 Step -1
                If Temp.Length + Temparray(i).Length + 1 <= MaxSize Then
                    Temp = Temp.Insert(Pos, Temparray(i) & "\")
                Else
                    Exit For
                End If
            Next i
            ' If even that is too long, it is cut to MaxSize - 3 characters plus "...".
            If Temp.Length > MaxSize Then Temp = Temp.Substring(0, MaxSize - 3) & "..."
            MaxDirLen = Temp

        End If

    End Function

    Public Sub Save()
        Dim i As Byte

        ' Every slot from 1 to MaxCount is written, filled or not.
        For i = 1 To m_MaxCount
            Setting.SetValue(m_Recent_File_List, "File_" & i, m_FileList(i))
        Next i
    End Sub
End Class
