' Stand-in for the VB6 migration library (CodeArchitects.VB6Library), which no registry serves:
' only App6.EXEName, the member the grid calls.
Namespace Global.CodeArchitects.VB6Library.VB6Methods
    Public NotInheritable Class App6
        ''' <summary>The running program's file name without its extension, as VB6's App.EXEName.</summary>
        Public Shared ReadOnly Property EXEName As String
            Get
                Return IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location)
            End Get
        End Property
    End Class
End Namespace
