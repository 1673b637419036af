Imports Cylaza.Mediware.CAS.Domain
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>The FA interface's data: accounts, discount categories and each hospital's mapping between them.</summary>
    Public Class FAInterfaceBLL

        Private Shared Function Connect() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("FAInterface").ConnectionString)
            con.Open()
            Return con
        End Function

        Private Shared Function Fill(ByVal cmd As NpgsqlCommand) As DataTable
            Dim dt As New DataTable
            Using con As NpgsqlConnection = Connect()
                cmd.Connection = con
                dt.Load(cmd.ExecuteReader())
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' The hospital's discount categories: pending ones (pending True, no account), marked ones (pending False), or
        ''' every one (pending False, all "ALL"), narrowed to names that hold the keyword in any case.
        ''' </summary>
        Public Function GetDiscountCategoryMapping(ByVal hospitalCode As String, ByVal pending As Boolean, ByVal all As String, ByVal keyword As String) As DataTable
            Dim cmd As New NpgsqlCommand(
                "SELECT c.NDISCAT_CODE, c.CDISCAT_DESC, a.NACC_CODE, a.CACC_DESC, m.DMARKED_ON" &
                " FROM FA_DISCOUNT_CATEGORY c" &
                " LEFT JOIN FA_DISCOUNT_CATEGORY_MAP m ON m.NDISCAT_CODE = c.NDISCAT_CODE AND m.CHO_CODE = @ho" &
                " LEFT JOIN FA_ACCOUNT_MASTER a ON a.NACC_CODE = m.NACC_CODE" &
                " WHERE (@all OR (m.NDISCAT_CODE IS NULL) = @pending) AND strpos(lower(c.CDISCAT_DESC), lower(@kw)) > 0" &
                " ORDER BY c.CDISCAT_DESC, c.NDISCAT_CODE")
            cmd.Parameters.AddWithValue("ho", hospitalCode)
            cmd.Parameters.AddWithValue("all", Not pending AndAlso all = "ALL")
            cmd.Parameters.AddWithValue("pending", pending)
            cmd.Parameters.AddWithValue("kw", If(keyword, ""))
            Return Fill(cmd)
        End Function

        ''' <summary>Accounts whose name holds the filter in any case.</summary>
        Public Function GetAccountMaster(ByVal filter As String) As DataTable
            Dim cmd As New NpgsqlCommand("SELECT NACC_CODE, CACC_DESC FROM FA_ACCOUNT_MASTER WHERE strpos(lower(CACC_DESC), lower(@f)) > 0 ORDER BY CACC_DESC")
            cmd.Parameters.AddWithValue("f", If(filter, ""))
            Return Fill(cmd)
        End Function

        ''' <summary>
        ''' Sets each item's account for its hospital and category in one transaction; a new or changed
        ''' account is marked now. False, with the error logged, when the save failed.
        ''' </summary>
        Public Function SaveDiscountCategoryMapping(ByVal items As List(Of FAAccountMapDto)) As Boolean
            Try
                Using con As NpgsqlConnection = Connect(), tran As NpgsqlTransaction = con.BeginTransaction()
                    For Each item As FAAccountMapDto In items
                        Dim cmd As New NpgsqlCommand(
                            "INSERT INTO FA_DISCOUNT_CATEGORY_MAP (CHO_CODE, NDISCAT_CODE, NACC_CODE, DMARKED_ON) VALUES (@ho, @cat, @acc, now())" &
                            " ON CONFLICT (CHO_CODE, NDISCAT_CODE) DO UPDATE SET NACC_CODE = EXCLUDED.NACC_CODE, DMARKED_ON = now()" &
                            " WHERE FA_DISCOUNT_CATEGORY_MAP.NACC_CODE <> EXCLUDED.NACC_CODE", con, tran)
                        cmd.Parameters.AddWithValue("ho", item.HospitalCode)
                        cmd.Parameters.AddWithValue("cat", CInt(item.MainCode))
                        cmd.Parameters.AddWithValue("acc", CInt(item.AccountCode1))
                        cmd.ExecuteNonQuery()
                    Next
                    tran.Commit()
                End Using
                Return True
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("FAInterfaceBLL: SaveDiscountCategoryMapping:" & ex.Message, ex, "", "")
                Return False
            End Try
        End Function
    End Class
End Namespace
