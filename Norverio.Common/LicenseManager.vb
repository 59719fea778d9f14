' Checks whether the configured product is licensed on this client machine through a
' LicenseHandler, and falls back to a trial license when the handler reports no license file. Init
' must run before any check, Close or ReturnLicence, because it creates the handler those calls
' use. CheckLicense is the interactive path: it shows message boxes or a connection dialog, raises
' window events around them, and loops while the user retries with new server details. It records
' the outcome in LicenseData. CheckLicenseSilent makes the same single decision without UI and
' returns it in a CheckResult, leaving LicenseData untouched. Log events from the handler are
' re-raised unchanged.
Imports Norverio.LicenseService.Interfaces

Public Class LicenseManager
    ''' <summary>
    ''' Carry this class's own messages and also those forwarded from the handler by the two
    ''' handlers at the end.
    ''' </summary>
    Public Event LogErrorMessage(ByVal Message As String)
    Public Event LogDebugMessage(ByVal Message As String)
    ''' <summary>
    ''' Raised as a pair by CheckLicense around each branch that may show UI, even the trial
    ''' fallback where no box appears; CheckLicenseSilent never raises them.
    ''' </summary>
    Public Event BeforeWindowDisplay()
    Public Event AfterWindowDisplay()
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whatever instance is assigned,
    ''' including the one rebuilt during a retry.
    ''' </summary>
    Private WithEvents mLicenseHandler As LicenseHandler
    Private mSettings As Settings
    ''' <summary>
    ''' Created at construction so the property never returns Nothing; only CheckLicense writes its
    ''' State.
    ''' </summary>
    Private mLicenseData As LicenseData = New LicenseData()

    ''' <summary>
    ''' Stores the settings only; the handler does not exist until Init.
    ''' </summary>
    Public Sub New(ByVal Settings As Settings)
        MyBase.New()
        mSettings = Settings
    End Sub


    ''' <summary>
    ''' Must be called first: every check, Close and ReturnLicence dereferences mLicenseHandler,
    ''' which is Nothing until here.
    ''' </summary>
    Public Sub Init()
        mLicenseHandler = New LicenseHandler(mSettings)
        mLicenseHandler.Init()
    End Sub

    Public ReadOnly Property LicenseData() As LicenseData
        Get
            Return mLicenseData
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the handler confirms a license or GetTrialLicense returns 1. Example:
    ''' there is no license file and GetTrialLicense returns 0, so Success stays False, no message
    ''' appears, and State keeps its previous value.
    ''' </summary>
    Public Function CheckLicense() As Boolean
        RaiseEvent LogDebugMessage("LicenseManager.CheckLicense [START]")
        Dim LMessage As String = ""
        Dim Success As Boolean = False
        ' Repeats only when the user confirms the connection dialog; every other path leaves after
        ' one pass.
        Do
            Dim LRetry As Boolean = False
            If mLicenseHandler.Connected Then
                If Not mLicenseHandler.CheckLicence(mSettings.ProductCode, mSettings.ClientMachine) Then
                    RaiseEvent BeforeWindowDisplay()
                    ' Only a missing license file leads to a trial attempt; any other handler
                    ' error goes straight to the error message.
                    If mLicenseHandler.ErrorCode = EnumErrorCode.NoLicenseFileFound Then
                        Select Case mLicenseHandler.GetTrialLicense(mSettings.ProductCode, False)
                            Case -1
                                ' Error
                                RaiseEvent LogErrorMessage("LicenseManager.CheckLicense [ErrorMessage:" & mLicenseHandler.ErrorMessage & "]")
                                ' The server text is built first and then replaced outright in
                                ' local mode. Trim turns the integer port into text, so server
                                ' "lic01" with port 5000 gives "lic01:5000".
                                LMessage = My.Resources.MsgErrorInvalidLicence.Replace("{SERVERANDPORTNAME}", mSettings.ServerName & ":" & Trim(mSettings.Port))
                                If mSettings.LocalMode Then
                                    LMessage = My.Resources.MsgErrorLocalInvalidLicence
                                End If
                                ' The placeholders are literal tokens in the resource text:
                                ' {ERROR} and {ERRORTRIAL} receive the handler's two messages, and
                                ' the literal {\n} becomes CR LF.
                                MessageBox.Show(LMessage.Replace("{ERROR}", mLicenseHandler.ErrorMessage).Replace("{ERRORTRIAL}", mLicenseHandler.TrialErrorMessage).Replace("{\n}", Chr(13) & Chr(10)), mSettings.MessageBoxErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Case 0
                                ' License found
                            Case 1
                                ' Trial License found
                                mLicenseData.State = EnumLicenseState.TrialLicense
                                Success = True
                        End Select
                    Else
                        ' Error
                        RaiseEvent LogErrorMessage("LicenseManager.CheckLicense [ErrorMessage:" & mLicenseHandler.ErrorMessage & "]")
                        ' The "2" resources are filled without {ERRORTRIAL}, since no trial was
                        ' attempted on this path.
                        LMessage = My.Resources.MsgErrorInvalidLicence2.Replace("{SERVERANDPORTNAME}", mSettings.ServerName & ":" & Trim(mSettings.Port))
                        If mSettings.LocalMode Then
                            LMessage = My.Resources.MsgErrorLocalInvalidLicence2
                        End If
                        MessageBox.Show(LMessage.Replace("{ERROR}", mLicenseHandler.ErrorMessage).Replace("{\n}", Chr(13) & Chr(10)), mSettings.MessageBoxErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    RaiseEvent AfterWindowDisplay()
                Else
                    ' License found
                    mLicenseData.State = EnumLicenseState.ValidLicense
                    Success = True
                End If
            Else
                ' No connection to license server
                RaiseEvent BeforeWindowDisplay()
                RaiseEvent LogErrorMessage("LicenseManager.CheckLicense [ErrorMessage: Cannot connect to the license server.]")
                LMessage = My.Resources.MsgErrorLicenseServer.Replace("{SERVERANDPORTNAME}", mSettings.ServerName & ":" & Trim(mSettings.Port))
                ' Local mode only reports the failure; it shows no dialog, so no retry is
                ' possible.
                If mSettings.LocalMode Then
                    LMessage = My.Resources.MsgErrorLocalLicenseServer
                    MessageBox.Show(LMessage.Replace("{\n}", Chr(13) & Chr(10)), mSettings.MessageBoxErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    ' In remote mode the user can edit server, port and timeout. OK writes these
                    ' into the shared Settings and rebuilds the handler, then the loop checks
                    ' again. Cancel leaves LRetry False, and the method returns False.
                    Dim LDialog As New frmConnectionError()
                    LDialog.Init(mSettings.ApplicationIcon, mSettings.MessageBoxErrorTitle, LMessage.Replace("{\n}", Chr(13) & Chr(10)), mSettings.ServerName, mSettings.Port, mSettings.RemoteTimeOut)
                    If LDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                        LRetry = True
                        mSettings.ServerName = LDialog.ServerName
                        mSettings.Port = LDialog.Port
                        mSettings.RemoteTimeOut = LDialog.TimeOut
                        ' The old handler is closed before the field is overwritten, because
                        ' nothing else keeps a reference that could close it later.
                        mLicenseHandler.Close()
                        mLicenseHandler = New LicenseHandler(mSettings)
                        mLicenseHandler.Init()
                    End If
                End If
                RaiseEvent AfterWindowDisplay()
            End If
            If LRetry = False Then Exit Do
        Loop

        RaiseEvent LogDebugMessage("LicenseManager.CheckLicense [END]")
        RaiseEvent LogDebugMessage("LicenseManager.CheckLicense [Succes: " & Success & "]")
        Return Success
    End Function

    ''' <summary>
    ''' Makes the same decision as CheckLicense, with no UI, window events, retry or LicenseData
    ''' update. Failures set Error and ErrorMessage on the returned CheckResult; a GetTrialLicense
    ''' result of 0 returns with neither set.
    ''' </summary>
    Public Function CheckLicenseSilent() As CheckResult
        RaiseEvent LogDebugMessage("LicenseManager.CheckLicenseSilent [START]")
        Dim vCheckResult As New CheckResult
        Dim LMessage As String = ""
        If mLicenseHandler.Connected Then
            If Not mLicenseHandler.CheckLicence(mSettings.ProductCode, mSettings.ClientMachine) Then
                If mLicenseHandler.ErrorCode = EnumErrorCode.NoLicenseFileFound Then
                    Select Case mLicenseHandler.GetTrialLicense(mSettings.ProductCode, False)
                        Case -1
                            ' Error
                            RaiseEvent LogErrorMessage("LicenseManager.CheckLicenseSilent [ErrorMessage:" & mLicenseHandler.ErrorMessage & "]")
                            LMessage = My.Resources.MsgErrorInvalidLicence.Replace("{SERVERANDPORTNAME}", mSettings.ServerName & ":" & Trim(mSettings.Port))
                            If mSettings.LocalMode Then
                                LMessage = My.Resources.MsgErrorLocalInvalidLicence
                            End If
                            vCheckResult.Error = True
                            vCheckResult.ErrorMessage = LMessage.Replace("{ERROR}", mLicenseHandler.ErrorMessage).Replace("{ERRORTRIAL}", mLicenseHandler.TrialErrorMessage).Replace("{\n}", Chr(13) & Chr(10))
                        Case 0
                            ' License found
                        Case 1
                            ' Trial License found
                            vCheckResult.LicenseState = EnumLicenseState.TrialLicense
                    End Select
                Else
                    ' Error
                    RaiseEvent LogErrorMessage("LicenseManager.CheckLicenseSilent [ErrorMessage:" & mLicenseHandler.ErrorMessage & "]")
                    LMessage = My.Resources.MsgErrorInvalidLicence2.Replace("{SERVERANDPORTNAME}", mSettings.ServerName & ":" & Trim(mSettings.Port))
                    If mSettings.LocalMode Then
                        LMessage = My.Resources.MsgErrorLocalInvalidLicence2
                    End If
                    vCheckResult.Error = True
                    vCheckResult.ErrorMessage = LMessage.Replace("{ERROR}", mLicenseHandler.ErrorMessage).Replace("{\n}", Chr(13) & Chr(10))
                End If
            Else
                ' License found
                vCheckResult.LicenseState = EnumLicenseState.ValidLicense
            End If
        Else
            ' No connection to license server
            RaiseEvent LogErrorMessage("LicenseManager.CheckLicenseSilent [ErrorMessage: Cannot connect to the license server.]")
            vCheckResult.Error = True
            LMessage = My.Resources.MsgErrorLicenseServer.Replace("{SERVERANDPORTNAME}", mSettings.ServerName & ":" & Trim(mSettings.Port))
            If mSettings.LocalMode Then
                LMessage = My.Resources.MsgErrorLocalLicenseServer
            End If
            vCheckResult.Error = True
            vCheckResult.ErrorMessage = LMessage
        End If
        RaiseEvent LogDebugMessage("LicenseManager.CheckLicenseSilent [END]")
        ' Success is logged as the negation of Error, so the trial result 0 logs as successful
        ' even though no LicenseState was assigned.
        RaiseEvent LogDebugMessage("LicenseManager.CheckLicenseSilent [Succes: " & (Not vCheckResult.Error) & "]")
        Return vCheckResult
    End Function

    ''' <summary>
    ''' Closes the current handler, which after a retry is the replacement.
    ''' </summary>
    Public Sub Close()
        mLicenseHandler.Close()
    End Sub

    ''' <summary>
    ''' Returns the license for this product and machine through the handler; Init must have run
    ''' first.
    ''' </summary>
    Public Sub ReturnLicence()
        mLicenseHandler.ReturnLicence(mSettings.ProductCode, mSettings.ClientMachine)
    End Sub

    ''' <summary>
    ''' These handlers stay attached across the retry rebuild because the field is WithEvents, so
    ''' hosts subscribe to this class only once.
    ''' </summary>
    Private Sub mLicenseHandler_LogDebugMessage(ByVal Message As String) Handles mLicenseHandler.LogDebugMessage
        RaiseEvent LogDebugMessage(Message)
    End Sub

    Private Sub mLicenseHandler_LogErrorMessage(ByVal Message As String) Handles mLicenseHandler.LogErrorMessage
        RaiseEvent LogErrorMessage(Message)
    End Sub
End Class
