Imports NetistFull.XmlNetistFiles

Public Class EllipsoidAndProjectionForm
    '---------------------------------MEMBRES------------------------------------------
    Dim xmlData As XmlFilesPE

    '--------------------------------METHODES-------------------------------------------
    ''' <summary>
    ''' Change l'onglet visible en f° du type des données 
    ''' </summary>
    ''' <param name="type"></param>
    Public Sub ChangeTab(ByVal type As XmlFilesPE.DataType)
        ' Setting SelectedIndex raises SelectedIndexChanged once the window is shown, which also
        ' swaps the Add button's handler. Any type other than Ellipsoids shows the projections tab.
        If type = XmlFilesPE.DataType.Ellipsoids Then
            Me.tbc_data.SelectedIndex = 1
            Exit Sub
        End If
        Me.tbc_data.SelectedIndex = 0
    End Sub

    '----------------------------------EVENEMENTS---------------------------------------
    Private Sub ProjectionsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.ManualCenterParent
        xmlData = New XmlFilesPE
        
        ' Remplit les deux listes avec les données 
        FillLists()

        ' The Add button has no Handles clause. SelectedIndexChanged does not fire for the tab
        ' selected before the window is shown, so the handler of that tab is attached here.
        tbc_data_SelectedIndexChanged(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Permet de remplir les listes 
    ''' </summary>
    Private Sub FillLists()
        ' The Tag set on each list is read by Edit and Delete to choose the data type.
        With lstv_projections
            .BeginUpdate()
            .Items.AddRange(xmlData.AllProjectionsToListView)
            .AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            .EndUpdate()

            ' On indique quel datatype il affichera 
            .Tag = XmlFilesPE.DataType.Projections
        End With

        With lstv_ellipsoids
            .BeginUpdate()
            .Items.AddRange(xmlData.AllEllipsoidsToListView)
            .AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            .EndUpdate()

            ' On indique quel datatype il affichera 
            .Tag = XmlFilesPE.DataType.Ellipsoids

        End With
    End Sub

    Private Sub AddToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddToolStripMenuItem.Click
        ' The menu reuses the button, so it adds to whichever list the current tab's handler
        ' targets.
        Me.btn_add.PerformClick()
    End Sub

    Private Sub Add_Projection_Click(sender As Object, e As EventArgs)
        Using pro As New ProjectionEditor()
            pro.AddProjection(Me.xmlData)
            ' The list changes only on OK. Ascending sorting places the new item in order.
            If pro.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim newProj As XProjection = pro.EditingProjection

                ' Crée l'item corresp et l'ajoute 

                Dim item As ListViewItem = xmlData.CustomProjectionToListItem(newProj)
                Me.lstv_projections.Items.Add(item)

            End If
        End Using

    End Sub

    Private Sub Add_Ellipsoid_Click(sender As Object, e As EventArgs)
        Using ell As New EllipsoidEditor()
            ell.AddEllipsoid(Me.xmlData)
            If ell.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' Dialog réussi : on récupère l'ellipsoid 

                Dim newEll As XEllipsoid = ell.EditingEllipsoid

                ' Création du listItem qui correspond pour l'ajouter à la list 
                Me.lstv_ellipsoids.Items.Add(xmlData.CustomEllipsoidToListItem(newEll))

            End If
        End Using
    End Sub

    Private Sub lst_projection_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lstv_projections.MouseDoubleClick, lstv_ellipsoids.MouseDoubleClick
        Dim list As ListView = sender
        ' HitTest returns no item for a double click on empty space, so nothing opens.
        Dim htI As ListViewHitTestInfo = list.HitTest(e.Location)
        Dim item As ListViewItem = htI.Item
        If Not item Is Nothing Then
            ' Un item a été double cliqué, on peut le choper 
            Dim name As String = item.Text

            If list Is lstv_projections Then
                ' On a à faire à une projection
                Dim proj As XProjection = XProjection.CreateXmlProjection(xmlData.GetElement(name, XmlFilesPE.DataType.Projections, CType(item.Tag, XmlFilesPE.BuildType)))

                If Not proj Is Nothing Then
                    ' La projection existe vraiment 
                    ' On ouvre alors le form approprié 
                    Using proEdit As New ProjectionEditor
                        proEdit.EditProjection(xmlData, proj, item.Tag)
                        proEdit.ShowDialog()
                    End Using

                End If
            Else
                ' The row's own build type picks the element, so a name present in both builds
                ' resolves to this row.
                Dim ell As New XEllipsoid(xmlData.GetElement(name, XmlFilesPE.DataType.Ellipsoids, CType(item.Tag, XmlFilesPE.BuildType)))
                Using ellEdit As New EllipsoidEditor
                    ellEdit.EditEllipsoid(ell, xmlData, CType(item.Tag, XmlFilesPE.BuildType))
                    ellEdit.ShowDialog()
                End Using
            End If
        End If
    End Sub

    Private Sub EditToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EditToolStripMenuItem.Click
        ' Both lists share one ContextMenuStrip, so SourceControl gives the list the menu was
        ' opened on. MultiSelect is off, so only the first selected item matters.
        Dim selectedItems As ListView.SelectedListViewItemCollection = DirectCast(DirectCast(DirectCast(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl, ListView).SelectedItems
        If selectedItems.Count = 0 Then Exit Sub

        Dim sItem As ListViewItem = selectedItems(0)
        Dim name As String = sItem.Text
        ' ON récupère l'élément associé 
        Dim el As XElement = xmlData.GetElement(name, CType(sItem.ListView.Tag, XmlFilesPE.DataType), CType(sItem.Tag, XmlFilesPE.BuildType))

        If sItem.ListView Is lstv_projections Then
            Dim proj As XProjection = XProjection.CreateXmlProjection(el)
            Using proEdit As New ProjectionEditor
                proEdit.EditProjection(xmlData, proj, CType(sItem.Tag, XmlFilesPE.BuildType))
                proEdit.ShowDialog()
            End Using

        Else
            Dim ell As New XEllipsoid(el)
            Using ellEdit As New EllipsoidEditor
                ellEdit.EditEllipsoid(ell, xmlData, CType(sItem.Tag, XmlFilesPE.BuildType))
                ellEdit.ShowDialog()
            End Using
        End If
    End Sub
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteToolStripMenuItem.Click
        Dim selectedItems As ListView.SelectedListViewItemCollection = DirectCast(DirectCast(DirectCast(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl, ListView).SelectedItems
        If selectedItems.Count = 0 Then Exit Sub

        ' Si c'est un build user, on le supprime 
        Dim sItem As ListViewItem = selectedItems(0)
        ' An item Tag of 1 marks a user entry. Its element is removed from the document and then
        ' from the list. Predefined entries only produce a message naming the list's data type
        ' from its Tag.
        If CInt(sItem.Tag) = 1 Then
            xmlData.GetElement(sItem.Text, CType(sItem.ListView.Tag, XmlFilesPE.DataType), XmlFilesPE.BuildType.UserDefined).Remove()
            sItem.Remove()
        Else
            MsgBox("Cannot delete predefined " & sItem.ListView.Tag.ToString, vbInformation)
        End If


    End Sub

    Private Sub tbc_data_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbc_data.SelectedIndexChanged
        ' Modifie le listener sur le btn pr ajouter 
        If Me.tbc_data.SelectedIndex = 0 Then
            ' L'onglet 1 est sélectionné 
            RemoveHandler Me.btn_add.Click, AddressOf Me.Add_Ellipsoid_Click
            ' RemoveHandler before AddHandler keeps exactly one Add handler on the button.
            ' Removing a handler that is not attached does nothing, and without it one click would
            ' open both editors.
            AddHandler Me.btn_add.Click, AddressOf Me.Add_Projection_Click
        Else
            ' L'onglet 2 est sélectionné 
            RemoveHandler Me.btn_add.Click, AddressOf Me.Add_Projection_Click
            AddHandler Me.btn_add.Click, AddressOf Me.Add_Ellipsoid_Click
        End If
    End Sub

    Private Sub EllipsoidAndProjectionForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Additions and deletions reach the file only here, when the window closes.
        Me.xmlData.SaveCustomXmlDoc()


    End Sub

End Class
