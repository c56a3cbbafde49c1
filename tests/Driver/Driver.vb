''' <summary>
''' Runs xmlReader.exe, laid out beside it, through its own entry point in this process, so that the
''' program sees this process's command line and folder as its own, and reports what it shows on
''' standard output: "FORM type|title|control texts|invoice number" for a form, then "MSG text" for
''' each message box (answered OK) and, with DRIVER_CLIP=1, "CLIP text" for what it left on the
''' clipboard. DRIVER_CLICK names the buttons (separated by commas) that are clicked on the forms
''' that have them, DRIVER_PICK the file that a file dialog picks (cancelled when empty). The topmost
''' form is closed once reported.
''' </summary>
Module Driver
    <STAThread>
    Sub Main(args As String())
        Dim sClicks As String() = (Environment.GetEnvironmentVariable("DRIVER_CLICK") & "").Split(","c)
        Dim oWatch As New Watcher(
            Sub(oForm)
                Dim oInvNo = Type.GetType("Inv_Reader.ModThis, xmlReader").GetField("sInvNo").GetValue(Nothing)
                Console.WriteLine("FORM " & oForm.GetType.Name & "|" & oForm.Text & "|" & String.Join("|", Texts(oForm)) & "|" & oInvNo)
                Dim oButton As Button = AllControls(oForm).OfType(Of Button).FirstOrDefault(Function(b) sClicks.Contains(b.Text.Trim))
                If oForm.GetType.Name = "DialogForm" Then
                    Watcher.PickFile(oForm, Environment.GetEnvironmentVariable("DRIVER_PICK"))
                ElseIf oButton IsNot Nothing Then
                    Try
                        oButton.PerformClick()
                    Catch ex As Exception
                        Console.WriteLine("ERROR " & ex.ToString.Replace(vbLf, " "))
                    End Try
                End If
            End Sub, True)
        AppDomain.CurrentDomain.ExecuteAssembly(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xmlReader.exe"), args)
        For Each sMessage As String In oWatch.Messages
            Console.WriteLine("MSG " & sMessage.Replace(vbCr, "").Replace(vbLf, " "))
        Next
        If Environment.GetEnvironmentVariable("DRIVER_CLIP") = "1" Then Console.WriteLine("CLIP " & Clipboard.GetText().Replace(vbCr, "").Replace(vbLf, " "))
    End Sub

    Function AllControls(oControl As Control) As IEnumerable(Of Control)
        Return oControl.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>The texts of the form's controls; a grid gives one text for each row, its cells joined by commas.</summary>
    Function Texts(oForm As Form) As IEnumerable(Of String)
        Return AllControls(oForm).SelectMany(Function(c) If(TypeOf c Is DataGridView,
            CType(c, DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell).Select(Function(x) x.Value))),
            {c.Text})).Where(Function(s) s <> "")
    End Function
End Module
