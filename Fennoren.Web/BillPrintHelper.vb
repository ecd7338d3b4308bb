Imports System.Data.Common
Imports Fennoren.Web.Help

Namespace Util4BillPrint

    ''' <summary>
    ''' Reads one bill for printing, as the XML text that the bill prints read.
    ''' </summary>
    Public Class BillPrintHelper

        ''' <summary>
        ''' The header of the bill that the table's BDate (yyyy-MM-dd text), BNumber, BSeries
        ''' and SCode name, of that bill type, or "No Record Found".
        ''' </summary>
        Public Shared Function GetBillCopyHeader4Print(ByVal con As DbConnection, ByVal params As Hashtable, ByVal billType As Integer) As String
            Return GetBillCopy4Print("ssp_GetBillCopyHeader4Print", con, params, billType)
        End Function

        ''' <summary>
        ''' The product lines of the same bill, or "No Record Found".
        ''' </summary>
        Public Shared Function GetBillCopyDetail4Print(ByVal con As DbConnection, ByVal params As Hashtable, ByVal billType As Integer) As String
            Return GetBillCopy4Print("ssp_GetBillCopyDetail4Print", con, params, billType)
        End Function

        Private Shared Function GetBillCopy4Print(ByVal procedureName As String, ByVal con As DbConnection, ByVal params As Hashtable, ByVal billType As Integer) As String
            Return Helper.ExecuteScalar(con, Nothing, "SELECT " & procedureName & "(CAST(@p0 AS date), @p1, @p2, @p3, @p4)",
                params("BDate"), params("BNumber"), params("BSeries"), params("SCode"), billType)
        End Function

    End Class

End Namespace
