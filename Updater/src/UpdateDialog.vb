Imports System.IO

Partial Friend NotInheritable Class UpdateDialog
    Inherits System.Windows.Forms.Form

#Region "Methods"
#Region "Internal methods"


    '--------------------------------------------------------------------------------
    Friend Sub DisposeResources()
        '       when the main form quits, this routine will be called so we stop
        '       all async downloads as we do not need the responses.  The app is terminating.
        Dim ErrMsg As String

        ' Cleared before the timers and client are released, so the version check is no longer
        ' reported as complete once its resources are gone.
        mbDLUpdateCheckFileComplete = False

        ' disable the timers which will stop calls to check the progress of the async downloads
        If mTimer IsNot Nothing Then
            mTimer.Dispose()
            mTimer = Nothing
        End If

        If mTimerShowProgress IsNot Nothing Then
            mTimerShowProgress.Dispose()
            mTimerShowProgress = Nothing
        End If

        ' If a download is currently running, cancel it.
        ' Releasing the client also unhooks its events so a download finishing
        ' asynchronously does not call an event on a closed form instance.
        If mobjWebClient IsNot Nothing Then
            Try
                ' CancelAsync is called only while a download runs. Dispose is in the same Try, so
                ' a failure in either call is only traced and never stops the app from closing.
                If mobjWebClient.IsBusy Then mobjWebClient.CancelAsync() ' if download in progress
                mobjWebClient.Dispose()
            Catch exAny As Exception
                ErrMsg = StringTable.Localize(-823446590) & exAny.Message & StringTable.Localize(-823457642)
                Trace.WriteLine(ErrMsg)
            End Try
            ' Cleared outside the Try, so a second call skips the client even if cancelling or
            ' disposing it threw.
            mobjWebClient = Nothing
        End If

    End Sub   '-- DisposeResources


#End Region


#Region "Private methods"

    '--------------------------------------------------------------------------------
    Private Function CheckPrerequisites() As Boolean
        '   Pre-requisites for downloading the update version info file are
        '       - Check that internet connection available.
        '       - check that we may write the version info file
        '       - delete any existing version info file
        Dim bOkay As Boolean = True
        Dim ErrMsg As String

        ' Starting empty means the message box below appears only for a branch that set a message.
        ErrMsg = String.Empty

        ' get full path to version info file location
        mstrTempInifile = LockHelper.mstrGetTempfile()

        ' check that we are online
        If Not LockHelper.mbIsOnline(mstrTempInifile, True, 1000) Then
            bOkay = False
            mDLUpdateCheckFileError = Updates.UpdateResult._Offline
            ErrMsg = StringTable.Localize(-823447477)

            ' we need to download the info file but do we have filereadwrite perms
        ElseIf Not FileHelper.mbCheckFileWriteAccess(mstrTempInifile) Then
            bOkay = False
            mDLUpdateCheckFileError = Updates.UpdateResult._NoFilePermission
            ErrMsg = StringTable.Localize(-823447401)

        Else
            Dim TempFilename As String = mstrGetTempfile()
            ' if exists we need to delete version info file and exit if we cannot
            If File.Exists(TempFilename) Then
                Try
                    FileHelper.mbDeleteFile(TempFilename)
                    File.Delete(TempFilename)
                Catch exAny As Exception
                    Trace.WriteLine(StringTable.Localize(-823447108) & TempFilename & StringTable.Localize(-823457642))
                End Try
                ' check whether we successfully delete the existing version file
                If File.Exists(TempFilename) Then
                    bOkay = False
                    mDLUpdateCheckFileError = Updates.UpdateResult._TempVersionFileStillExists
                    ErrMsg = StringTable.Localize(-823439750)
                End If
            End If

        End If

        If bOkay = False AndAlso Not String.IsNullOrEmpty(ErrMsg) Then
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, Me.Text)
        End If

        Return bOkay
    End Function   '--- CheckPrerequisites


    '--------------------------------------------------------------------------------
    Private Sub CheckUpdateVersion(bForce As Boolean)
        '   Check web to see if there is a new update version
        '   - the files are so small that it doesn't seem worth a hassle
        '       Instead, we simply call to download the file for update info
        Dim bSuccess As Boolean = False
        Dim WebResponse As String

        lblStatus.Text = StringTable.Localize(-823439731)
        ChangeStatusImage(DownloadedImageStatus._Checking)
        mbUpdatesAvailable = False

        ' A version already fetched is reused, so repeated checks in this dialog do not contact
        ' the server again.
        If mobjUpdateVersion IsNot Nothing Then
            bSuccess = True
        Else
            Using Busy As New BusyScope()
                ' DownloadString is synchronous. This call blocks until the server replies or the
                ' call throws.
                WebResponse = mobjWebClient.DownloadString(New Uri(Me.GetUrlUpdateVersionFile()))
            End Using
            If String.IsNullOrEmpty(WebResponse) Then
                bSuccess = False
            ElseIf Not WebResponse.Contains(StringTable.Localize(-823451355)) Then
                bSuccess = False
            Else
                Try
                    ' A string that System.Version cannot parse throws. bSuccess then stays False
                    ' and mobjUpdateVersion is Nothing, so the next check downloads again.
                    mobjUpdateVersion = New System.Version(WebResponse)
                    bSuccess = mobjUpdateVersion IsNot Nothing
                Catch exAny As Exception
                    Trace.WriteLine(StringTable.Localize(-823439726) & exAny.Message & StringTable.Localize(-823457642))
                    mobjUpdateVersion = Nothing
                End Try
            End If
        End If

        If bSuccess Then
            lblStatus.Text = mobjUpdateVersion.ToString()

            ' With no installed version known, any server version counts as newer.
            If mobjThisVersion Is Nothing Then
                mbUpdatesAvailable = True
            Else
                mbUpdatesAvailable = (mobjThisVersion.CompareTo(mobjUpdateVersion) < 0) ' true if this version less than web version
            End If
            ChangeStatusImage(DownloadedImageStatus._Downloaded)

            ' From the main form PerformUpdate is called whatever mbUpdatesAvailable holds.
            ' Otherwise it runs only when forced and auto-update is on.
            If mbStartupFromMainForm Then
                Call PerformUpdate()

            ElseIf bForce Then
                If mbAutoUpdate Then
                    Call PerformUpdate()
                End If
            End If

        ElseIf mbStartupFromMainForm Then
            ' when started from the main form we simply report the failure back
            mDLUpdateCheckFileError = Updates.UpdateResult._UpdateCheckFailed
            ' No message here. The caller reads the reason from mDLUpdateCheckFileError.
            DialogResult = DialogResult.Abort

        Else
            ' If we can't get to the server for an updated version file then most likely no access
            lblStatus.Text = StringTable.Localize(-823445696)

            ' The wording of the failure message depends on whether that file exists.
            If FileHelper.mbFileExists(StringTable.Localize(-823439575)) Then
                MsgBox(StringTable.Localize(-823439564), MsgBoxStyle.Exclamation, Me.Text)
            Else
                MsgBox(StringTable.Localize(-823440030), MsgBoxStyle.Exclamation, Me.Text)
            End If
            ChangeStatusImage(DownloadedImageStatus._Failed)
        End If

        Return
    End Sub   '--- CheckUpdateVersion


    '--------------------------------------------------------------------------------
    Private Sub ReturnToCallingProgram(bCancelled As Boolean, ex As Exception)

        If Not mbStartupFromMainForm Then Me.BringToFront()

        ' Cleared before any branch, so an earlier cancel request does not carry into the next
        ' action.
        mbCancelRequest = False

        If bCancelled Then
            ' the user has clicked cancel
            mDLUpdateCheckFileError = Updates.UpdateResult._Cancelled
            DialogResult = DialogResult.Cancel
            Me.Close()

        ElseIf ex IsNot Nothing OrElse Not CredentialStore.SaveCredentials(mstrUserName, mstrPassword) Then
            ' warn user only if there is an exception to report
            If ex IsNot Nothing Then
                Trace.WriteLine(StringTable.Localize(-823441375) & ex.Message)
            End If
            ' most likely a general error where we will terminate the app
            mDLUpdateCheckFileError = Updates.UpdateResult._GeneralError
            MsgBox(StringTable.Localize(-823441398), MsgBoxStyle.Exclamation, Me.Text)
            DialogResult = DialogResult.Cancel
            Me.Close()

        Else
            Call StartUpdateDownload()
        End If

    End Sub   '-- ReturnToCallingProgram


    '--------------------------------------------------------------------------------
    Private Sub CancelCancelRequest()
        Dim bCancel As Boolean = False
        Dim ReturnMsgBox As MsgBoxResult = MsgBoxResult.Ok

        If mbCancelRequest Then
            ' With a request pending, the user is asked before CancelAsync is called. The dialog
            ' itself stays open either way.
            If WebRequestInProgress() Then

                ' we should not be able to get to this for older app versions for which clicking the main app button
                ' is disabled but for those running with the original version while a new version has been downloaded 
                ' may be valid.
                ReturnMsgBox = MsgBox(StringTable.Localize(-823441524), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Me.Text)
                bCancel = (ReturnMsgBox = MsgBoxResult.Yes)
                If bCancel Then
                    Try
                        mobjWebClient.CancelAsync()
                    Catch exAny As Exception
                        Trace.WriteLine(StringTable.Localize(-823442314) & exAny.Message & StringTable.Localize(-823457642))
                    End Try
                End If
            End If
        Else
            ' With no pending cancel request, the dialog closes at once as Cancelled.
            mDLUpdateCheckFileError = Updates.UpdateResult._Cancelled
            DialogResult = DialogResult.Cancel
            Me.Close()
        End If

    End Sub   '--- CancelCancelRequest


#End Region
#End Region

End Class
