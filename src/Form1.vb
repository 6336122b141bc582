Public Class Form1
    Private AppPath As String
    Private Const AppFile = "comdlgs.dat"
    Private Const SelectedFiles = "comdlgf.dat"
    Private TagTags As String

    ' Names of Comdlg tags
    Private tagType As String
    Private tagFileName As String
    Private tagFilter As String
    Private tagFlags As String
    Private tagTitle As String


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fileNames As String
        Dim n, i As Integer
        Dim writer As System.IO.StreamWriter
        Dim arr() As String
        Dim quotedValue As String
        Dim tag As String
        Dim value As String
        Dim tagText As String

        AppPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MD5 File Hasher\"
        Me.Visible = False
        ShowInTaskbar = False

        If Not System.IO.File.Exists(AppPath & AppFile) Then
            End
        End If

        ' The old result is removed first, so no stale result remains if this run fails.
        If System.IO.File.Exists(AppPath & SelectedFiles) Then Kill(AppPath & SelectedFiles)

        'Read the data file
        tagText = System.IO.File.ReadAllText(AppPath & AppFile, System.Text.Encoding.UTF7)

        tagType = "open"
        tagFileName = ""
        tagFilter = ""
        tagFlags = ""
        tagTitle = "Öffnen"

        arr = Split(tagText, vbNewLine)
        For i = 0 To UBound(arr)
            If arr(i).Length > 3 Then
                n = InStr(LCase(arr(i)), "=")
                If n > 0 Then
                    ' Assumes lines shaped like title = "Save": one character before the = and
                    ' space plus quote after it are dropped. For that 14-character line n is 7,
                    ' tag is "title", quotedValue is the 5 characters Save" and value is Save. An = in
                    ' the first column or an empty value throws.
                    tag = Strings.Left(LCase(arr(i)), n - 2)
                    quotedValue = Strings.Right(arr(i), arr(i).Length - n - 2)
                    value = Strings.Left(quotedValue, quotedValue.Length - 1)
                    Select Case tag
                        Case "type"
                            tagType = value
                        Case "filename"
                            tagFileName = value
                        Case "filter"
                            tagFilter = value
                        Case "flags"
                            tagFlags = value
                        Case "title"
                            tagTitle = value
                    End Select
                End If
            End If
        Next
        arr = Nothing

        ' Type values are case-sensitive; any other type leaves fileNames empty, so an empty
        ' line is written.
        Select Case tagType
            Case "open"
                fileNames = GetFileNames(OpenFileDialog1)
            Case "save"
                ' Clearing the flags keeps GetFileNames from setting Multiselect on the save
                ' dialog through late binding.
                tagFlags = ""
                fileNames = GetFileNames(SaveFileDialog1)
        End Select

        writer = New System.IO.StreamWriter(AppPath & SelectedFiles, False)
        writer.WriteLine(fileNames)
        writer.Close()

        End

    End Sub


    Private Function GetFileNames(ByRef dlg As Object) As String
        Dim result As String
        Dim i As Object
        Dim n As Long


        With dlg
            .Title = tagTitle 'Title
            .FileName = tagFileName 'InitialDir & FileName
            ' Multiselect is turned on only when the flags match this exact string.
            If tagFlags = "1577472" Then .Multiselect = True
            .Filter = tagFilter
            n = .ShowDialog
            For i = 0 To .FileNames.Length - 1
                result = result & .FileNames(i) & vbNewLine
            Next
            ' On any result other than OK the collected names are discarded.
            If n <> DialogResult.OK Then
                result = ""
            End If
        End With
        Return result
    End Function



End Class
