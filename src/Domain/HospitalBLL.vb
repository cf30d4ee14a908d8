Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' What HospitalBLL.Retrieve selects by; the page asks for every hospital row.
    ''' </summary>
    Public Class Criteria
    End Class

    Public Class HospitalDto
        Public Property HospitalDecimal As String
        Public Property Hon_Inventorydecimal As String
    End Class

    Public Class HospitalBLL

        ''' <summary>
        ''' The hospital rows with their decimal settings.
        ''' </summary>
        Public Function Retrieve(ByVal theCriteria As Criteria) As List(Of HospitalDto)
            Dim theList As New List(Of HospitalDto)
            For Each dr As DataRow In New PharmacyStoreBLL().GetInventorySettingsForHospital().Rows
                theList.Add(New HospitalDto With {.HospitalDecimal = dr("HON_DECIMAL").ToString(), .Hon_Inventorydecimal = dr("HON_INVENTORYDECIMAL").ToString()})
            Next
            Return theList
        End Function

    End Class

    Public Class IndentHospitalSettingsDto
        Public Property HospitalDecimal As String
        Public Property HospitalInventoryDecimal As String
    End Class

    Public Class IndentBLL

        ''' <summary>
        ''' The hospital's decimal settings, as the indent screens read them.
        ''' </summary>
        Public Function GetHospitalSettings() As IndentHospitalSettingsDto
            Dim theHospital As HospitalDto = New HospitalBLL().Retrieve(New Criteria)(0)
            Return New IndentHospitalSettingsDto With {.HospitalDecimal = theHospital.HospitalDecimal, .HospitalInventoryDecimal = theHospital.Hon_Inventorydecimal}
        End Function

    End Class

End Namespace
