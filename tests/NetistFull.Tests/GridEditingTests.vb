Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports NetistFull.NetistDb
Imports Xunit

' Mono's WinForms is not safe to drive from two test threads at once.
<Collection("WinForms")>
Public Class GridEditingTests

    ' Ends an edit of one cell as the grid does when the user leaves it.
    Private Shared Sub Edit(dgv As DataGridView, col As Integer, row As Integer, enter As Action(Of Control))
        dgv.CurrentCell = dgv(col, row)
        dgv.BeginEdit(True)
        enter(dgv.EditingControl)
        dgv.EndEdit()
    End Sub

    ' What is typed in the stations grid passes the form's own checks (DMS latitude in, one
    ' beyond 90 degrees refused, a type chosen by its name), and closing writes it to the database.
    <Fact>
    Public Sub StationsTyped_PassTheFormsChecks_AndAreSavedOnClosing()
        Dim dir = Path.Combine(Path.GetTempPath(), "grid_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Using prj As New GeoProject(Path.Combine(dir, "g"), Nothing, New NetistOptions(NetistOptions.ProjectType.Geodetic))
            Dim ds = prj.DataBaseEditor.LoadDataBase()
            For Each name In {"A", "B"}
                Dim s = ds.Stations.GetNewStation()
                s.Name = name : s.Coordinate1 = 38 : s.Coordinate2 = 23.7
                ds.Stations.Add(s)
            Next
            prj.DataBaseEditor.UpdateDatabase(ds)
            Using form As New InputDataForm(prj)
                form.Show()
                Dim dgv = CType(form.GetType().GetProperty("dgv_stations", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), DataGridView)
                ' Columns: name, type, longitude, latitude.
                Edit(dgv, 3, 0, Sub(c) c.Text = "38 30 0")
                Edit(dgv, 3, 1, Sub(c) c.Text = "95 0 0")
                Edit(dgv, 1, 1, Sub(c) CType(c, ComboBox).SelectedIndex = 1)
                Assert.Equal("Reference", dgv(1, 1).FormattedValue)
                form.Close()
            End Using
            Dim back = prj.DataBaseEditor.LoadDataBase().Stations.Rows.Cast(Of StationRow)().OrderBy(Function(s) s.Name).ToArray()
            Assert.Equal({38.5, 38.0}, back.Select(Function(s) s.Coordinate1))
            Assert.Equal({False, True}, back.Select(Function(s) s.Known))
        End Using
        Directory.Delete(dir, True)
    End Sub

End Class
