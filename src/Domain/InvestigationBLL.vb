Namespace Cylaza.Mediware.CAS.Domain

    Public Class InvestigationBLL
    End Class

End Namespace
