Imports System.Linq

''' <summary>
''' Answers, in turn, the modal windows that the program opens, as a user would: types into the
''' window's editable box where an answer gives text, then clicks the button that the answer names.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Private ReadOnly _answers As New Queue(Of String())
    Private ReadOnly _answered As New List(Of Form)
    Private WithEvents _timer As New Timer With {.Interval = 100, .Enabled = True}

    ''' <summary>
    ''' The captions of the windows answered so far.
    ''' </summary>
    Friend ReadOnly Captions As New List(Of String)

    Friend Sub New(ParamArray answers As String()())
        For Each answer In answers
            _answers.Enqueue(answer)
        Next
    End Sub

    Private Sub OnTick() Handles _timer.Tick
        For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not _answered.Contains(f)).ToList()
            _answered.Add(form)
            Captions.Add(form.Text)
            ' A window that no answer expects is closed, and its caption shows it.
            If _answers.Count = 0 Then form.Close() : Continue For
            Dim answer As String() = _answers.Dequeue()
            If answer.Length > 1 Then Controls(form).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = answer(1)
            Controls(form).OfType(Of Button)().First(Function(b) b.Text = answer(0)).PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub

    Private Shared Function Controls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) Controls(c).Concat({c}))
    End Function
End Class
