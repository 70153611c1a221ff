Imports System.Windows.Forms

' Answers the program's modal dialogs as a user does, in the order they come up: a message box by
' its button of the answer's text, Mono's file dialog by typing the answer as the file name. The
' last answer answers every later dialog too.
Friend Module Dialogs

    ' Runs action; returns the titles of the dialogs it answered.
    Friend Function Answering(action As Action, ParamArray answers As String()) As List(Of String)
        Dim seen As New List(Of Form)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.OfType(Of Form).Where(Function(x) x.Visible AndAlso Not seen.Contains(x) AndAlso {"MessageBoxForm", "DialogForm"}.Contains(x.GetType.Name)).ToList
                                       Dim answer = answers(Math.Min(seen.Count, answers.Length - 1))
                                       seen.Add(f)
                                       If f.GetType.Name = "DialogForm" Then
                                           f.Controls.OfType(Of ComboBox).Single(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = answer
                                           answer = "Open"
                                       End If
                                       f.Controls.OfType(Of Button).First(Function(b) b.Text = answer).PerformClick()
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
        Return seen.Select(Function(f) f.Text).ToList
    End Function

End Module
