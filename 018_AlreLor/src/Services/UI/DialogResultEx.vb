Namespace Services.UI
    ''' <summary>
    ''' Same values as System.Windows.Forms.DialogResult.
    ''' </summary>
    Public Enum DialogResultEx
        None = 0
        OK = 1
        Cancel = 2
        Abort = 3
        Retry = 4
        Ignore = 5
        Yes = 6
        No = 7
    End Enum

    ''' <summary>
    ''' Same values as System.Windows.Forms.MessageBoxIcon.
    ''' </summary>
    Public Enum MessageBoxIconEx
        None = 0
        Hand = 16
        Question = 32
        Exclamation = 48
        Asterisk = 64
    End Enum
End Namespace
