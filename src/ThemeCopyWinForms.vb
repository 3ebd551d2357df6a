''' <summary>
''' On load, copies a folder named "Theme" into the Theme folder of the installed application under
''' Program Files, then closes the form and exits. FindThemeDirectory looks for "Theme" at the root
''' of each logical drive and then on the desktop. It returns the folder that holds it, or the
''' string "error" when there is none. In that case the user is sent round a folder browser loop
''' until they pick a path containing "Theme" or cancel. CopyDirectory then copies the whole tree,
''' creating destination folders as needed.
''' </summary>
Public Class ThemeCopyWinForms


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Instantiate FolderBrowserDialog
        Dim fBrowse As FolderBrowserDialog = New FolderBrowserDialog
        'Declare variable
        Dim sourcePath As String
        'Variable string to hold the path to the destination folder
        Dim installPath As String = ""
        ' The 64-bit folder is used when it exists; otherwise the 32-bit path is chosen without
        ' checking it, and CopyDirectory creates it if it is missing.
        If System.IO.Directory.Exists(My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Portable Hygrometer\Portable Hygrometer Application Software (64-bit)") = True Then
            installPath = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Portable Hygrometer\Portable Hygrometer Application Software (64-bit)" & "\Theme"
        Else
            installPath = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Portable Hygrometer\Portable Hygrometer Application Software (32-bit)" & "\Theme"
        End If
        'Initialise the sourcePath variable
        sourcePath = FindThemeDirectory()

        ' FindThemeDirectory returns the folder that holds "Theme", not "Theme" itself, so the
        ' else branch joins "Theme" onto it. The string "error" means it was not found.
        If sourcePath = "error" Then
            MsgBox("An additional folder is required to complete the installation " & vbCr & _
                   "of the Application Sotfware, but it could not be found on the" & vbCr & _
                   "installation media or Windows desktop." & vbCr & vbCr & _
                   "Click OK below and then use the following folder browser window to locate a folder named 'Theme'" & vbCr & vbCr & _
                   "Note: This is a one time action. You will not be asked to do this again.", vbExclamation, "Missing folder")
            ' The loop repeats until a matching path has been copied or the user cancels.
            Do
                'Set properties of the FolderBrowserDialog
                fBrowse.ShowNewFolderButton = False
                fBrowse.Description = "Application Software - locate and select the 'Theme' folder"
                fBrowse.ShowDialog()

                ' Copy the contents of the selected 'Theme' folder to the new location.
                If InStr(fBrowse.SelectedPath, "Theme") Then
                    CopyDirectory(fBrowse.SelectedPath, installPath)
                    ' Exit Loop.
                    Exit Do
                Else
                    Dim ResultRecall As MsgBoxResult
                    ResultRecall = _
                    MsgBox("'Theme' folder not selected!" & vbCr & _
                       "Installation cannot complete without it." & vbCr & vbCr & _
                       "Click OK to try again or CANCEL to quit installation.", _
                       vbOKCancel + vbCritical + vbDefaultButton1, _
                           "Application Software - folder not found")
                    ' Only Cancel is handled; OK falls out of the Select and the loop reopens the
                    ' browser.
                    Select Case ResultRecall

                        Case vbCancel

                            ' Exit Sub leaves before any copying, so nothing is written to
                            ' installPath.
                            Application.Exit()
                            Me.Dispose()
                            Exit Sub
                    End Select
                End If
            Loop
        Else
            ' Copy the contents of the found 'Theme' folder to the new location.
            CopyDirectory(System.IO.Path.Combine(sourcePath, "Theme"), installPath)
        End If


        'Tidy up and exit app
        Me.Dispose()
        Application.Exit()

    End Sub
    Private Function ListAllDrives() As String()
        Return System.IO.Directory.GetLogicalDrives()
    End Function

    Private Function FindThemeDirectory() As String
        Dim allDrives() As String = ListAllDrives()
        For Each drive As String In allDrives
            ' Roots from GetLogicalDrives end in a backslash, e.g. "D:\", giving "D:\Theme". The
            ' first drive in the returned order that matches wins, and the desktop is checked only
            ' if no drive has the folder.
            If System.IO.Directory.Exists(drive & "Theme") = True Then
                Return drive
            End If
        Next
        If System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\Theme") = True Then
            Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        Else
            Return "error"
        End If
    End Function

    ''' <summary>
    ''' Recursively mirrors sourcePath under destPath. Each subfolder keeps its own name under the
    ''' matching destination folder.
    ''' </summary>
    Private Sub CopyDirectory(ByVal sourcePath As String, ByVal destPath As String)
        If Not System.IO.Directory.Exists(destPath) Then
            System.IO.Directory.CreateDirectory(destPath)
        End If

        ' Files at this level are copied before descending. Only the file name is kept, so
        ' "X:\Theme\a.css" lands at destPath\a.css.
        For Each file As String In System.IO.Directory.GetFiles(sourcePath)
            Dim dest As String = System.IO.Path.Combine(destPath, System.IO.Path.GetFileName(file))
            FileCopy(file, dest)
        Next

        For Each folder As String In System.IO.Directory.GetDirectories(sourcePath)
            Dim dest As String = System.IO.Path.Combine(destPath, System.IO.Path.GetFileName(folder))
            CopyDirectory(folder, dest)
        Next
    End Sub


End Class
