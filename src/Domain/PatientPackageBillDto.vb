Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Identifies the iptrans rows to link to a package: Ipno, Transtype and Billslno must match,
    ''' and Pkcode is the code written to them.
    ''' </summary>
    Public Class PatientPackageBillDto
        Public Property Ipno As String
        Public Property Transtype As String
        Public Property Billslno As String
        ''' <summary>
        ''' Billcnt through Itcdocno are optional; left Nothing, they match any value.
        ''' </summary>
        Public Property Billcnt As String
        Public Property Itemcode As String
        Public Property Doctype As String
        Public Property Itcslno As String
        Public Property Itcdocno As String
        Public Property Pkcode As String
        Public Property Occupby As String
        Public Property OccupDate As DateTime
        Public Property ReleaseDate As DateTime
        Public Property ReleaseType As String
        Public Property Addrow As String
        Public Property MultiHospitalCode As String
    End Class

End Namespace
