Namespace Datamate.Mediware.CAS.Domain
    Public Class LabResultBLL
        ''' <summary>The hospital's in-patient samples still to be collected, by nursing station and pickup date.</summary>
        Public Function GetIPSampleCollectionPendingList(ByVal HoCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT NS_CODE, NSC_DESC, PT_NO, PTC_PTNAME, USD_PICKUPDATE, PDC_DESC, BDC_NO, PPC_CONTAINER, SMC_DESC, SampleStatus" &
                                           " FROM IPSampleCollection WHERE HO_CODE = @HoCode AND SampleStatus <> 'Collected' ORDER BY NS_CODE, USD_PICKUPDATE",
                                           New MySqlParameter("@HoCode", HoCode))
        End Function
    End Class
End Namespace
