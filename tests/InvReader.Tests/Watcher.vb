Imports System.Reflection

''' <summary>
''' Answers the windows that a job opens on this thread: each message box is recorded in Messages
''' and answered OK; every other form is recorded in Seen once it shows and handed to
''' OnForm, which runs from the message loop, once its Load is done. With CloseTop, the topmost form
''' is closed once it has been seen and OnForm is done with it.
''' </summary>
Public Class Watcher
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Seen As New List(Of Form)
    Private ReadOnly Busy As New List(Of Form)
    Private ReadOnly OnForm As Action(Of Form), CloseTop As Boolean
    Private WithEvents oTimer As New Timer With {.Interval = 100}

    Public Sub New(Optional onForm As Action(Of Form) = Nothing, Optional closeTop As Boolean = False)
        Me.OnForm = onForm
        Me.CloseTop = closeTop
        oTimer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles oTimer.Tick
        Dim oForms As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList()
        If CloseTop AndAlso oForms.Count > 0 AndAlso Seen.Contains(oForms.Last) AndAlso Not Busy.Contains(oForms.Last) AndAlso oForms.Last.GetType.Name <> "MessageBoxForm" Then oForms.Last.Close()
        For Each oForm As Form In oForms
            ' A form is taken once its Load is done (Mono's is_loaded).
            If Seen.Contains(oForm) OrElse Not Field(oForm, "is_loaded") Then Continue For
            Seen.Add(oForm)
            If oForm.GetType.Name = "MessageBoxForm" Then
                Messages.Add(Field(oForm, "msgbox_text"))
                Dim oButtons = CType(Field(oForm, "buttons"), Button()).Where(Function(b) b IsNot Nothing)
                Dim oAnswer = oButtons.FirstOrDefault(Function(b) b.DialogResult = DialogResult.OK)
                If oAnswer Is Nothing Then oAnswer = oButtons.First
                oAnswer.PerformClick()
            ElseIf OnForm IsNot Nothing Then
                ' Later, from the message loop: the timer does not tick inside its own handler.
                Busy.Add(oForm)
                oForm.BeginInvoke(Sub()
                                      OnForm(oForm)
                                      Busy.Remove(oForm)
                                  End Sub)
            End If
        Next
    End Sub

    ''' <summary>Picks the file in the open file dialog shown by oDialogForm, or cancels it when sFile is "".</summary>
    Public Shared Sub PickFile(oDialogForm As Form, sFile As String)
        Dim oDialog As Object = Field(oDialogForm, "owner")
        If String.IsNullOrEmpty(sFile) Then
            CType(Field(oDialog, "cancelButton"), Button).PerformClick()
        Else
            CType(Field(oDialog, "fileNameComboBox"), ComboBox).Text = sFile
            CType(Field(oDialog, "openSaveButton"), Button).PerformClick()
        End If
    End Sub

    ''' <summary>A field of the object or of its base classes, public or not.</summary>
    Public Shared Function Field(o As Object, sName As String) As Object
        Dim t As Type = o.GetType
        Do Until t Is Nothing
            Dim f As FieldInfo = t.GetField(sName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        Loop
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        oTimer.Dispose()
    End Sub
End Class
