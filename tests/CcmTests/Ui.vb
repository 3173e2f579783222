Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Answers the modal boxes and file dialogs that a handler opens, as a user would, from a timer
''' that ticks inside their modal loops.
''' </summary>
Friend Module Ui

    Private Const ANY_MEMBER As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Friend Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim pType As Type = target.GetType()
        Do Until pType.GetField(name, ANY_MEMBER) IsNot Nothing
            pType = pType.BaseType
        Loop
        Return pType.GetField(name, ANY_MEMBER).GetValue(target)
    End Function

    ''' <summary>
    ''' The form that the program's My.Application opens at its start, shown.
    ''' </summary>
    Friend Function StartForm(ByVal app As WindowsFormsApplicationBase) As Form
        app.GetType().GetMethod("OnCreateMainForm", ANY_MEMBER).Invoke(app, Nothing)
        Dim pForm As Form = CType(GetType(WindowsFormsApplicationBase).GetProperty("MainForm", ANY_MEMBER).GetValue(app), Form)
        pForm.Show()
        Return pForm
    End Function

    Friend Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        target.GetType().GetMethod(method, ANY_MEMBER).Invoke(target, {e})
    End Sub

    ''' <summary>
    ''' Runs action, answering each box or file dialog it opens with the next answer: a button's
    ''' text for a box, a path for a file dialog. Returns the texts of the boxes.
    ''' </summary>
    Friend Function Answering(ByVal action As Action, ByVal ParamArray answers() As String) As List(Of String)
        Dim pTexts As New List(Of String)
        Dim pAnswers As New Queue(Of String)(answers)
        Dim pTimer As New Timer With {.Interval = 20}
        AddHandler pTimer.Tick, Sub() Answer(pAnswers, pTexts)
        pTimer.Start()
        Try
            action()
        Finally
            pTimer.Dispose()
        End Try
        Assert.Empty(pAnswers)
        Return pTexts
    End Function

    ''' <summary>
    ''' A box with one button is closed with it. With no answer left, the last button of a box
    ''' (Cancel or No) or the Cancel of a dialog is clicked, so an unexpected question fails the
    ''' test instead of hanging it.
    ''' </summary>
    Private Sub Answer(ByVal answers As Queue(Of String), ByVal texts As List(Of String))
        For Each pForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not pForm.Visible Then Continue For
            If pForm.GetType().Name = "MessageBoxForm" Then
                texts.Add(CStr(Member(pForm, "msgbox_text")))
                Dim pButtons As List(Of Button) = pForm.Controls.OfType(Of Button).ToList()
                Dim sButton As String = pButtons.Last().Text.Replace("&", "")
                If pButtons.Count > 1 And answers.Count > 0 Then sButton = answers.Dequeue()
                pButtons.First(Function(b) b.Text.Replace("&", "") = sButton).PerformClick()
            ElseIf pForm.GetType().Name = "DialogForm" Then
                Dim pDialog As Object = Member(pForm, "owner")
                If answers.Count = 0 Then
                    CType(Member(pDialog, "cancelButton"), Button).PerformClick()
                Else
                    CType(Member(pDialog, "fileNameComboBox"), ComboBox).Text = answers.Dequeue()
                    CType(Member(pDialog, "openSaveButton"), Button).PerformClick()
                End If
            End If
        Next
    End Sub

End Module
