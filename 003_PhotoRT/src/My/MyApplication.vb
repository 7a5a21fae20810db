Namespace My

    ''' <summary>
    ''' With a Sub Main of its own (MyType WindowsFormsWithCustomSubMain) My.Application is a
    ''' ConsoleApplicationBase, which has no OpenForms; the program's windows are listed here as in
    ''' a Windows Forms application.
    ''' </summary>
    Partial Friend Class MyApplication
        Public ReadOnly Property OpenForms As FormCollection
            Get
                Return System.Windows.Forms.Application.OpenForms
            End Get
        End Property
    End Class

End Namespace
