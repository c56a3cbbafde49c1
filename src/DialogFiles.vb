''' <summary>
''' The dialog in which the user picks the invoice file to open (.xml, .inv, .ofd, .zip), starting
''' in Q_Folder, or in the dialog's default folder when it is empty. OK returns the chosen path in
''' Q_FileName.
''' </summary>
Public Class DialogFiles
    Inherits Form
    Dim iJob As Short = 0
    Dim sFolder As String = ""
    Dim sFileName As String = ""

    Public WriteOnly Property Q_Job As Short
        Set(value As Short)
            iJob = value
        End Set
    End Property
    Public WriteOnly Property Q_Folder As String
        Set(value As String)
            sFolder = value
        End Set
    End Property
    Public ReadOnly Property Q_FileName As String
        Get
            Return sFileName
        End Get
    End Property

    ''' <summary>
    ''' Shows the system's file dialog in place of this form and keeps its result in DialogResult.
    ''' </summary>
    Public Shadows Function ShowDialog() As DialogResult
        Using oDialog As New OpenFileDialog
            oDialog.Filter = "数电票文件 (*.xml;*.inv;*.ofd;*.zip)|*.xml;*.inv;*.ofd;*.zip"
            If Not String.IsNullOrEmpty(sFolder) Then oDialog.InitialDirectory = sFolder
            Me.DialogResult = oDialog.ShowDialog()
            If Me.DialogResult = DialogResult.OK Then sFileName = oDialog.FileName
        End Using
        Return Me.DialogResult
    End Function
End Class
