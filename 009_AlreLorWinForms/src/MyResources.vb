Namespace My.Resources
    ''' <summary>The project's resources as My.Resources.Resources.</summary>
    Friend Class Resources
        Inherits Global.AlreLor.WinForms.Resources
    End Class
End Namespace
