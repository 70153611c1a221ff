' Lists the reference control points, lets the user click each one's constraint cell to choose
' Fixed or Weighted, and on OK writes those choices into the shared adjustment data. Load builds
' lst_constraints and the parallel arrays l and conn, both indexed like respoints. The OK handler
' reads those arrays together with the list's third column. Load must run before OK, because the
' arrays are sized there.
Option Explicit On
Option Strict On
Option Infer Off

Public Class NormalC
    Dim data As Projdata
    ''' <summary>
    ''' l(i) is True when point i was added to the list, and conn(i) then holds its name; for other
    ''' points conn(i) stays Nothing.
    ''' </summary>
    Dim l() As Boolean
    Dim conn() As String

    Sub New(ByVal owner As LevellingAdjustment)
        InitializeComponent()
        data = owner.AdjustmentData
    End Sub

    Private Sub NormalC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Known Coordinates"
        ' Both arrays take the length of respoints, so index i lines up with point i.
        ReDim l(0 To data.respoints.Length - 1)
        ReDim conn(0 To data.respoints.Length - 1)

        For i As Integer = 0 To data.respoints.Length - 1
            l(i) = False
            ' Only points with resref equal to 1 get a row. Subitem 1 shows the weight from resw,
            ' and subitem 2 starts blank to hold the constraint type.
            If data.resref(i) = 1 Then
                Dim constraintitem As New ListViewItem(data.respoints(i))
                constraintitem.SubItems.Add(CStr(data.resw(i)))
                constraintitem.SubItems.Add("")
                lst_constraints.Items.Add(constraintitem)
                l(i) = True
                conn(i) = data.respoints(i)
            End If
        Next
        ' Vertical translation is the single datum defect, so the count shown is 1.
        lstBox_rankDef.Items.Add("Vertical Translation")
        lbl_num.Text = "1"
    End Sub

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        data.reselax = Nothing
        data.resple = Nothing
        Dim counter As Integer = 0

        For i As Integer = 0 To lst_constraints.Items.Count - 1 'Counting Number of Control Station with constraints applied to it.
            If lst_constraints.Items.Item(i).SubItems(2).Text <> "" Then
                counter = counter + 1
            End If
        Next
        ' resdesmtype has one slot per unknown, and resple has one slot per constrained row. When
        ' counter is 0, resple becomes an empty array, since the bounds are 0 To -1.
        ReDim data.resdesmtype(0 To data.resunk - 1)
        ReDim data.resple(0 To counter - 1)

        ' Type code 1 means Fixed and 2 means Weighted. With one constrained station, its name
        ' goes to reselax and residentdesm is 1. With several, the names fill resple in point
        ' order and residentdesm is 2. For example, if point 0 is Fixed and point 3 is Weighted,
        ' resple is {name0, name3}, resdesmtype(0) is 1 and resdesmtype(3) is 2.
        If counter = 1 Then 'Selected Constraint Station =1
            For j As Integer = 0 To data.resunk - 1
                For c As Integer = 0 To lst_constraints.Items.Count - 1
                    ' j indexes l and conn, which have respoints.Length entries, so resunk must
                    ' not exceed that length. Exit For stops at the first matching row.
                    If l(j) = True And lst_constraints.Items.Item(c).SubItems(2).Text = "Fixed" And conn(j) = lst_constraints.Items.Item(c).Text Then
                        data.reselax = lst_constraints.Items.Item(c).Text
                        data.resdesmtype(j) = 1
                        data.residentdesm = 1
                        Exit For
                    ElseIf l(j) = True And lst_constraints.Items.Item(c).SubItems(2).Text = "Weighted" And conn(j) = lst_constraints.Items.Item(c).Text Then
                        data.reselax = lst_constraints.Items.Item(c).Text
                        data.resdesmtype(j) = 2
                        data.residentdesm = 1
                        Exit For
                    End If
                Next
            Next

        ElseIf counter > 1 Then 'Selected Constraint Station >1
            Dim u As Integer = 0
            For j As Integer = 0 To data.resunk - 1
                For c As Integer = 0 To lst_constraints.Items.Count - 1
                    If l(j) = True And lst_constraints.Items.Item(c).SubItems(2).Text = "Fixed" And conn(j) = lst_constraints.Items.Item(c).Text Then
                        data.resple(u) = lst_constraints.Items.Item(c).Text
                        data.resdesmtype(j) = 1
                        data.residentdesm = 2
                        u = u + 1
                        Exit For
                    ElseIf l(j) = True And lst_constraints.Items.Item(c).SubItems(2).Text = "Weighted" And conn(j) = lst_constraints.Items.Item(c).Text Then
                        data.resple(u) = lst_constraints.Items.Item(c).Text
                        data.resdesmtype(j) = 2
                        data.residentdesm = 2
                        u = u + 1
                        Exit For
                    End If

                Next
            Next
        ElseIf counter = 0 Then
            ' The form stays open so the user can mark a station.
            MessageBox.Show("Need at least 1 Fixed or Weighted Station", "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        data.resmereswt = Nothing
        data.reselax = Nothing
        data.resple = Nothing
        Me.Close()
    End Sub

    Private Sub lst_constraints_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lst_constraints.MouseClick
        ' HitTest finds the cell under the click. A click outside any cell leaves the list
        ' unchanged.
        Dim hit As ListViewHitTestInfo = lst_constraints.HitTest(e.X, e.Y)
        If hit.SubItem Is Nothing Then
            Exit Sub
        End If
        ' Each click cycles the cell through blank, Fixed, Weighted and back to blank. Cells
        ' holding any other text are left as they are.
        If hit.SubItem.Text = "" Then
            hit.SubItem.Text = "Fixed"
        ElseIf hit.SubItem.Text = "Fixed" Then
            hit.SubItem.Text = "Weighted"
        ElseIf hit.SubItem.Text = "Weighted" Then
            hit.SubItem.Text = ""
        End If
    End Sub
End Class
