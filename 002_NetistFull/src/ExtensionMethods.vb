Imports System.Reflection
Imports System.Text

Public Module ExtensionMethods

    ''' <summary>
    ''' Turns on double buffering, which can help reduce flickering 
    ''' when adding many controls to a form (ie with tabpages).
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub DoubleBuffered(ByVal dgv As DataGridView, ByVal setting As Boolean)
        ' DoubleBuffered is a protected Control property, so it is set through reflection on the
        ' runtime type.
        Dim dgvType As Type = dgv.[GetType]()
        Dim pi As PropertyInfo = dgvType.GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
        pi.SetValue(dgv, setting, Nothing)
    End Sub

    ''' <summary>
    ''' Turns on double buffering, which can help reduce flickering 
    ''' when adding many controls to a form (ie with tabpages).
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub DoubleBuffered(ByVal lv As ListView, ByVal setting As Boolean)
        Dim lvType As Type = lv.[GetType]()
        Dim pi As PropertyInfo = lvType.GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
        pi.SetValue(lv, setting, Nothing)
    End Sub

    ''' <summary>
    ''' Turns on double buffering, which can help reduce flickering 
    ''' when adding many controls to a form (ie with tabpages).
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub DoubleBuffered(ByVal control As Control, ByVal setting As Boolean)
        ' This overload covers any control; the DataGridView and ListView overloads do the same.
        Dim controlType As Type = control.[GetType]()
        Dim pi As PropertyInfo = controlType.GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
        pi.SetValue(control, setting, Nothing)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub ManualCenterParent(ByVal form As Form)
        If form.Owner IsNot Nothing Then
            ' Each division yields a Double, rounded on conversion. Example: owner at X 100 and
            ' width 800 with form width 400 gives X 300. Without an owner nothing happens.
            form.Location = New Point(form.Owner.Location.X + (form.Owner.Width / 2) - (form.Width / 2), (form.Owner.Location.Y + (form.Owner.Height / 2) - (form.Height / 2)))
        End If
    End Sub

    ''' <summary>
    ''' Shuffle a list.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub SuffleList(Of T)(ByVal list As List(Of T))
        If list.Count = 0 Then
            Return
        End If

        Dim random As Random = New Random()
        Dim items As Integer = list.Count

        For i As Integer = 0 To items - 1
            ' Next's upper bound is exclusive, so r ranges over i..items-1 including i, which
            ' makes this a Fisher-Yates shuffle.
            Dim r As Integer = random.[Next](i, items)
            Dim temp As T = list(r)
            list(r) = list(i)
            list(i) = temp
        Next
    End Sub

    ''' <summary>
    ''' Copies the selected content from a listview 
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub CopyFromListView(lv As ListView)
        Dim items = lv.SelectedItems

        If items.Count <> 0 Then
            Dim builder = New StringBuilder()

            For Each item As ListViewItem In items
                For i As Integer = 0 To item.SubItems.Count - 1
                    ' Every cell is followed by a tab and each item ends a line, so the text
                    ' pastes into spreadsheet columns.
                    builder.Append(item.SubItems(i).Text + vbTab)
                Next
                builder.AppendLine()
            Next

            Dim [data] = New DataObject()
            [data].SetText(builder.ToString())

            ' With this overload the text is not kept on the clipboard after the application
            ' exits.
            Clipboard.SetDataObject([data])
        End If
    End Sub

End Module
