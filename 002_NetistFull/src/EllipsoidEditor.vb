' A dialog that edits one ellipsoid and writes it into an XML-backed collection. The caller picks
' a mode before the form loads. AddEllipsoid creates a new object and wires the main button to
' append it to the custom XML. EditEllipsoid takes an existing object and either makes it
' read-only (built-in) or wires the button to replace the user-defined element. On Load, the text
' boxes bind to the ellipsoid's properties, and the radio buttons swap which secondary parameter
' the second box shows.
Imports NetistFull.XmlNetistFiles
Public Class EllipsoidEditor

#Region " Ellipsoid Properties "
    Dim ellipsoids As XmlFilesPE
    Dim ellipsoid As XEllipsoid

    Public ReadOnly Property EditingEllipsoid As XEllipsoid
        Get
            Return ellipsoid
        End Get
    End Property
#End Region

#Region " Subs and Functions "
    Public Sub AddEllipsoid(ByVal ellipsoids As XmlFilesPE)
        Me.ellipsoids = ellipsoids

        ' The button stays disabled until the name box holds non-whitespace text, which
        ' txtbox_name_TextChanged checks.
        btn_edit.Enabled = False

        ellipsoid = New XEllipsoid
        ' The click action is attached with AddHandler rather than Handles, so the mode method
        ' decides what the main button does.
        AddHandler btn_edit.Click, AddressOf btn_editAdd_Click
    End Sub

    Public Sub EditEllipsoid(ByVal ellipsoid As XEllipsoid, ByVal ellipsoids As XmlFilesPE, ByVal type As XmlFilesPE.BuildType)
        Me.ellipsoids = ellipsoids
        Me.ellipsoid = ellipsoid

        ' The name is the key GetElement uses to find the element to replace, so it cannot be
        ' changed while editing.
        txtbox_name.ReadOnly = True

        If type = XmlFilesPE.BuildType.BuiltIn Then
            ' For built-in entries the main button only closes with Cancel, so nothing is written
            ' back.
            AddHandler btn_edit.Click, AddressOf btn_cancel_Click

            For Each ctrl As Control In grp_general.Controls
                If TypeOf ctrl Is TextBox Then
                    CType(ctrl, TextBox).ReadOnly = True
                End If
            Next

            btn_edit.Text = "Ok"
        Else
            AddHandler btn_edit.Click, AddressOf btn_editUpdateCustom_Click
            btn_edit.Text = "Edit"
        End If
    End Sub

#End Region

#Region " Events "
    Private Sub EllipsoidEditor_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Each Tag holds the property name and display format that rb_CheckedChanged reads
        ' late-bound to rebuild the secondary binding.
        rb_b.Tag = New With {.Key = "SemiMinorAxis", .Format = "0.000#"}
        rb_f.Tag = New With {.Key = "Flattening", .Format = "0.000########"}
        rb_invF.Tag = New With {.Key = "InverseFlattening", .Format = "0.000######"}

        txtbox_name.DataBindings.Add("Text", ellipsoid, "EllipsoidName", False, DataSourceUpdateMode.OnValidation)
        txtbox_a.DataBindings.Add("Text", ellipsoid, "SemiMajorAxis", True, DataSourceUpdateMode.OnValidation, 0, "0.000#")
        ' The secondary box starts bound to InverseFlattening, using the format kept in rb_invF's
        ' Tag.
        txtbox_secondary.DataBindings.Add("Text", ellipsoid, CStr(rb_invF.Tag.Key), True, DataSourceUpdateMode.OnValidation, 0, CStr(rb_invF.Tag.Format))

        ' These handlers are added after the bindings exist, so RemoveAt(0) in rb_CheckedChanged
        ' always finds a binding to remove.
        AddHandler rb_invF.CheckedChanged, AddressOf rb_CheckedChanged
        AddHandler rb_b.CheckedChanged, AddressOf rb_CheckedChanged
        AddHandler rb_f.CheckedChanged, AddressOf rb_CheckedChanged
    End Sub

#Region " TextBoxes Validation And Modification "
    Private Sub txtbox_name_Validating(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles txtbox_name.Validating
        ' Surrounding spaces are trimmed so that names differing only by whitespace are not
        ' treated as different.
        txtbox_name.Text = txtbox_name.Text.Trim()
    End Sub

    Private Sub txtbox_name_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtbox_name.TextChanged
        btn_edit.Enabled = Not String.IsNullOrWhiteSpace(txtbox_name.Text)
    End Sub

    Private Sub txtbox_a_Validating(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles txtbox_a.Validating, txtbox_secondary.Validating
        Dim val As Double

        If Not Double.TryParse(CType(sender, TextBox).Text, val) Then
            ' ReadValue reloads the box from the bound property, so unparseable text such as "abc"
            ' reverts to the stored number.
            CType(sender, TextBox).DataBindings.Item(0).ReadValue()
        End If
    End Sub
#End Region

#Region " Secondary Param Radiobuttons "
    Private Sub rb_CheckedChanged(sender As System.Object, e As System.EventArgs)
        ' remove txtbox binding for secondary param
        txtbox_secondary.DataBindings.RemoveAt(0)

        ' add binding based on the radiobutton's tag
        With CType(sender, RadioButton)
            txtbox_secondary.DataBindings.Add("Text", ellipsoid, CStr(.Tag.Key), True, DataSourceUpdateMode.OnValidation, 0, CStr(.Tag.Format))
            lbl_secondary.Text = .Text
        End With
    End Sub
#End Region

#Region " Btn Add Ellipsoid to Custom Xml "
    Private Sub btn_editAdd_Click(sender As System.Object, e As System.EventArgs)
        ' Clearing the name makes TextChanged disable the button, so the user must enter a new
        ' name.
        If ellipsoids.CheckIfExists(txtbox_name.Text, XmlFilesPE.DataType.Ellipsoids) Then
            MsgBox("Duplicate ellipsoid name.", vbExclamation + vbOKOnly, "Ellipsoid")
            txtbox_name.Text = String.Empty
            Exit Sub
        End If

        ' The ellipsoid is appended only to the in-memory custom XML; nothing is saved here.
        ellipsoids.CustomXmlFile.Root.Element("Ellipsoids").Add(ellipsoid.CreateXml())

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region

#Region " Btn Update - Ellipsoid from PE Tab "
    Private Sub btn_editUpdateCustom_Click(sender As System.Object, e As System.EventArgs)
        ' The existing user-defined element with this name is swapped for freshly serialized XML.
        ellipsoids.GetElement(ellipsoid.EllipsoidName, XmlFilesPE.DataType.Ellipsoids, XmlFilesPE.BuildType.UserDefined).ReplaceWith(ellipsoid.CreateXml)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region

#Region " Button Cancel "
    Private Sub btn_cancel_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click
        ' DialogResult Cancel tells the caller that nothing changed.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#End Region

End Class
