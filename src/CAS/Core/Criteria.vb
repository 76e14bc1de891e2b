Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Filter for a Retrieve call. An empty criteria selects every record.
    ''' </summary>
    Public Class Criteria
    End Class

End Namespace
