''' <summary>
''' Builds SQL text for an event table and its descriptor tables, sends it through the SqlInterface
''' passed to each call, and returns the result. Three methods read from event: the four key columns
''' of rows ending before a given day, every end time in order, or end times before today. The Del
''' methods each remove rows from one table that match service_id and event_id, and two of them also
''' match the transport stream and network ids. No method calls another and the class keeps no
''' state, so the caller picks the order of deletes. Only GetDelRecord handles its own errors; the
''' other methods rethrow.
''' </summary>
Public Class commonDB

#Region "Public Function/Sub"

    '*****************************************
    '削除レコード取得
    '*****************************************
    Public Function GetDelRecord(ByVal DbAccess As SqlInterface _
                                       , ByVal datDelDate As Date _
                                       ) As DataTable

        ' Each call builds a new StringBuilder, so calls on one instance do not share any text.
        Dim myCmd As New Text.StringBuilder
        Dim ret As DataTable

        Try

            ' AppendLine ends each fragment with a line break. That break, plus the spaces inside
            ' the fragments, keeps keywords and values apart in the final SQL.
            myCmd.AppendLine("SELECT ")
            ' These four columns are the parameter set of DelEvent and DelEventGroupEventNet. Each
            ' returned row therefore supplies every key those deletes need.
            myCmd.AppendLine("     service_id ")
            myCmd.AppendLine("    ,event_id ")
            myCmd.AppendLine("    ,transport_stream ")
            myCmd.AppendLine("    ,original_network_id ")
            myCmd.AppendLine("FROM event ")
            myCmd.AppendLine("WHERE ")
            ' The # delimiters make this an Access SQL date literal. Only the date part of
            ' datDelDate is kept and the test is strict, so an entry ending at 10:00 on that same
            ' day is kept; only entries ending before that day's midnight are returned. The
            ' invariant culture keeps the slashes and the Gregorian year whatever the user's culture.
            myCmd.AppendLine("     event_etime < #" & datDelDate.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture) & "# ")

            ' Every method in this class passes -1 as the second argument to ExecuteSql.
            ret = DbAccess.ExecuteSql(myCmd.ToString, -1)

        Catch ex As Exception
            ' Any exception from building or running the query ends here, whatever its cause. The
            ' user sees the same error dialog and the method returns Nothing, so a caller must
            ' test for Nothing before reading rows.
            MessageBox.Show("サポート外のＤＢ形式です。", "ＤＢエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ret = Nothing
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Returns event_etime for every row in event, because there is no WHERE clause. ORDER BY sorts
    ''' ascending, so end times stored as day 3, day 1 and day 2 come back as day 1, day 2, day 3.
    ''' </summary>
    Public Function GetAllRecord(ByVal DbAccess As SqlInterface) As DataTable

        Dim myCmd As New Text.StringBuilder
        Dim ret As DataTable

        Try

            myCmd.AppendLine("SELECT ")
            myCmd.AppendLine("     event_etime ")
            myCmd.AppendLine("FROM event ")
            myCmd.AppendLine("ORDER BY ")
            myCmd.AppendLine("     event_etime ")

            ' An empty event table gives an empty result, not an error.
            ret = DbAccess.ExecuteSql(myCmd.ToString, -1)

        Catch ex As Exception
            ' A bare Throw passes the original exception up with its stack trace. Unlike
            ' GetDelRecord, no dialog is shown here.
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Uses the same strict, date-only cutoff as GetDelRecord, but the date is fixed to the current
    ''' day and only the end time column is selected.
    ''' </summary>
    Public Function GetPastRecord(ByVal DbAccess As SqlInterface) As DataTable

        Dim myCmd As New Text.StringBuilder
        Dim ret As DataTable

        Try

            myCmd.AppendLine("SELECT ")
            myCmd.AppendLine("     event_etime ")
            myCmd.AppendLine("FROM event ")
            myCmd.AppendLine("WHERE ")
            ' Now.Date drops the time of day. A run at 15:30 therefore compares against that day's
            ' midnight, and entries ending earlier the same day are not returned.
            myCmd.AppendLine("     event_etime < #" & Now.Date.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture) & "# ")

            ret = DbAccess.ExecuteSql(myCmd.ToString, -1)

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function


    ''' <summary>
    ''' Removes every row of audio_component_desc whose service_id and event_id both match. If no
    ''' row matches, the statement simply affects nothing.
    ''' </summary>
    Public Function DelAudioComponent(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM audio_component_desc ")
            myCmd.AppendLine("WHERE ")
            ' Both Long values go in as bare numbers without quotes, so the columns are compared
            ' numerically.
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ' The ExecuteSql result is converted with CInt before it is returned. If ExecuteSql
            ' throws, the Catch rethrows and no value is returned.
            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Filters on service_id and event_id only. Rows with those two values are removed whatever
    ''' transport stream or network they came from.
    ''' </summary>
    Public Function DelComponent(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM component_desc ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ' Same execution and conversion path as DelAudioComponent, aimed at component_desc.
            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Clears content_desc rows for one service_id and event_id pair with the same two-key WHERE
    ''' clause.
    ''' </summary>
    Public Function DelContent(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM content_desc ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ' Any failure reaches the caller unchanged through the rethrow below.
            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Targets copycontrol_desc. Its child-like table copycontrol_desc_component is cleared by the
    ''' separate DelCopyControlComponent method and is not touched here.
    ''' </summary>
    Public Function DelCopyControl(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM copycontrol_desc ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Deletes from copycontrol_desc_component by the same two keys. Calling it before or after
    ''' DelCopyControl makes no difference inside this class.
    ''' </summary>
    Public Function DelCopyControlComponent(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM copycontrol_desc_component ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Removes datacontents_desc rows matching both service_id and event_id.
    ''' </summary>
    Public Function DelDataContents(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM datacontents_desc ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Removes event_group_desc rows for the pair. The related event_group_desc_event and
    ''' event_group_desc_eventnet tables each need their own call.
    ''' </summary>
    Public Function DelEventGroup(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM event_group_desc ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Two-key delete on event_group_desc_event, following the same pattern as the other descriptor
    ''' deletes.
    ''' </summary>
    Public Function DelEventGroupEvent(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM event_group_desc_event ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' One of only two deletes that take four keys. All four conditions are joined with AND, so a
    ''' row is removed only when every value matches.
    ''' </summary>
    Public Function DelEventGroupEventNet(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      , ByVal transport_stream As Long _
                                      , ByVal original_network_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM event_group_desc_eventnet ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")
            ' The transport stream value is compared against the column named transort_stream_id,
            ' exactly as written here.
            myCmd.AppendLine(" AND transort_stream_id = " & transport_stream.ToString & " ")
            myCmd.AppendLine(" AND original_network_id = " & original_network_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Deletes from event itself, using the four columns GetDelRecord returns. Because the
    ''' descriptor deletes are separate methods, removing the event row here leaves their rows in
    ''' place.
    ''' </summary>
    Public Function DelEvent(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      , ByVal transport_stream As Long _
                                      , ByVal original_network_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM event ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")
            ' Here the column is transport_stream, the same name GetDelRecord selects, so a value
            ' read from that query can be passed straight back.
            myCmd.AppendLine(" AND transport_stream = " & transport_stream.ToString & " ")
            myCmd.AppendLine(" AND original_network_id = " & original_network_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Removes expantion_desc rows matching service_id and event_id, with the table name used
    ''' exactly as written.
    ''' </summary>
    Public Function DelExpantion(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM expantion_desc ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Two-key delete on series_desc. A matching row from any transport stream is removed.
    ''' </summary>
    Public Function DelSeries(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM series_desc ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Clears shortevent_desc rows for the pair. Like every Del method here, it returns the
    ''' CInt-converted result of ExecuteSql.
    ''' </summary>
    Public Function DelShortEvent(ByVal DbAccess As SqlInterface _
                                      , ByVal service_id As Long _
                                      , ByVal event_id As Long _
                                      ) As Integer

        Dim myCmd As New Text.StringBuilder
        Dim ret As Integer = 0

        Try

            myCmd.AppendLine("DELETE ")
            myCmd.AppendLine("FROM shortevent_desc ")
            myCmd.AppendLine("WHERE ")
            myCmd.AppendLine("     service_id = " & service_id.ToString & " ")
            myCmd.AppendLine(" AND event_id = " & event_id.ToString & " ")

            ' Exceptions from ExecuteSql or from the CInt conversion both reach the rethrow below.
            ret = CInt(DbAccess.ExecuteSql(myCmd.ToString, -1))

        Catch ex As Exception
            Throw
        End Try

        Return ret

    End Function


#End Region

End Class
