Namespace Global.Class_IHSencryption
    ''' <summary>
    ''' CheckSN creates this and calls nothing on it.
    ''' </summary>
    Public Class Class_IHSencodeDecode
    End Class
End Namespace
