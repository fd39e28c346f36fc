Namespace Cylaza.Mediware.CAS.Core

    Public Class MRDPatientLinkingBLL

        'The patient's block message in DESCR; no row when there is none.
        Public Function CheckPatientMessage(ByVal patientNo As String) As DataTable
            Return GetDataTable("SELECT blockmsg AS descr FROM patient WHERE patientid = @p0 AND blockmsg <> ''", patientNo)
        End Function

    End Class

End Namespace
