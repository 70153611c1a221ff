''' <summary>
''' A dialog for adding a map projection to a projection XML store, or for viewing or editing one
''' already there. The caller must call AddProjection or EditProjection before the form loads. Each
''' stores the store and the projection and wires btn_edit to a different click handler. Load then
''' selects the projection, lays out the parameter boxes for its type and binds them to its
''' properties. In add mode, changing the type combo swaps the edited object and repeats the layout
''' and binding; the chosen handler finally writes the projection's XML back into the store.
''' </summary>
Public Class ProjectionEditor
    Private projections As XmlNetistFiles.XmlFilesPE
    Private projection As XmlNetistFiles.XProjection

    ''' <summary>
    ''' The object the boxes are bound to, so after an OK close the caller can read the entered
    ''' values; in add mode it is whichever type item was selected last.
    ''' </summary>
    Public ReadOnly Property EditingProjection() As XmlNetistFiles.XProjection
        Get
            Return projection
        End Get
    End Property

    ''' <summary>
    ''' Add mode: the combo gets one new instance per type, and the first becomes the edited object;
    ''' the button stays disabled until txtbox_name_TextChanged sees a non-blank name.
    ''' </summary>
    Public Sub AddProjection(ByVal projections As XmlNetistFiles.XmlFilesPE)
        Me.projections = projections

        btn_edit.Text = "Add"
        btn_edit.Enabled = False
        AddHandler btn_edit.Click, AddressOf btn_editAdd_Click

        cb_type.Items.Add(New XmlNetistFiles.XTraverseMercator())
        cb_type.Items.Add(New XmlNetistFiles.XStereographic())
        cb_type.Items.Add(New XmlNetistFiles.XLambertSingle())
        cb_type.Items.Add(New XmlNetistFiles.XLambertDouble)
        cb_type.Items.Add(New XmlNetistFiles.XAzimuthalEquidistant)

        projection = cb_type.Items(0)

        ' Attached after the items are filled, so adding them does not trigger it, although Load's
        ' SelectedItem assignment can.
        AddHandler cb_type.SelectedIndexChanged, AddressOf cb_type_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Edit mode: the combo holds only this projection and is disabled, and the name is read-only
    ''' because the update finds the stored element by that name. Built-in projections get read-only
    ''' parameters and a button that closes as Cancel.
    ''' </summary>
    Public Sub EditProjection(ByVal projections As XmlNetistFiles.XmlFilesPE, ByVal projection As XmlNetistFiles.XProjection, _
                              ByVal type As XmlNetistFiles.XmlFilesPE.BuildType)
        Me.projections = projections
        Me.projection = projection

        txtbox_name.ReadOnly = True

        cb_type.Items.Add(projection)
        cb_type.Enabled = False

        If type = XmlNetistFiles.XmlFilesPE.BuildType.BuiltIn Then
            AddHandler btn_edit.Click, AddressOf btn_cancel_Click

            For Each c As Control In grp_param.Controls
                If TypeOf (c) Is TextBox Then
                    DirectCast(c, TextBox).ReadOnly = True
                End If
            Next
            btn_edit.Text = "Ok"
        Else
            AddHandler btn_edit.Click, AddressOf btn_editUpdateCustom_Click
            btn_edit.Text = "Edit"
        End If

        ' Name trimming is dropped because the name cannot be typed here.
        RemoveHandler txtbox_name.Validating, AddressOf txtbox_name_Validating
    End Sub

    ''' <summary>
    ''' Layout must run before binding, so the extra boxes carry the right labels and validators
    ''' when they are bound.
    ''' </summary>
    Private Sub ProjectionEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cb_type.DisplayMember = "ProjectionTypeString"
        cb_type.SelectedItem = projection
        BuildUIFromCurrentProjection()
        AddNewBindings()
    End Sub

    ''' <summary>
    ''' Every extra-box validator is detached first, because AddHandler would stack duplicates on
    ''' each type change; each branch then attaches only its own.
    ''' </summary>
    Private Sub BuildUIFromCurrentProjection()
        RemoveHandler txtbox_extra1.Validating, AddressOf txtbox_scale_validating
        RemoveHandler txtbox_extra1.Validating, AddressOf txtbox_degrees_Validating
        RemoveHandler txtbox_extra2.Validating, AddressOf txtbox_degrees_Validating

        lbl_f0.Text = "Central Parallel (dms)"

        Select Case projection.ProjectionType
            Case XmlNetistFiles.XProjection.Type.TM, XmlNetistFiles.XProjection.Type.SG, XmlNetistFiles.XProjection.Type.LSP
                lbl_extra1.Visible = True
                txtbox_extra1.Visible = True
                lbl_extra1.Text = "Scale Factor"
                lbl_extra2.Visible = False
                txtbox_extra2.Visible = False

                If projection.ProjectionType = XmlNetistFiles.XProjection.Type.LSP Then
                    lbl_f0.Text = "Standard Parallel (dms)"
                End If

                AddHandler txtbox_extra1.Validating, AddressOf txtbox_scale_validating
            Case XmlNetistFiles.XProjection.Type.AE
                lbl_extra1.Visible = False
                txtbox_extra1.Visible = False
                lbl_extra2.Visible = False
                txtbox_extra2.Visible = False
            Case XmlNetistFiles.XProjection.Type.LDP
                lbl_extra1.Visible = True
                txtbox_extra1.Visible = True

                ' Reset before rebinding; AddNewBindings then loads the real property value.
                txtbox_extra1.Text = 0

                lbl_extra2.Visible = True
                txtbox_extra2.Visible = True

                lbl_extra1.Text = "1st Standard Parallel (dms)"
                lbl_extra2.Text = "2nd Standard Parallel (dms)"

                AddHandler txtbox_extra1.Validating, AddressOf txtbox_degrees_Validating
                AddHandler txtbox_extra2.Validating, AddressOf txtbox_degrees_Validating
        End Select
    End Sub

    ''' <summary>
    ''' Clearing both groups stops boxes from staying bound to the previously selected object.
    ''' OnValidation pushes text into a property only when the box validates, after the Validating
    ''' handlers below have normalised it.
    ''' </summary>
    Private Sub AddNewBindings()
        For Each c As Control In grp_general.Controls
            c.DataBindings.Clear()
        Next
        For Each c As Control In grp_param.Controls
            c.DataBindings.Clear()
        Next

        txtbox_name.DataBindings.Add("Text", projection, "ProjectionName")

        txtbox_f0.DataBindings.Add("Text", projection, "CentralParallelDMS", True, DataSourceUpdateMode.OnValidation)
        txtbox_l0.DataBindings.Add("Text", projection, "CentralMeridianDMS", True, DataSourceUpdateMode.OnValidation)
        txtbox_FE.DataBindings.Add("Text", projection, "FalseEasting", False, DataSourceUpdateMode.OnValidation)
        txtbox_FN.DataBindings.Add("Text", projection, "FalseNorthing", False, DataSourceUpdateMode.OnValidation)

        ' AE binds no extra box, since both are hidden.
        Select Case projection.ProjectionType
            Case XmlNetistFiles.XProjection.Type.TM, XmlNetistFiles.XProjection.Type.SG, XmlNetistFiles.XProjection.Type.LSP
                txtbox_extra1.DataBindings.Add("Text", projection, "Scale", False, DataSourceUpdateMode.OnValidation)
            Case XmlNetistFiles.XProjection.Type.LDP
                txtbox_extra1.DataBindings.Add("Text", projection, "FirstStandardParallelDMS", True, DataSourceUpdateMode.OnValidation)
                txtbox_extra2.DataBindings.Add("Text", projection, "SecondStandardParallelDMS", True, DataSourceUpdateMode.OnValidation)
        End Select
    End Sub

    Private Sub cb_type_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        projection = cb_type.SelectedItem
        BuildUIFromCurrentProjection()
        AddNewBindings()

    End Sub

    Private Sub txtbox_name_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtbox_name.Validating
        txtbox_name.Text = txtbox_name.Text.Trim()
    End Sub

    ''' <summary>
    ''' Parses DMS text with a limit of 180 for txtbox_l0 and 85 for every other box it handles,
    ''' then rewrites the box via Deg2Dms with 5 as its second argument. The LDP standard-parallel
    ''' boxes use this handler too.
    ''' </summary>
    Private Sub txtbox_degrees_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
                                         Handles txtbox_f0.Validating, txtbox_l0.Validating

        Dim txtbox As TextBox = DirectCast(sender, TextBox)
        Dim formatedLatitude As Double
        Dim maxDeg As Double

        If txtbox Is txtbox_l0 Then
            maxDeg = 180
        Else
            maxDeg = 85
        End If

        Degree.TryParseDMS(txtbox.Text, CInt(maxDeg), formatedLatitude)
        txtbox.Text = Degree.Deg2Dms(formatedLatitude, 5)
    End Sub

    ''' <summary>
    ''' Reads txtbox_extra1 directly, the only box it is attached to. Non-numeric text or any value
    ''' outside the open range 0.7 to 1.7 becomes 1. For example, 0.9996 is kept but 1.7 is reset,
    ''' and NaN also fails the Not tests.
    ''' </summary>
    Private Sub txtbox_scale_validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim scale As Double
        Dim txtbox As TextBox = DirectCast(sender, TextBox)

        If Not Double.TryParse(txtbox_extra1.Text, scale) OrElse Not (scale > 0.7) OrElse Not (scale < 1.7) Then
            txtbox.Text = 1
        End If
    End Sub

    Private Sub txtbox_name_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtbox_name.TextChanged
        btn_edit.Enabled = Not String.IsNullOrWhiteSpace(txtbox_name.Text)
    End Sub

    ''' <summary>
    ''' A name already in Projections is rejected and cleared, which also disables the button.
    ''' Otherwise the XML is appended under the custom file's Projections element and the dialog
    ''' closes with OK; the file is not saved here.
    ''' </summary>
    Private Sub btn_editAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If projections.CheckIfExists(txtbox_name.Text, XmlNetistFiles.XmlFilesPE.DataType.Projections) Then
            MsgBox("Duplicate projection name.", MsgBoxStyle.Exclamation, "Projection")
            txtbox_name.Text = String.Empty
            Return
        End If

        projections.CustomXmlFile.Root.Element("Projections").Add(projection.CreateXml)
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The user-defined element with the same name is replaced by freshly built XML. The read-only
    ''' name guarantees it matches the element that was opened.
    ''' </summary>
    Private Sub btn_editUpdateCustom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        projections.GetElement(projection.ProjectionName, XmlNetistFiles.XmlFilesPE.DataType.Projections, _
                               XmlNetistFiles.XmlFilesPE.BuildType.UserDefined).ReplaceWith(projection.CreateXml)
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Also serves as the built-in projections' Ok button, so that path always returns Cancel and
    ''' reports no change.
    ''' </summary>
    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
