Imports NetistFull
Imports Xunit

' Mono's WinForms is not safe to drive from two test threads at once.
<Collection("WinForms")>
Public Class MainFormTests

    <Fact>
    Public Sub MainForm_AsTheApplicationCreatesIt_RunsItsLoad()
        ' My.MyApplication.OnCreateMainForm takes the default instance.
        Dim form As MainFormV2 = NetistFull.My.MyProject.Forms.MainFormV2
        form.Show()
        Try
            ' Load starts with the Pan mouse mode and the known-coordinates datum.
            Assert.Equal(CObj(NetView.MouseMode.Pan), form.ribbtn_navig_mouse.Tag)
            Assert.True(form.ribbtn_adjust_knownCoords.Checked)
            Assert.Equal(CObj(INetistProject.AdjustmentType.Normal), form.ribbtn_adjust_begin.Tag)
        Finally
            form.Close()
        End Try
    End Sub

End Class
