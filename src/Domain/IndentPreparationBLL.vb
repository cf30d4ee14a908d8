Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Look-ups of the indent and authorisation screens. The conditions that the page builds
    ''' are ANDed in as they are.
    ''' </summary>
    Public Class IndentPreparationBLL

        ''' <summary>
        ''' Outlets, with CLINIC, the name of the clinic that the outlet transfers to.
        ''' </summary>
        Public Function GetOutlets(ByVal sWhere As String) As DataTable
            Dim sql As String = "SELECT OUTLET.OU_CODE, OUTLET.OUC_DESC, OUTLET.OUC_MHCODE, OUTLET.OUC_STOCK, OUTLET.OUC_TYPE, OUTLET.OUC_TRANSFERCLINIC, MEDHOSPITAL.MHC_DESC CLINIC " &
                "FROM OUTLET LEFT JOIN MEDHOSPITAL ON MEDHOSPITAL.MH_CODE = OUTLET.OUC_TRANSFERCLINIC WHERE 1 = 1"
            Return DataAccess.GetDataTable(DataAccess.AndWhere(sql, sWhere) & " ORDER BY OUTLET.OUC_DESC")
        End Function

        ''' <summary>
        ''' The items with their masters and stock in store stCode; see PharmacyStoreBLL.GetMedicine.
        ''' </summary>
        Public Function GetMedicine(ByVal stCode As String, ByVal sWhere As String, ByVal suCode As String, ByVal medType As String, ByVal pucSlno As String, ByVal sWord As String) As DataTable
            Return New PharmacyStoreBLL().GetMedicine(stCode, sWhere, suCode, medType, pucSlno, sWord)
        End Function

        ''' <summary>
        ''' Suppliers with their currency; with itCode, only the suppliers of that item.
        ''' </summary>
        Public Function GetSupplier(ByVal sWhere As String, ByVal itCode As String, ByVal gstApplicable As String, ByVal sCondition As String) As DataTable
            Dim sql As String = "SELECT SUPPLIER.SU_CODE, SUPPLIER.SUC_NAME, CURRENCY.CR_NAME, SUPPLIER.SUC_CURRENCY, SUPPLIER.SUC_DELIVERY, CURRENCY.CR_RATE, SUPPLIER.SUC_IGST, SUPPLIER.SUC_GSTIN " &
                "FROM SUPPLIER LEFT JOIN CURRENCY ON CURRENCY.CR_CODE = SUPPLIER.SUC_CURRENCY " &
                "WHERE (@p0 = '' OR SUPPLIER.SU_CODE IN (SELECT SU_CODE FROM ITEMSUPPLIER WHERE IT_CODE = @p0))"
            sql = DataAccess.AndWhere(DataAccess.AndWhere(sql, sWhere), sCondition)
            Return DataAccess.GetDataTable(sql & " ORDER BY SUPPLIER.SUC_NAME", If(itCode, "").Trim())
        End Function

        ''' <summary>
        ''' The authorities who approve stock adjustments.
        ''' </summary>
        Public Function GetAuthority(ByVal sWhere As String) As DataTable
            Return DataAccess.GetDataTable(DataAccess.AndWhere("SELECT DA_CODE, DAC_DESC FROM AUTHORITY WHERE 1 = 1", sWhere) & " ORDER BY DAC_DESC")
        End Function

    End Class

End Namespace
