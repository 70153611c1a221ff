Imports System.IO

''' <summary>
''' Dialog that creates a project folder named after the project, writes its options file inside,
''' and opens the project form.
''' </summary>
Public Class AddNewProject
    'Member variables
    Private type As Integer
    Private filePath As String

    ''' <summary>
    ''' Setting SelectedIndex to 0 fires SelectedIndexChanged, so type starts as 0.
    ''' </summary>
    Private Sub CreateProject_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Clear textfields
        Me.txtbox_name.Clear()
        Me.txtbox_directory.Clear()
        ' Set location textfield to be
        ' readonly
        Me.txtbox_directory.ReadOnly = True
        ' Set directory to preset directory
        Me.txtbox_directory.Text = My.Settings.DefaultFilePath
        ' set combobox to preset index
        Me.cbox_type.SelectedIndex = 0
    End Sub

    Private Sub btn_Ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click
        'Make sure a proper name has been entered for the new project/file
        If Me.txtbox_name.Text = "" Then
            MsgBox("Please Enter a Name", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        'Project path will be path-to-single-folder
        Dim parentFolderPath As String = Path.Combine(Me.txtbox_directory.Text, Me.txtbox_name.Text)

        'The Location of the Active Project File will be in the "project folder"; The Project Name should match the Folder Name.
        filePath = Path.Combine(parentFolderPath, Me.txtbox_name.Text)
        ' The project file path has no extension and sits in a folder of the same name, e.g.
        ' C:\NetistProjects\Net1\Net1.
        'If the directory doesn't exist, create it.
        If Not Directory.Exists(parentFolderPath) Then
            Directory.CreateDirectory(parentFolderPath)
        Else 'warn user of over-write danger if directory exists
            ' This requires an MDI owner whose children all implement INetistProject; otherwise
            ' the Owner access or the cast throws.
            For Each child As Form In Me.Owner.MdiChildren
                If CType(child, INetistProject).ProjectFilePath = filePath Then
                    MsgBox("Project Already Open!", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

            Next
            'Warn: overwrite
            If MsgBox("The selected project folder already exists. Delete and Overwrite files?", MsgBoxStyle.OkCancel, "Project Creation") = MsgBoxResult.Cancel Then
                Exit Sub
            Else
                'Delete NDB (net data base) files (overwrite)
                Dim filePathNDB As String = String.Format("{0}.ndb", filePath)
                If File.Exists(filePathNDB) Then
                    File.Delete(filePathNDB)
                End If
            End If
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        'Create a new project Object and open it's form
        Dim newProj As INetistProject
        Dim netOptions As NetistOptions
        ' type is the combo index, so this mapping must follow the Items order in the designer:
        ' Vertical, Horizontal, 3D Local, 3D Geodetic.
        If Me.type = 0 Then
            netOptions = New NetistOptions(NetistOptions.ProjectType.Vertical)
            newProj = New DodosProject(Me.filePath, Me.Owner, netOptions)
        Else
            If Me.type = 1 Then
                netOptions = New NetistOptions(NetistOptions.ProjectType.Horizontal)
            ElseIf Me.type = 2 Then
                netOptions = New NetistOptions(NetistOptions.ProjectType.Local3d)
            ElseIf Me.type = 3 Then
                netOptions = New NetistOptions(NetistOptions.ProjectType.Geodetic)
            End If
            ' Types 1 to 3 all use GeoProject and differ only in their options.
            newProj = New GeoProject(Me.filePath, Me.Owner, netOptions)
        End If

        newProj.ProjectOptions.SaveToXml(Me.filePath)
        CType(newProj, Form).Show()
        Me.Close()
    End Sub

    Private Sub browse_Click(sender As Object, e As EventArgs) Handles btn_browse.Click
        Using browse As New FolderBrowserDialog()
            If browse.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Me.txtbox_directory.Text = browse.SelectedPath
            End If
        End Using
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbox_type.SelectedIndexChanged
        Me.type = Me.cbox_type.SelectedIndex
    End Sub

    ''' <summary>
    ''' This is the path without extension, and it stays Nothing until OK has been clicked with a
    ''' valid name.
    ''' </summary>
    Public ReadOnly Property ProjectPath As String
        Get
            Return Me.filePath
        End Get
    End Property

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The name is cleared rather than the validation cancelled, so focus still moves on and OK
    ''' then reports a missing name.
    ''' </summary>
    Private Sub validateFileName(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtbox_name.Validating
        ' get invalid filename characters
        Dim invalid As Char() = Path.GetInvalidFileNameChars()
        ' if invalid characters are present
        ' within the user entered filename
        If CType(sender, TextBox).Text.IndexOfAny(invalid) > -1 Then
            ' Output error message
            MsgBox("Invalid File Name")
            ' Clear filename text box
            Me.txtbox_name.Text = String.Empty
        End If
    End Sub
End Class
