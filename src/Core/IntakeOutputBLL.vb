Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Every method opens its own connection through DataAccess, and only SaveNewInoutEntry writes.
    ''' It does all of its writes in one transaction, so an entry and its items are stored together
    ''' or not at all.
    ''' </summary>
    Public Class IntakeOutputBLL

        ''' <summary>The chart's category headings and their keys (one row). The page passes "" for sKey; there is one chart.</summary>
        Public Function GetInTakeOutputMaster(ByVal sKey As String) As DataTable
            ' The key takes no part in the query, so every column of io_master comes back and
            ' callers read the headings by column name.
            Return GetDataTable("SELECT * FROM io_master")
        End Function

        ''' <summary>
        ''' The item rows of the patient's entries, with the item names and the user's name.
        ''' bLatestOfUser: only the rows of the latest entry that sUserCode made today, else every entry of the patient.
        ''' The page passes "" for sSlno; every entry is read.
        ''' </summary>
        Public Function GetPreviousEntryForPatient(ByVal sIpNo As String, ByVal sSlno As String, ByVal sUserCode As String, ByVal bLatestOfUser As Boolean) As DataTable
            ' When @latest is false, NOT @latest is true and every entry of the patient matches.
            ' When it is true, only the entry with this user's highest SLNO dated at or after
            ' today's midnight matches. If the user has no entry today, the subquery yields NULL
            ' and no row matches. For example, if SLNO 5 is dated today and SLNO 6 yesterday, 5 is
            ' chosen. PostgreSQL folds the unquoted aliases to lower case, and DataRow lookup
            ' ignores case, so callers may read "SLNO" or "BymItem". Where no code was stored, the
            ' LEFT JOINs leave the name null.
            Return GetDataTable("SELECT e.slno, e.weight, i.inslno, to_char(i.intime, 'HH12:MI AM') AS intime, " &
                                "i.item_or, bym.itemname AS bymitem, i.value_ora, i.item_par, ivi.itemname AS iviitem, i.value_par, " &
                                "i.ion_bladder, i.out_urine, i.ion_giloseryantube, i.ioc_giloseotheritcode, glo.itemname AS gilotheritem, " &
                                "i.ion_giloseother, i.ioc_gilosestool, i.ion_drain, i.ioc_remarks, " &
                                "to_char(i.intime, 'DD/MM/YYYY HH12:MI:SS AM') AS indatetime, e.us_code, u.usc_name " &
                                "FROM io_entries e JOIN io_entry_items i ON i.slno = e.slno JOIN users u ON u.us_code = e.us_code " &
                                "LEFT JOIN io_items bym ON bym.itemcode = i.item_or LEFT JOIN io_items ivi ON ivi.itemcode = i.item_par " &
                                "LEFT JOIN io_items glo ON glo.itemcode = i.ioc_giloseotheritcode " &
                                "WHERE e.ipno = @ipno AND (NOT @latest OR e.slno = (SELECT max(slno) FROM io_entries " &
                                "WHERE ipno = @ipno AND us_code = @user AND indate >= @today)) " &
                                "ORDER BY e.slno, i.intime, i.inslno",
                                New NpgsqlParameter("ipno", sIpNo), New NpgsqlParameter("user", sUserCode),
                                New NpgsqlParameter("latest", bLatestOfUser), New NpgsqlParameter("today", Date.Today))
        End Function

        ''' <summary>The items of a category (its key in the chart's master row) whose names contain sSearch, for the page's item pickers.</summary>
        Public Function GetIntakeOutputItems(ByVal sCategKey As String, ByVal sSearch As String) As DataTable
            ' strpos finds the text anywhere in the name once both are lowered, so "a" matches
            ' "Ringer Lactate". The text is taken literally, and % or _ are not wildcards here.
            Return GetDataTable("SELECT itemcode, itemname FROM io_items WHERE categkey = @key AND strpos(lower(itemname), lower(@search)) > 0 ORDER BY itemname",
                                New NpgsqlParameter("key", sCategKey), New NpgsqlParameter("search", sSearch))
        End Function

        ''' <summary>The sums of each saved entry of the patient.</summary>
        Public Function GetSumDataForIntakeOutput(ByVal sIpNo As String) As DataTable
            ' The database assigns SLNO on insert, so the rows come in the order in which the
            ' entries were first saved. An update keeps its SLNO and its place.
            Return GetDataTable("SELECT slno, ora_sum, par_sum, intake_sum, isn_bladder, uri_sum, isn_giloseryantube, isn_giloseother, " &
                                "drain_sum, output_sum, balance FROM io_entries WHERE ipno = @ipno ORDER BY slno",
                                New NpgsqlParameter("ipno", sIpNo))
        End Function

        ''' <summary>
        ''' Saves the entry and its items: an entry with an SLNO is updated and its items replaced, one without gets a new SLNO.
        ''' Returns the entry with its SLNO, or Nothing when it could not be saved.
        ''' </summary>
        Public Function SaveNewInoutEntry(ByVal objDto As IntakeOutputDto) As IntakeOutputDto
            ' Any failure, whether opening, any command or the commit, ends in the Catch and turns
            ' into Nothing, so callers test for Nothing rather than catch.
            Try
                ' The transaction is disposed before the connection. If Commit is not reached,
                ' disposing it rolls back, so a failed item insert leaves neither a new header row
                ' nor deleted items.
                Using con = OpenConnection(), tran = con.BeginTransaction()
                    Dim sSql As String
                    ' Nothing or an empty SLNO means a new entry. Otherwise the row with that SLNO
                    ' is updated, and its ipno, user, hospital code and indate stay as first
                    ' stored.
                    If String.IsNullOrEmpty(objDto.SLNO) Then
                        sSql = "INSERT INTO io_entries (ipno, us_code, hocode, indate, weight, ora_sum, par_sum, intake_sum, isn_bladder, uri_sum, " &
                               "isn_giloseryantube, isn_giloseother, drain_sum, output_sum, balance) VALUES (@ipno, @user, @hocode, @indate, @weight, " &
                               "@ora, @par, @intake, @bladder, @uri, @ryans, @other, @drain, @output, @balance) RETURNING slno"
                    Else
                        sSql = "UPDATE io_entries SET weight = @weight, ora_sum = @ora, par_sum = @par, intake_sum = @intake, isn_bladder = @bladder, " &
                               "uri_sum = @uri, isn_giloseryantube = @ryans, isn_giloseother = @other, drain_sum = @drain, output_sum = @output, " &
                               "balance = @balance WHERE slno = @slno RETURNING slno"
                    End If
                    Using cmd As New NpgsqlCommand(sSql, con, tran)
                        With cmd.Parameters
                            .AddWithValue("ipno", objDto.IPNO)
                            .AddWithValue("user", objDto.US_CODE)
                            ' A parameter value cannot be Nothing, so a missing hospital code is
                            ' sent as DBNull and stored as NULL. CObj lets If choose between a
                            ' String and DBNull.
                            .AddWithValue("hocode", If(CObj(objDto.MultiHospitalCode), DBNull.Value))
                            .AddWithValue("indate", objDto.INDATE)
                            .AddWithValue("weight", objDto.WEIGHT)
                            .AddWithValue("ora", objDto.ORA_SUM)
                            .AddWithValue("par", objDto.PAR_SUM)
                            .AddWithValue("intake", objDto.INTAKE_SUM)
                            .AddWithValue("bladder", objDto.ISN_BLADDER)
                            .AddWithValue("uri", objDto.URI_SUM)
                            .AddWithValue("ryans", objDto.ISN_GILOSERYANTUBE)
                            .AddWithValue("other", objDto.ISN_GILOSEOTHER)
                            .AddWithValue("drain", objDto.DRAIN_SUM)
                            .AddWithValue("output", objDto.OUTPUT_SUM)
                            .AddWithValue("balance", objDto.BALANCE)
                            ' Val gives 0 for an empty SLNO. The INSERT text has no @slno, so this
                            ' value is used only by the UPDATE.
                            .AddWithValue("slno", Val(objDto.SLNO))
                        End With
                        ' Both statements return slno, so ExecuteScalar gives the new or existing
                        ' number. It is written into the passed DTO at once, so that object
                        ' carries it even if a later step fails and Nothing is returned.
                        objDto.SLNO = CStr(cmd.ExecuteScalar())
                    End Using
                    Dim iSlno = CInt(objDto.SLNO)
                    ' Items are replaced, not merged. Every item row of the entry is deleted and
                    ' the DTO's list is inserted again, so a row dropped from the list is gone
                    ' after saving. For a new entry the delete finds nothing.
                    Using cmd As New NpgsqlCommand("DELETE FROM io_entry_items WHERE slno = @slno", con, tran)
                        cmd.Parameters.AddWithValue("slno", iSlno)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' An empty InOutItem list leaves the entry without item rows.
                    For Each objItem In objDto.InOutItem
                        Using cmd As New NpgsqlCommand("INSERT INTO io_entry_items (slno, intime, item_or, value_ora, item_par, value_par, ion_bladder, " &
                                                       "out_urine, ion_giloseryantube, ioc_giloseotheritcode, ion_giloseother, ioc_gilosestool, ion_drain, ioc_remarks) " &
                                                       "VALUES (@slno, @intime, NULLIF(@item_or, ''), @value_ora, NULLIF(@item_par, ''), @value_par, @bladder, " &
                                                       "@urine, @ryans, NULLIF(@other_item, ''), @other, @stool, @drain, @remarks)", con, tran)
                            With cmd.Parameters
                                .AddWithValue("slno", iSlno)
                                .AddWithValue("intime", objItem.INTIME)
                                ' Both Nothing and "" become NULL through NULLIF in the SQL, so
                                ' the reads find no item name for them. The tests expect a code
                                ' with no io_items row to fail the whole save.
                                .AddWithValue("item_or", If(objItem.ITEM_OR, ""))
                                .AddWithValue("value_ora", objItem.VALUE_ORA)
                                .AddWithValue("item_par", If(objItem.ITEM_PAR, ""))
                                .AddWithValue("value_par", objItem.VALUE_PAR)
                                .AddWithValue("bladder", objItem.ION_BLADDER)
                                .AddWithValue("urine", objItem.OUT_URINE)
                                .AddWithValue("ryans", objItem.ION_GILOSERYANTUBE)
                                .AddWithValue("other_item", If(objItem.IOC_GILOSEOTHERITCODE, ""))
                                .AddWithValue("other", objItem.ION_GILOSEOTHER)
                                ' Stool and remarks have no NULLIF, so a missing value is stored
                                ' as an empty string.
                                .AddWithValue("stool", If(objItem.IOC_GILOSESTOOL, ""))
                                .AddWithValue("drain", objItem.ION_DRAIN)
                                .AddWithValue("remarks", If(objItem.IOC_REMARKS, ""))
                            End With
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    ' Commit comes only after the header and every item have been written.
                    tran.Commit()
                End Using
                Return objDto
            Catch ex As Exception
                ' Module and user are passed empty, so the log line carries only the method name
                ' and the exception.
                Call New GenFunction().AddToLogFile("Method : SaveNewInoutEntry , Exception: " & ex.Message, ex, "", "")
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
