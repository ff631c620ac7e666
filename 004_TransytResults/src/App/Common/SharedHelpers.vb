Namespace App.Common
''' <summary>
''' Facts about the installation shared across the program.
''' </summary>
Friend Class SharedHelpers

    ''' <summary>
    ''' The folder the program was started from, where its DLLs and guides are installed.
    ''' </summary>
    Public Shared ReadOnly Property ApplicationLocation As String
        Get
            Return System.Windows.Forms.Application.StartupPath
        End Get
    End Property

End Class
End Namespace
