' The same framework classes under the WELNONOFRW.FRW names that some files use.

Namespace Global.WELNONOFRW.FRW.CBS_Config
    ''' <summary>
    ''' Each class here only inherits its THEMEPROCBSFRW namesake and declares no member, so
    ''' settings, messages and sequences behave as in the base classes.
    ''' </summary>
    Public Class CBS_Config
        Inherits THEMEPROCBSFRW.FRW.CBS_Config.CBS_Config
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip
        Inherits THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage
        Inherits THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
        Inherits THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTUnAuthorized
    Public Class TTUnAuthorized
        Inherits THEMEPROCBSFRW.FRW.TTUnAuthorized.TTUnAuthorized
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTSeqCreator
    Public Class DAComCon_SeqCreator
        Inherits THEMEPROCBSFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    End Class

    ''' <summary>
    ''' This derives from the THEMEPROCBSFRW clsDAL_SeqCreator, not from the DAComCon_SeqCreator
    ''' just above, so the two WELNONOFRW sequence classes are not related by inheritance.
    ''' </summary>
    Public Class clsDAL_SeqCreator
        Inherits THEMEPROCBSFRW.FRW.TTSeqCreator.clsDAL_SeqCreator
    End Class
End Namespace
