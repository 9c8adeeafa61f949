Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core
    ' The pharmacy store's data, read and written on PostgreSQL through the connection string PharmacyStore.
    Public Class PharmacyStoreBLL
        ''' <summary>
        ''' Read once per instance as it is constructed; if the config has no PharmacyStore entry,
        ''' ConnectionStrings returns Nothing and constructing the class throws a
        ''' NullReferenceException.
        ''' </summary>
        Private ReadOnly connectionString As String = ConfigurationManager.ConnectionStrings("PharmacyStore").ConnectionString

        Private Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(connectionString)
                Using cmd As New NpgsqlCommand(sql, con)
                    For i As Integer = 0 To values.Length - 1
                        cmd.Parameters.AddWithValue("p" & i, values(i))
                    Next
                    Using da As New NpgsqlDataAdapter(cmd)
                        ' Fill opens the closed connection itself and closes it again, so no
                        ' explicit Open is needed here.
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        Public Function GetParamForRateEditing() As DataTable
            ' Returns every row of PARAMETERS, since no WHERE clause narrows it.
            Return GetDataTable("SELECT HON_INVENTORYDECIMAL, HOC_LOGREASON FROM PARAMETERS")
        End Function

        Public Function GetMedItems(ByVal strFilter As String) As DataTable
            ' strFilter is spliced into the SQL text after WHERE 1 = 1, so it must be empty or
            ' begin with a conjunction such as AND and refer to the alias MEDDESC; an empty filter
            ' returns every item, sorted by description.
            Return GetDataTable("SELECT MEDDESC.IT_CODE, MEDDESC.ITC_DESC, MEDDESC.ITC_ALIAS, MEDDESC.ITC_MRPLESS_STOCKVAL FROM ITEM_MASTER MEDDESC WHERE 1 = 1 " & strFilter & " ORDER BY MEDDESC.ITC_DESC")
        End Function

        Public Function GetTax(ByVal strFilter As String) As DataTable
            ' The one value binds to @p0, which appears twice, giving a case-insensitive substring
            ' match on either description or code: a filter of 12 finds a tax described as GST
            ' 12%, and an empty filter matches every row.
            Return GetDataTable("SELECT TX_CODE, TXC_DESC FROM TAX_MASTER WHERE UPPER(TXC_DESC) LIKE '%' || UPPER(@p0) || '%' OR UPPER(TX_CODE) LIKE '%' || UPPER(@p0) || '%' ORDER BY TXC_DESC", strFilter)
        End Function

        Public Function GetItemCatDetailsForRateEditing(ByVal itemCode As String, ByVal storeCounter As String) As DataTable
            ' Looks the item up by IT_CODE alone; the inner joins return no row when its category
            ' or group is missing.
            Return GetDataTable("SELECT C.MC_CODE, C.MCC_DESC, G.MG_CODE, G.MGC_DESC, I.ITN_MARGIN, I.ITC_ALIAS FROM ITEM_MASTER I JOIN ITEM_CATEGORY C ON C.MC_CODE = I.MC_CODE JOIN ITEM_GROUP G ON G.MG_CODE = I.MG_CODE WHERE I.IT_CODE = @p0", itemCode)
        End Function

        Public Function GetMinMaxRateForRateEditing(ByVal itemCode As String, ByVal storeCounter As String) As DataTable
            Return GetDataTable("SELECT ITN_PURMINRATE, ITN_PURMAXRATE, ITN_MRPMINRATE, ITN_MRPMAXRATE FROM ITEM_MASTER WHERE IT_CODE = @p0", itemCode)
        End Function

        Public Function GetItemStockDetailsByItemCodeForRateEditing(ByVal itemCode As String, ByVal storeCounter As String) As DataTable
            ' storeCounter binds to @p0 and itemCode to @p1, the reverse of the argument order.
            ' The left join keeps batches whose tax code has no TAX_MASTER row, and COALESCE turns
            ' their missing description into an empty string.
            Return GetDataTable("SELECT S.BATCH_NO, S.EXP_DATE, S.PUR_TYPE, S.PUR_RATE, S.MRP_TYPE, S.MRP, S.ORIGINAL_MRP, S.TX_CODE, COALESCE(T.TXC_DESC, '') AS TXC_DESC, S.DOC_NO, S.DOC_TYPE, S.SL_NO FROM STOCK_BATCH S LEFT JOIN TAX_MASTER T ON T.TX_CODE = S.TX_CODE WHERE S.SC_CODE = @p0 AND S.IT_CODE = @p1 ORDER BY S.EXP_DATE, S.BATCH_NO, S.SL_NO", storeCounter, itemCode)
        End Function

        ' Writes the edited rates of each batch and logs the edit with its remark, in one transaction.
        Public Function SaveRateEditing(ByVal lstRateEditing As List(Of RateEditingDto), ByVal itemCode As String, ByVal storeCounter As String, ByVal itemDesc As String, ByVal remark As String) As Boolean
            ' Any failure lands in the catch below, which logs it and returns False instead of
            ' throwing.
            Try
                Using con As New NpgsqlConnection(connectionString)
                    con.Open()
                    ' The transaction spans every update and the log insert; if anything throws
                    ' before Commit, disposing it uncommitted rolls all of them back.
                    Using trans As NpgsqlTransaction = con.BeginTransaction()
                        For Each dto As RateEditingDto In lstRateEditing
                            ' Each row is found by the batch's full key of store counter, item,
                            ' document number, document type and serial number; an update that
                            ' matches no row changes nothing and raises no error.
                            Using cmd As New NpgsqlCommand("UPDATE STOCK_BATCH SET EXP_DATE = @exp, PUR_TYPE = @purtype, PUR_RATE = @purrate, MRP_TYPE = @mrptype, MRP = @mrp, ORIGINAL_MRP = @orgmrp, TX_CODE = @tax WHERE SC_CODE = @sc AND IT_CODE = @item AND DOC_NO = @docno AND DOC_TYPE = @doctype AND SL_NO = @slno", con, trans)
                                cmd.Parameters.AddWithValue("exp", dto.ExpDate)
                                cmd.Parameters.AddWithValue("purtype", dto.PurType)
                                cmd.Parameters.AddWithValue("purrate", dto.PurRate)
                                cmd.Parameters.AddWithValue("mrptype", dto.MrpType)
                                cmd.Parameters.AddWithValue("mrp", dto.Mrp)
                                cmd.Parameters.AddWithValue("orgmrp", dto.OriginalMrp)
                                cmd.Parameters.AddWithValue("tax", dto.TaxCode)
                                cmd.Parameters.AddWithValue("sc", storeCounter)
                                cmd.Parameters.AddWithValue("item", itemCode)
                                cmd.Parameters.AddWithValue("docno", dto.ItemDocNo)
                                cmd.Parameters.AddWithValue("doctype", dto.DocType)
                                ' SlNo is text on the DTO but an integer in the key, so a value
                                ' such as x throws here.
                                cmd.Parameters.AddWithValue("slno", CInt(dto.SlNo))
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                        ' Written after the updates in the same transaction, the log row is kept
                        ' only when every update went through; with an empty list it is still
                        ' written and committed.
                        Using cmd As New NpgsqlCommand("INSERT INTO RATE_EDIT_LOG (SC_CODE, IT_CODE, ITC_DESC, RLC_REMARK) VALUES (@sc, @item, @desc, @remark)", con, trans)
                            cmd.Parameters.AddWithValue("sc", storeCounter)
                            cmd.Parameters.AddWithValue("item", itemCode)
                            cmd.Parameters.AddWithValue("desc", itemDesc)
                            cmd.Parameters.AddWithValue("remark", remark)
                            cmd.ExecuteNonQuery()
                        End Using
                        trans.Commit()
                    End Using
                End Using
                Return True
            Catch err As Exception
                Dim _genFun As New GenFunction
                ' The log line names this method through reflection and gives the request URL;
                ' user code and page name go in empty.
                _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & err.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), err, "", "")
                Return False
            End Try
        End Function
    End Class
End Namespace
