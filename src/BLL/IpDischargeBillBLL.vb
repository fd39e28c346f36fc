Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    Public Class IpDischargeBillBLL

        ''' <summary>
        ''' Holds its own quotes since it is spliced into the SQL text rather than bound; HH12 with
        ''' AM gives a 12-hour time with its AM or PM marker.
        ''' </summary>
        Private Const DateTimeFormat As String = "'DD/MM/YYYY HH12:MI:SS AM'"

        'The patient's latest admission.
        Public Function GetPatientAdmission(ByVal patientId As String) As DataTable
            ' The inner join gives an empty table for a patient with no admission.
            Return GetDataTable("SELECT p.*, a.*, to_char(a.admitdate, 'DD/MM/YYYY HH24:MI') AS admitdt FROM patient p JOIN admission a ON a.patientid = p.patientid " &
                                "WHERE p.patientid = @p0 ORDER BY a.admitdate DESC LIMIT 1", patientId)
        End Function

        Public Function GetAppliedPackages(ByVal ipno As String) As DataTable
            Return GetDataTable("SELECT detcode, pkcode, pkname, amount, to_char(stdate, 'DD/MM/YYYY') AS stdate, duration, " &
                                "to_char(enddate, 'DD/MM/YYYY') AS enddate, appamount FROM ippackage WHERE ipno = @p0 ORDER BY stdate", ipno)
        End Function

        'The admission's items; with a detcode only those dated within that applied package, each row carrying its code.
        'incl: covered by pkcode now; color: Y where another package covers it.
        Public Function GetPackageBillItems(ByVal ipno As String, ByVal detcode As String, ByVal pkcode As String) As DataTable
            ' An empty detcode joins no package, so every row stays and rowpkcode is the row's own
            ' code. For pkcode PK01: a PK01 row gives incl true, color N; a PK02 row gives incl
            ' false, color Y.
            Return GetDataTable("SELECT t.*, to_char(t.transdate, " & DateTimeFormat & ") AS transdt, to_char(t.releasedate, " & DateTimeFormat & ") AS releasedt, " &
                                "(@p2 <> '' AND t.pkcode = @p2) AS incl, CASE WHEN t.pkcode IN ('', @p2) THEN 'N' ELSE 'Y' END AS color, " &
                                "COALESCE(k.pkcode, t.pkcode) AS rowpkcode FROM iptrans t LEFT JOIN ippackage k ON k.detcode::text = @p1 " &
                                "WHERE t.ipno = @p0 AND (@p1 = '' OR t.transdate::date BETWEEN k.stdate AND k.enddate) ORDER BY t.transdate", ipno, detcode, pkcode)
        End Function

        ''' <summary>
        ''' Returns the text True, or the exception's message after a rollback that undoes all three
        ''' steps.
        ''' </summary>
        Public Function SavePatientPackageBillDetails(ByVal list As List(Of PatientPackageBillDto), ByVal reason As String, ByVal pkcode As String, ByVal totalAmount As Double, ByVal ipno As String) As String
            Using con = OpenConnection(), tran = con.BeginTransaction()
                Try
                    ' Clearing the package's links first lets items left out of the list drop out
                    ' of it.
                    NewCommand(con, "UPDATE iptrans SET pkcode = '' WHERE ipno = @p0 AND pkcode = @p1", ipno, pkcode).ExecuteNonQuery()
                    For Each item In list
                        ' An optional key left Nothing is bound as '', and '' IN ('', col) matches
                        ' any value, so that key is not checked.
                        NewCommand(con, "UPDATE iptrans SET pkcode = @p0 WHERE ipno = @p1 AND transtype = @p2 AND billslno = @p3 AND @p4 IN ('', billcnt) " &
                                   "AND @p5 IN ('', itemcode) AND @p6 IN ('', doctype) AND @p7 IN ('', itcslno) AND @p8 IN ('', itcdocno)",
                                   item.Pkcode, item.Ipno, item.Transtype, item.Billslno, If(item.Billcnt, ""), If(item.Itemcode, ""),
                                   If(item.Doctype, ""), If(item.Itcslno, ""), If(item.Itcdocno, "")).ExecuteNonQuery()
                    Next
                    ' Matching no package row is not an error.
                    NewCommand(con, "UPDATE ippackage SET totamount = @p0, reason = @p1 WHERE ipno = @p2 AND pkcode = @p3", totalAmount, reason, ipno, pkcode).ExecuteNonQuery()
                    tran.Commit()
                    Return "True"
                Catch ex As Exception
                    tran.Rollback()
                    Return ex.Message
                End Try
            End Using
        End Function

    End Class

End Namespace
