Namespace Cylaza.Mediware.CAS.Domain

    Public Class InsuranceBLL
    End Class

End Namespace
