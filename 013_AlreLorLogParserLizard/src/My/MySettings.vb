Namespace My
    Partial Class MySettings
    End Class
End Namespace
