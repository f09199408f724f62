' The THEMEPROCBS classes under the WELNONO names that some files use.

Namespace DAL_THEMEPROCBS
    ''' <summary>
    ''' Each class below adds nothing to the class it inherits, so code written against these names
    ''' gets the THEMEPROCBS behaviour unchanged.
    ''' </summary>
    Public Class clsTHEMEPROCBS
        Inherits Global.THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
    End Class
End Namespace

Namespace DAL_WELNONO
    ''' <summary>
    ''' clsWELNONO has the same base as clsTHEMEPROCBS above, so the two differ only in name.
    ''' </summary>
    Public Class clsWELNONO
        Inherits Global.THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
    End Class
End Namespace

Namespace THEMEPROCBSGEN
    Public Class clsTHEMEPROCBSGEN
        Inherits Global.THEMEPROCBS.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    End Class
End Namespace

Namespace WELNONOGEN
    Public Class clsWELNONOGEN
        Inherits Global.THEMEPROCBS.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    End Class
End Namespace

Namespace BRValidation
    Public Class ClsBRValidation
        Inherits Global.THEMEPROCBS.BRValidation.ClsBRValidation
    End Class
End Namespace
