Imports AutoprovLibs

Public Class dbSync

    ''' <summary>
    ''' Both ends of the phone license sync live here. SyncLicenses and SendSyncRequest run on
    ''' the requesting server. ReceiveSyncRequest and StreamSyncResponse run on the target. Each
    ''' side serializes with its own saltKey, so every server in a primary/fallback group must
    ''' hold the same key.
    ''' </summary>
    Public Class PhoneLicensing

        ''' <summary>
        ''' start phong license sync
        ''' </summary>
        Public Shared Function SyncLicenses() As List(Of v2.Structures.Sync.SyncResult)
            ' Returns one result per contacted server. When serverType is neither Primary nor
            ' Fallback, the list is empty. Errors from GetResponse or from the target are
            ' carried in each result's Errors list.
            Dim resultList As New List(Of v2.Structures.Sync.SyncResult)
            Dim license As XLicense.Lic = Application.GetApplicationGlobalVariable("Application_License")

            ' define default timestamps
            ' -----------------------------------------
            '
            Dim timeStamp As New DateTime(1899, 12, 31)

            ' get autoprov config and serversync setting
            ' ------------------------------------------
            '
            Dim config As v2.Structures.Config = v2.Config.GetConfig(True)
            ' Without a PhoneLicenses entry the start time stays 1899-12-31, so the target
            ' returns everything changed since then. SendSyncRequest can only store a new time
            ' into an existing entry. Without one, every run asks for the full set again.
            Dim serverSync As v2.Structures.Config.ServerSync = config.ServerSyncs.Find(Function(x) x.Type = v2.Structures.Sync.SyncType.PhoneLicenses)

            ' if a serverSync setting exists override the default timestamp
            ' -------------------------------------------------------------
            '
            If serverSync IsNot Nothing Then timeStamp = serverSync.TimeStamp

            ' if we are on a primary server start sync and send syncRequest to the other primary and the fallback server
            ' ---------------------------------------------------------------------------------------------------------
            '
            If license.serverType = XLicense.Enums.ServerType.Primary Then

                ' A primary sends exactly one request, to its own fallback server; other
                ' primaries are not contacted from here.
                Dim resultPrimary As v2.Structures.Sync.SyncResult = SendSyncRequest(license.Licensing.UseInternRequest, license.serverGUID, license.fallbackServerGUID, timeStamp, license.saltKey, license.fallbackAutoprovURL)
                resultPrimary.RequesterServer = New v2.Structures.Sync.SyncResult.Server With {.GUID = license.serverGUID, .URI = license.autoprovURL}
                resultPrimary.TargetServer = New v2.Structures.Sync.SyncResult.Server With {.GUID = license.fallbackServerGUID, .Description = license.fallbackDescription, .URI = license.fallbackAutoprovURL}
                resultList.Add(resultPrimary)

            ElseIf license.serverType = XLicense.Enums.ServerType.Fallback Then

                ' if we are on a fallback server start sync and send syncRequest to all primary servers
                ' -------------------------------------------------------------------------------------
                '
                For Each p As XLicense.LicPrimaryServer In license.PrimaryServers.FindAll(Function(x) x.Enabled)

                    ' timeStamp was read once before the loop. Every enabled primary is
                    ' therefore asked for changes since the same time, even after an earlier
                    ' request in this loop has saved a newer one to the shared PhoneLicenses
                    ' entry.
                    Dim resultPrimary As v2.Structures.Sync.SyncResult = SendSyncRequest(license.Licensing.UseInternRequest, license.serverGUID, p.ServerGUID, timeStamp, license.saltKey, p.AutoprovURL)
                    resultPrimary.RequesterServer = New v2.Structures.Sync.SyncResult.Server With {.GUID = license.serverGUID, .URI = license.autoprovURL}
                    resultPrimary.TargetServer = New v2.Structures.Sync.SyncResult.Server With {.GUID = p.ServerGUID, .Description = p.Description, .URI = p.AutoprovURL}
                    resultList.Add(resultPrimary)

                Next

                ' Each request above stored its own new time in the one entry all primaries share.
                ' The entry may only advance to the earliest of those times, and not at all when a
                ' primary failed, or the next run skips the changes that primary has not sent.
                If serverSync IsNot Nothing AndAlso resultList.Count > 1 Then
                    config = v2.Config.GetConfig(True)
                    config.ServerSyncs.Find(Function(x) x.Type = v2.Structures.Sync.SyncType.PhoneLicenses).TimeStamp = If(resultList.Exists(Function(x) x.Errors.Count > 0), timeStamp, resultList.Min(Function(x) x.TimeStampUpdatedTo))
                    v2.Config.SaveConfig(config)
                End If

            End If

            Return resultList

        End Function

        ''' <summary>
        ''' sends a sync request object to serverBaseURl
        ''' returns either a valid syncResult object ot a list of errorList
        ''' </summary>
        Public Shared Function SendSyncRequest(licensingUseInternRequest As Boolean, requestServerGUID As String, targetServerGUID As String, timeStamp As DateTime, saltKey As String, targetServerBaseURL As String) As v2.Structures.Sync.SyncResult

            ' Sends one request and writes the answer into the local database. The stored sync
            ' time advances only if three things hold: the response has no errors, the
            ' PhoneLicenses config entry exists, and SaveConfig succeeds. Otherwise the next
            ' run repeats the same time window.
            Dim result As New v2.Structures.Sync.SyncResult
            Dim request As New v2.Structures.Sync.SyncRequest
            request.RequestType = Enums.Sync.RequestType.SendLicensesSyncRequest
            request.TimeStamp = timeStamp
            request.RequestServer = requestServerGUID
            request.TargetServer = targetServerGUID


            ' serialize object
            ' ----------------
            Dim requestObjectBytes As Byte() = HelpersBrileVia.Data.SerializeObject(Of v2.Structures.Sync.SyncRequest)(request, True, saltKey)

            ' create webrequest
            ' -----------------
            '
            Dim serviceURI As String = String.Format("{0}services.aspx?sync_lic", targetServerBaseURL)
            ' targetServerBaseURL must end with a slash, because the page name is appended
            ' directly. For example, a base of .../app/ gives .../app/services.aspx?sync_lic.
            Dim webrequest As Net.WebRequest
            webrequest = System.Net.WebRequest.Create(serviceURI)
            webrequest.Method = "POST"
            webrequest.ContentType = "application/octet-stream"
            ' ContentLength must be set before GetRequestStream is called; it cannot be
            ' changed once the body stream is open.
            webrequest.ContentLength = requestObjectBytes.Length

            ' write the object to the output stream
            ' -------------------------------------
            '
            ' A target that is down or unreachable fails here: the result carries the error, and
            ' the caller goes on with the other servers.
            Try
                Using requestStream As System.IO.Stream = webrequest.GetRequestStream()
                    requestStream.Write(requestObjectBytes, 0, requestObjectBytes.Length)
                    requestStream.Flush()
                End Using
            Catch ex As Exception
                result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Exception, ex.Message))
                Return result
            End Try

            ' --------------------------------------------------------
            ' at this point we got call the Sync receive method on
            ' the other server. And we want to receive the response.
            ' --------------------------------------------------------

            ' preset time stamp and received bytes
            ' ------------------------------------
            '
            Dim newTimeStamp As DateTime = Now

            ' newTimeStamp is this server's clock, taken before the response is awaited, but
            ' the target filters its rows by it. The two clocks must agree, or changes near
            ' the boundary can be skipped or fetched twice.
            Dim receivedBytes As Byte() = Nothing

            ' get the response stream
            ' -----------------------
            '
            Dim response As Net.WebResponse = Nothing
            ' If GetResponse fails, receivedBytes stays Nothing. The result then carries both
            ' the Exception error and No_data_received.
            Try
                response = webrequest.GetResponse()
            Catch ex As Exception
                result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Exception, ex.Message))
            End Try

            If response IsNot Nothing Then

                ' Closing the stream, also when a read fails, releases the response's connection.
                Using receiveStream As System.IO.Stream = response.GetResponseStream(), br As New System.IO.BinaryReader(receiveStream)

                    ' get the bytes fom the receive stream
                    ' ------------------------------------
                    '
                    Dim count As Integer = Convert.ToInt32(response.ContentLength)
                    ' ReadBytes returns fewer than count bytes if the stream ends early. The short
                    ' buffer is passed on to deserialization as it is.
                    receivedBytes = br.ReadBytes(count)

                End Using
                response.Close()

            End If

            If receivedBytes IsNot Nothing AndAlso receivedBytes.Length > 0 Then

                ' deserialize object
                ' ------------------
                Dim syncResponse As v2.Structures.Sync.SyncResponse = HelpersBrileVia.Data.DeserializeObject(Of v2.Structures.Sync.SyncResponse)(receivedBytes, True, saltKey)

                If syncResponse Is Nothing Then
                    result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Sync_response_is_null, ""))
                ElseIf syncResponse.Errors.Count > 0 Then
                    ' Replacing instead of merging loses nothing here. Local errors are only
                    ' added when no response was read, and in that case this branch is not
                    ' reached.
                    result.Errors = syncResponse.Errors
                Else

                    ' declare counters
                    ' ----------------
                    Dim countErrors As Integer = 0
                    ' The one countErrors is passed to all four calls below and becomes
                    ' CountUpdateErrors. Keep the order codes, params, phone IDs, deletions;
                    ' ReceiveSyncRequest loads the four sets in the same order.
                    Dim countLicensePhoneIDsDeletes As Integer = 0
                    Dim countLicenseCodes As Integer = 0
                    Dim countLicenseCodesParams As Integer = 0
                    Dim countLicenseCodesPhoneIDs As Integer = 0
                    Dim countLicenseCodesLogs As Integer = 0
                    Dim countInserts As Integer = 0

                    ' sync license codes and its params
                    ' ---------------------------------
                    '
                    Queries.Sync.SaveLicenseCodes(licensingUseInternRequest, syncResponse.LicenseCodes, countErrors, countInserts, countLicenseCodes)
                    Queries.Sync.SaveLicenseCodesParams(syncResponse.LicenseCodesParams, countErrors, countInserts, countLicenseCodesParams)
                    Queries.Sync.SaveLicenseCodesPhoneIDs(syncResponse.LicenseCodesPhoneIDs, countErrors, countInserts, countLicenseCodesPhoneIDs)
                    Queries.Sync.DeletePhoneIDs(syncResponse.LicenseCodesPhoneIDsDeletes, countErrors, countLicensePhoneIDsDeletes)

                    ' set counters
                    ' ------------
                    '
                    result.CountLicenseCodes = countLicenseCodes
                    result.CountLicenseCodesParams = countLicenseCodesParams
                    result.CountLicenseCodesPhoneIDs = countLicenseCodesPhoneIDs
                    result.CountLicenseCodesLogs = countLicenseCodesLogs
                    result.CountLicenseCodesPhoneIDsDeletes = countLicensePhoneIDsDeletes
                    result.CountUpdateErrors = countErrors

                    ' update sync time stamp of requestServer
                    ' ---------------------------------------
                    Dim config As v2.Structures.Config = v2.Config.GetConfig(True)
                    Dim serverSync As v2.Structures.Config.ServerSync = config.ServerSyncs.Find(Function(x) x.Type = v2.Structures.Sync.SyncType.PhoneLicenses)

                    If serverSync Is Nothing Then
                        result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Could_not_find_server_sync_type_phone_licences, ""))
                    Else

                        ' The time advances even when CountUpdateErrors is above zero. Rows
                        ' that failed to save are then not requested again unless they change
                        ' on the target.
                        serverSync.TimeStamp = newTimeStamp
                        If (v2.Config.SaveConfig(config)) Then
                            result.TimeStampUpdatedTo = newTimeStamp
                        Else
                            result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Could_not_update_sync_time_stamp, ""))
                        End If

                    End If

                End If

            Else
                result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.No_data_received, ""))
            End If

            Return result

        End Function

        ''' <summary>
        ''' gets a sync object from another server
        ''' and responses with the following result
        ''' </summary>
        Public Shared Function ReceiveSyncRequest(inputStream As System.IO.Stream, contentLength As Int32) As v2.Structures.Sync.SyncResponse

            ' License, length and empty-buffer problems return at once. The request checks
            ' below all run, and each adds its own error. Data is loaded only when no check
            ' failed. ResponseServer is set before deserializing, so even a failed answer
            ' names this server.
            Dim result As New v2.Structures.Sync.SyncResponse

            ' get license and profiles
            ' ------------------------
            Dim license As XLicense.Lic = Application.GetApplicationGlobalVariable("Application_License")
            If license Is Nothing Then
                result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Server_license_could_not_be_loaded, ""))
                Return result
            End If

            ' check content length
            ' --------------------
            '
            If contentLength = 0 Then
                result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Empty_input_stream_incomming, ""))
                Return result
            End If

            ' translate stream to byte stream
            ' -------------------------------
            Dim incomingBytes As Byte() = HelpersBrileVia.InOut.StreamToByteArray(inputStream, contentLength)

            ' check input stream
            ' ------------------
            '
            If incomingBytes Is Nothing OrElse incomingBytes.Length = 0 Then
                result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Empty_data_buffer_in_incoming_stream, ""))
                Return result
            End If

            ' de serialize incoming object
            ' ----------------------------
            '
            Try

                ' set response server
                ' -------------------
                '
                result.ResponseServer = license.serverGUID

                ' try to create request object
                ' ----------------------------
                '
                Dim request As v2.Structures.Sync.SyncRequest = HelpersBrileVia.Data.DeserializeObject(Of v2.Structures.Sync.SyncRequest)(incomingBytes, True, license.saltKey)

                ' ------------------------
                '
                ' PERFORM CHECKS
                '
                ' ------------------------

                ' check if request is really for this server
                ' ------------------------------------------
                '
                If request.TargetServer <> license.serverGUID Then
                    result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Target_server_does_not_match, ""))
                End If

                ' check if requestingServer guid is in our server list
                ' ----------------------------------------------------
                '
                If license.serverType = XLicense.Enums.ServerType.Primary Then
                    ' A primary accepts requests only from its own fallback server.
                    If request.RequestServer <> license.fallbackServerGUID Then
                        result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Request_server_does_not_match, ""))
                    End If

                ElseIf license.serverType = XLicense.Enums.ServerType.Fallback Then

                    ' A fallback accepts any primary in its list, enabled or not, while
                    ' SyncLicenses only contacts the enabled ones.
                    Dim requestServer As XLicense.LicPrimaryServer = license.PrimaryServers.Find(Function(x) x.ServerGUID = request.RequestServer)

                    If requestServer Is Nothing Then
                        result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Request_server_does_not_match, ""))
                    End If

                End If

                ' check if request is right
                ' -------------------------
                If request.RequestType <> Enums.Sync.RequestType.SendLicensesSyncRequest Then
                    result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Wrong_request_type, ""))
                End If

                ' ------------------------
                '
                ' LOAD SYNC DATA
                ' 
                ' ------------------------
                If result.Errors.Count = 0 Then

                    ' license codes
                    ' -------------
                    result.LicenseCodes = Queries.Sync.GetLicenseCodes(request.TimeStamp)

                    ' license codes params
                    ' --------------------
                    result.LicenseCodesParams = Queries.Sync.GetLicenseCodesParams(request.TimeStamp)

                    ' license codes phone ids
                    ' -----------------------
                    result.LicenseCodesPhoneIDs = Queries.Sync.GetLicenseCodesPhoneIDs(request.TimeStamp)

                    ' license codes phone ids deletes
                    ' -------------------------------
                    result.LicenseCodesPhoneIDsDeletes = Queries.Sync.GetLicenseCodesPhoneIDsDeletes(request.TimeStamp)

                End If

            Catch ex As Exception
                ' try to deserialize object traped an exception
                ' ---------------------------------------------
                '
                result.Errors.Add(New v2.Structures.Sync.Error(v2.Structures.Sync.ErrorType.Could_not_convert_incoming_data_to_SyncRequest_object, ""))

            End Try

            ' Any exception inside the Try, including one from the four data queries, is
            ' reported as Could_not_convert_incoming_data_to_SyncRequest_object.
            Return result

        End Function

        ''' <summary>
        ''' Streams the SyncResponse object to the client as byte array.
        ''' </summary>
        Public Shared Sub StreamSyncResponse(syncResponse As v2.Structures.Sync.SyncResponse)

            ' The response is serialized with this server's saltKey, and the requester
            ' deserializes it with its own, so the keys must match.
            Dim license As XLicense.Lic = Application.GetApplicationGlobalVariable("Application_License")

            ' serialize sync response
            ' -----------------------
            Dim buffer As Byte()
            buffer = HelpersBrileVia.Data.SerializeObject(syncResponse, True, license.saltKey)

            ' send response
            ' -------------
            HelpersBrileVia.HTTP.ResponseBYTE(buffer)

        End Sub

    End Class

End Class
