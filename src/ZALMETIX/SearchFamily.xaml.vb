' Shows a WPF window for browsing a catalogue of family files listed in a settings file next to
' the add-in, and returns the files the user picks through LoadFiles. The constructor reads that
' file into parallel lists: one entry per file, plus one per folder with the index of its first
' file. ShowResults fills the folder list from the folder filter. Selecting folders narrows the
' file list, which the name filter then searches and shows with thumbnails. The Load button copies
' the selected file paths into LoadFiles and closes the window, while the Close button leaves that
' list empty.
Imports Autodesk.Revit.UI
Imports System.Windows
Imports System.Windows.Controls
Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Imaging.BitmapFrame
Imports System.Reflection
Imports System.Threading

Namespace ZALMETIX
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)> _
Public Partial Class SearchFamily
    Inherits Window
    ''' <summary>
    ''' Builds the settings path inside the add-in folder, so the constructor and both resize
    ''' handlers read the same file.
    ''' </summary>
    Public Shared Function GetSettingFilePath() As String
        Dim sSettingFile As String = AddInFolder
        ' Trimming a trailing backslash first means the appended name never yields a doubled
        ' separator.
        sSettingFile = sSettingFile.TrimEnd("\"c)
        sSettingFile &= "\ZALMETIX2016_Setting.txt"
        Return sSettingFile
    End Function
    ''' <summary>
    ''' Exposes the same list instance that LoadBtn_Click fills and CloseBtn_Click clears, so the
    ''' caller should read it after the window closes.
    ''' </summary>
    Public ReadOnly Property LoadFiles() As List(Of String)
        Get
            Return m_lstLoadFiles
        End Get
    End Property
    Private m_rvtApp As UIApplication
    Private m_rvtDoc As UIDocument
    Private m_rootPath As String
    ''' <summary>
    ''' Distinct relative directories, one per folder group, in settings-file order; the position in
    ''' this list is the folder index used by MyFolder.index and m_lstSelectPath.
    ''' </summary>
    Private m_lstFilePaths As List(Of String)
    ''' <summary>
    ''' Full paths, one per file line, with the same index as m_lstNameShort.
    ''' </summary>
    Private m_lstFileNames As List(Of String)
    Private m_lstNameShort As List(Of String)
    ''' <summary>
    ''' Indices of the folders selected in listFolder, kept sorted by listFolder_SelectionChanged.
    ''' </summary>
    Private m_lstSelectPath As List(Of Integer)
    ''' <summary>
    ''' For each folder index, the index of its first file in m_lstFileNames; a folder's files run
    ''' up to the next folder's start, or to the end for the last folder.
    ''' </summary>
    Private m_lstPathIndex As List(Of Integer)
    Private thumbCreator As ThumbnailCreator

    Private m_lstLoadFiles As List(Of String)
    ''' <summary>
    ''' The settings file is looked up in the directory of this location.
    ''' </summary>
    Private Shared AddInPath As String = System.Reflection.Assembly.GetCallingAssembly.Location
    Private Shared AddInFolder As String = Path.GetDirectoryName(AddInPath)
    ''' <summary>
    ''' Thumbnail edge in pixels; being Shared, a size chosen with the resize buttons carries over
    ''' to later windows in the same process.
    ''' </summary>
    Private Shared m_nSize As Integer = 128

    ''' <summary>
    ''' Loads the catalogue and shows every folder; when the settings file is missing, all lists
    ''' stay empty and nothing is shown.
    ''' </summary>
    Public Sub New(ByVal rvtApp As UIApplication)
        InitializeComponent()
        m_rvtApp = rvtApp
        m_rvtDoc = rvtApp.ActiveUIDocument

        m_rootPath = ""
        m_lstFilePaths = New List(Of String)()
        m_lstFileNames = New List(Of String)()
        m_lstNameShort = New List(Of String)()
        m_lstLoadFiles = New List(Of String)()
        m_lstSelectPath = New List(Of Integer)()
        m_lstPathIndex = New List(Of Integer)()

        thumbCreator = New ThumbnailCreator(m_nSize, m_nSize)
        Dim sSettingFile As String = GetSettingFilePath()
        ' The first line is the root path, and each later line is a file path relative to it.
        If (IO.File.Exists(sSettingFile)) Then
            Dim reader As StreamReader = File.OpenText(sSettingFile)
            If (reader IsNot Nothing) Then
                m_rootPath = reader.ReadLine()
                Dim sPrev As String = ""
                Dim nIndex As Integer = 0
                Dim sline As String = reader.ReadLine()
                While (sline IsNot Nothing)
                    ' Lines are grouped by comparing with the previous line's directory only, so
                    ' files of one directory must be adjacent; otherwise that directory appears as
                    ' several folders. For example "Steel\A.rfa", "Steel\B.rfa", "Wood\C.rfa"
                    ' gives folders Steel (start 0) and Wood (start 2).
                    Dim sPath As String = Path.GetDirectoryName(sline)
                    If (sPath <> sPrev) Then
                        m_lstFilePaths.Add(sPath)
                        sPrev = sPath
                        m_lstPathIndex.Add(nIndex)
                    End If
                    ' Plain string concatenation, so the root line must end with a separator for
                    ' the full paths to be valid.
                    sline = m_rootPath + sline
                    m_lstFileNames.Add(sline)
                    m_lstNameShort.Add(Path.GetFileNameWithoutExtension(sline))
                    nIndex += 1
                    sline = reader.ReadLine()
                End While
                reader.Close()
            End If
            ' Only the folder list is filled here; the file list stays empty until a folder is
            ' selected.
            ShowResults(True)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty key, which ShowResults treats as "no matches" for an AND term
    ''' and as "no change" for an OR term.
    ''' </summary>
    Private Function SearchIndices(strFilter As String, bFolder As Boolean) As HashSet(Of Integer)
        Dim results As HashSet(Of Integer) = Nothing
        findResult(strFilter, results, bFolder)
        Return results
    End Function

    Private Sub findResult(name As String, ByRef results As HashSet(Of Integer), bFolder As Boolean)
        results = Nothing
        If name Is Nothing OrElse name.Length = 0 Then
            Return
        End If
        ' Matching is a case-insensitive substring test.
        name = name.ToLower()
        results = New HashSet(Of Integer)()
        ' In folder mode every folder is searched; in file mode only files of the selected folders
        ' are, so a name search never reaches unselected folders.
        If (bFolder) Then
            Dim i As Integer = 0
            While (i < m_lstFilePaths.Count)
                Dim str As String = m_lstFilePaths(i).ToLower()
                If str.IndexOf(name) <> -1 Then
                    results.Add(i)
                End If
                i += 1
            End While
        Else
            Dim lstIndex As List(Of Integer) = GetSelectFileNames()
            For Each index As Integer In lstIndex
                Dim str As String = m_lstNameShort(index).ToLower()
                If str.IndexOf(name) <> -1 Then
                    results.Add(index)
                End If
            Next index
        End If
    End Sub

    ''' <summary>
    ''' SelectAll raises listFolder_SelectionChanged, which refreshes the file list.
    ''' </summary>
    Private Sub FoldAllBtn_Click(sender As Object, e As RoutedEventArgs)
        listFolder.SelectAll()
    End Sub

    ''' <summary>
    ''' Setting textBoxFolder.Text from the category buttons also lands here, so those buttons
    ''' refilter the folders.
    ''' </summary>
    Private Sub textBoxFolder_TextChanged(sender As Object, e As TextChangedEventArgs)
        ShowResults(True)
    End Sub

    Private Sub textBoxName_TextChanged(sender As Object, e As TextChangedEventArgs)
        ShowResults(False)
    End Sub

    ''' <summary>
    ''' Rebuilds the selected folder indices from the list and refreshes the files, applying the
    ''' current name filter.
    ''' </summary>
    Private Sub listFolder_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        m_lstSelectPath.Clear()
        For Each folder As MyFolder In listFolder.SelectedItems
            If folder Is Nothing Then
                Continue For
            End If

            m_lstSelectPath.Add(folder.index)
        Next
        ' Sorting makes GetSelectFileNames emit file indices in ascending folder order.
        m_lstSelectPath.Sort()
        ShowResults(False)
    End Sub


    ''' <summary>
    ''' Splits a filter on &amp; and | into trimmed keys and, for each key, whether it is combined
    ''' by AND; lstOps starts with False so the first key is always a union. For "a &amp; b | c" it
    ''' gives keys [a, b, c] and ops [False, True, False], which ShowResults evaluates left to right
    ''' as ((a) AND b) OR c.
    ''' </summary>
    Private Sub GetKeyAndOps(strFilter As String, ByRef lstOps As List(Of Boolean), ByRef lstKeys As List(Of String))
        lstOps.Add(False)
        Dim charArr As Char() = {"&"c, "|"c}
        Dim index As Integer = strFilter.IndexOfAny(charArr)
        While index <> -1
            Dim str As String = strFilter.Substring(0, index)
            If str.Length <> 0 Then
                ' The op recorded here belongs to the next key, because it is the separator that
                ' follows the current one.
                lstOps.Add(strFilter(index) = "&"c)
                str = str.Trim()
                lstKeys.Add(str)
            End If
            ' Stripping further separators and spaces means that in a run such as "&|" only the
            ' first separator counts; a leading separator adds no key.
            strFilter = strFilter.Substring(index + 1).TrimStart("&"c, "|"c, " "c)
            index = strFilter.IndexOfAny(charArr)
        End While
        strFilter = strFilter.Trim()
        If strFilter.Length <> 0 Then
            lstKeys.Add(strFilter)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the folder list (bFolder True) or the file list (False) from the matching text
    ''' box.
    ''' </summary>
    Private Sub ShowResults(bFolder As Boolean)
        Dim text As String
        If bFolder Then
            text = textBoxFolder.Text
        Else
            text = textBoxName.Text
        End If

        If text Is Nothing Then
            text = ""
        End If
        text = text.Trim()
        Dim results As New HashSet(Of Integer)()

        ' An empty filter shows everything in scope: all folders, or all files of the selected
        ' folders.
        If text = "" Then
            If bFolder Then
                Dim numFolders As Integer = m_lstFilePaths.Count
                Dim index As Integer = 0
                While index < numFolders
                    results.Add(index)
                    index += 1
                End While
            Else
                Dim lstIndex As List(Of Integer) = GetSelectFileNames()
                For Each index As Integer In lstIndex
                    results.Add(index)
                Next
            End If

        Else
            Dim lstKey As New List(Of String)()
            Dim lstOps As New List(Of Boolean)()

            ' lstOps always holds at least as many entries as lstKey, so lstOps(i) below stays in
            ' range.
            GetKeyAndOps(text, lstOps, lstKey)
            Dim cntKeys As Integer = lstKey.Count
            Dim i As Integer = 0

            While i < cntKeys
                Dim rets As HashSet(Of Integer) = SearchIndices(lstKey(i), bFolder)

                If lstOps(i) Then
                    If rets IsNot Nothing Then
                        results.IntersectWith(rets)
                    Else
                        ' An AND with a key that yields Nothing empties the result.
                        results.Clear()
                    End If
                Else
                    If rets IsNot Nothing Then
                        results.UnionWith(rets)
                    End If
                End If

                i += 1
            End While
        End If

        If (bFolder) Then
            ' Rebinding the folders drops the previous selection, so the stored selection is
            ' cleared to match.
            m_lstSelectPath.Clear()
            If results IsNot Nothing Then
                listFolder.DataContext = Nothing
                listFolder.DataContext = From index In results
                                         Select New MyFolder With {.path = m_lstFilePaths(index), .index = index}
            End If
        Else
            If results IsNot Nothing Then
                listFileView.DataContext = Nothing
                ' The query is deferred, so a thumbnail is read for each file when the list
                ' enumerates it.
                listFileView.DataContext = From index In results
                                           Select New MyFile With {.name = m_lstNameShort(index), .path = m_lstFileNames(index), .image = ExtractRevitImage(m_lstFileNames(index))}
            End If
        End If

    End Sub

    ''' <summary>
    ''' Expands the selected folder indices into file indices using the folder start table. For
    ''' example, with starts [0, 3, 5] and 7 files, selecting folders 1 and 2 gives 3, 4, 5, 6.
    ''' </summary>
    Private Function GetSelectFileNames() As List(Of Integer)
        Dim lstIdx As New List(Of Integer)()
        Dim cntPaths As Integer = m_lstFilePaths.Count
        Dim cntSelect As Integer = m_lstSelectPath.Count

        For i As Integer = 0 To cntSelect - 1
            Dim nSelect As Integer = m_lstSelectPath(i)
            ' Every folder except the last ends where the next folder starts; the last runs to the
            ' end of the file list.
            If (nSelect < cntPaths - 1) Then
                Dim nStart As Integer = m_lstPathIndex(nSelect)
                While nStart < m_lstPathIndex(nSelect + 1)
                    lstIdx.Add(nStart)
                    nStart += 1
                End While
            Else
                Dim nStart As Integer = m_lstPathIndex(nSelect)
                While nStart < m_lstFileNames.Count
                    lstIdx.Add(nStart)
                    nStart += 1
                End While
            End If
        Next
        Return lstIdx
    End Function

    ''' <summary>
    ''' Frees the GDI bitmap handle returned by Bitmap.GetHbitmap, which the garbage collector does
    ''' not release.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("gdi32.dll")>
    Private Shared Function DeleteObject(ByVal hObject As System.IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Any failure while reading the thumbnail falls back to the bundled icon for the current size.
    ''' The GDI bitmap and the drawing bitmap are freed once the image source is made from them.
    ''' </summary>
    Private Function ExtractRevitImage(ByVal path As String) As System.Windows.Media.ImageSource
        Try
            Dim iconImg As System.Drawing.Bitmap = thumbCreator.GetThumbNail(path)
            ' GetHbitmap creates an unmanaged GDI copy that must be deleted after conversion.
            Dim hBitmap As System.IntPtr = iconImg.GetHbitmap
            Dim convertedBmp As System.Windows.Media.ImageSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, System.IntPtr.Zero, System.Windows.Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions)
            ' The converted image source no longer needs the handle, so it is deleted at once to
            ' avoid leaking a GDI object per thumbnail.
            DeleteObject(hBitmap)
            iconImg.Dispose()
            Return convertedBmp

        Catch ex As Exception
            Return GetEmbeddedImage()
        End Try
    End Function

    ''' <summary>
    ''' Picks the bundled icon by thumbnail size: Revit_S for 32, Revit_M for 64, Revit for any
    ''' other size. Returns Nothing when the resource stream is missing.
    ''' </summary>
    Private Function GetEmbeddedImage() As System.Windows.Media.Imaging.BitmapFrame
        Dim stream As System.IO.Stream
        Dim _assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        If m_nSize = 32 Then
            stream = _assembly.GetManifestResourceStream("ZALMETIX.Revit_S.png")
        ElseIf m_nSize = 64 Then
            stream = _assembly.GetManifestResourceStream("ZALMETIX.Revit_M.png")
        Else
            stream = _assembly.GetManifestResourceStream("ZALMETIX.Revit.png")
        End If
        If stream IsNot Nothing Then
            Dim decoder As System.Windows.Media.Imaging.PngBitmapDecoder = New System.Windows.Media.Imaging.PngBitmapDecoder(stream, System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat, System.Windows.Media.Imaging.BitmapCacheOption.Default)
            If decoder IsNot Nothing Then
                Return decoder.Frames(0)
            End If
            Return Nothing
        End If
        Return Nothing
    End Function

    Private Sub button1_Click(sender As Object, e As RoutedEventArgs)
        System.Windows.MessageBox.Show("Under Construction...")
    End Sub

    ''' <summary>
    ''' The category buttons only set the folder filter text; the TextChanged handler does the
    ''' refiltering.
    ''' </summary>
    Private Sub button2_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Steel"
    End Sub

    Private Sub button3_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Concrete"
    End Sub

    Private Sub button4_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Wood"
    End Sub

    Private Sub button5_Click(sender As Object, e As RoutedEventArgs)
        ' Clearing the filter shows all folders again.
        textBoxFolder.Text = ""
    End Sub

    Private Sub button6_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Framing"
    End Sub

    Private Sub button7_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Truss"
    End Sub

    Private Sub button12_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Detail"
    End Sub

    Private Sub button9_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Annotat"
    End Sub

    Private Sub button10_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Architect"
    End Sub

    Private Sub button11_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Site"
    End Sub

    Private Sub button8_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Misc"
    End Sub

    Private Sub button13_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Electrical"
    End Sub

    Private Sub button16_Click(sender As Object, e As RoutedEventArgs)
        textBoxFolder.Text = "Column"
    End Sub

    Private Sub checkBox1_Checked(sender As Object, e As RoutedEventArgs)
    End Sub


    Private Sub button14_Click(sender As Object, e As RoutedEventArgs)
        ' Switches to 256-pixel thumbnails, widens the window, and then reloads the catalogue
        ' exactly as the constructor does. Any current filters and selections are lost.
        Me.Width = 1256
        ' Being Shared, this size also applies to windows opened later.
        m_nSize = 256

        InitializeComponent()
        m_rootPath = ""
        m_lstFilePaths = New List(Of String)()
        m_lstFileNames = New List(Of String)()
        m_lstNameShort = New List(Of String)()
        m_lstLoadFiles = New List(Of String)()
        m_lstSelectPath = New List(Of Integer)()
        m_lstPathIndex = New List(Of Integer)()

        thumbCreator = New ThumbnailCreator(m_nSize, m_nSize)
        Dim sSettingFile As String = GetSettingFilePath()
        If (IO.File.Exists(sSettingFile)) Then
            Dim reader As StreamReader = File.OpenText(sSettingFile)
            If (reader IsNot Nothing) Then
                m_rootPath = reader.ReadLine()
                Dim sPrev As String = ""
                Dim nIndex As Integer = 0
                Dim sline As String = reader.ReadLine()
                While (sline IsNot Nothing)
                    Dim sPath As String = Path.GetDirectoryName(sline)
                    If (sPath <> sPrev) Then
                        m_lstFilePaths.Add(sPath)
                        sPrev = sPath
                        m_lstPathIndex.Add(nIndex)
                    End If
                    sline = m_rootPath + sline
                    m_lstFileNames.Add(sline)
                    m_lstNameShort.Add(Path.GetFileNameWithoutExtension(sline))
                    nIndex += 1
                    sline = reader.ReadLine()
                End While
                reader.Close()
            End If
            ShowResults(True)
        End If
    End Sub

    ''' <summary>
    ''' Returns to 128-pixel thumbnails at the narrower width, reloading the catalogue in the same
    ''' way as the constructor.
    ''' </summary>
    Private Sub button15_Click(sender As Object, e As RoutedEventArgs)
        Me.Width = 1056
        m_nSize = 128

        InitializeComponent()
        m_rootPath = ""
        m_lstFilePaths = New List(Of String)()
        m_lstFileNames = New List(Of String)()
        m_lstNameShort = New List(Of String)()
        m_lstLoadFiles = New List(Of String)()
        m_lstSelectPath = New List(Of Integer)()
        m_lstPathIndex = New List(Of Integer)()

        thumbCreator = New ThumbnailCreator(m_nSize, m_nSize)
        Dim sSettingFile As String = GetSettingFilePath()
        If (IO.File.Exists(sSettingFile)) Then
            Dim reader As StreamReader = File.OpenText(sSettingFile)
            If (reader IsNot Nothing) Then
                m_rootPath = reader.ReadLine()
                Dim sPrev As String = ""
                Dim nIndex As Integer = 0
                Dim sline As String = reader.ReadLine()
                While (sline IsNot Nothing)
                    Dim sPath As String = Path.GetDirectoryName(sline)
                    If (sPath <> sPrev) Then
                        m_lstFilePaths.Add(sPath)
                        sPrev = sPath
                        m_lstPathIndex.Add(nIndex)
                    End If
                    sline = m_rootPath + sline
                    m_lstFileNames.Add(sline)
                    m_lstNameShort.Add(Path.GetFileNameWithoutExtension(sline))
                    nIndex += 1
                    sline = reader.ReadLine()
                End While
                reader.Close()
            End If
            ShowResults(True)
        End If
    End Sub
    ''' <summary>
    ''' Stores the full paths of the selected files for the caller and then closes the window.
    ''' </summary>
    Private Sub LoadBtn_Click(sender As Object, e As RoutedEventArgs)
        m_lstLoadFiles.Clear()
        For Each selFile As MyFile In listFileView.SelectedItems
            m_lstLoadFiles.Add(selFile.path)
        Next
        Close()
    End Sub

    ''' <summary>
    ''' Clearing the list lets the caller tell a cancel from a load.
    ''' </summary>
    Private Sub CloseBtn_Click(sender As Object, e As RoutedEventArgs)
        m_lstLoadFiles.Clear()
        Me.Close()
    End Sub

    Private Sub FileNonBtn_Click(sender As Object, e As RoutedEventArgs)
        listFileView.UnselectAll()
    End Sub

    Private Sub FoldNonBtn_Click(sender As Object, e As RoutedEventArgs)
        listFolder.UnselectAll()
    End Sub

    Private Sub FileAllBtn_Click(sender As Object, e As RoutedEventArgs)
        listFileView.SelectAll()
    End Sub

End Class
End Namespace
