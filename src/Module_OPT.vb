''' <summary>
''' The login of an import and the session of the document being written.
''' </summary>
Module Module_OPT
    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession
End Module
