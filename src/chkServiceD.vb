' Queries, starts and stops a Windows service on a named machine through
' System.ServiceProcess.ServiceController. Each of the three functions builds its own controller,
' sets the service and machine name, reads the current status inside a Try block and disposes the
' controller in Finally, so no state is shared between calls. Any exception's message is gathered
' into a string. That string is shown in a critical message box only when the caller passes True
' for the show-error flag; otherwise a failure appears only as a False return.
Imports System
Imports System.ServiceProcess
Imports Microsoft.VisualBasic

Public Class chkServiceD

    ''' ==========================================================================
    ''' <summary>
    '''     サービス稼動状態を確認する
    ''' </summary>
    ''' <param name="strMachineName">対象のコンピュータ名</param>
    ''' <param name="strServiceName">対象のサービス名</param>
    ''' <param name="blnShowError">エラー発生時に表示するか</param>
    ''' <returns>サービスの状態（FALSE：未起動、TRUE：起動中）</returns>
    ''' ==========================================================================
    Function gfnc_blnCheckService(ByVal strMachineName As String, _
                      ByVal strServiceName As String, _
                      Optional ByVal blnShowError As Boolean = False) As Boolean
        ' 戻り値
        Dim blnRTN As Boolean = False
        ' 対象のサービスコントローラ
        Dim objSvc As ServiceController
        ' エラーメッセージ
        Dim strErrMsg As String = ""

        objSvc = New ServiceController()

        ' 対象となるサービス名を指定します。
        objSvc.ServiceName = strServiceName

        ' 対象とするマシン名を指定します。
        objSvc.MachineName = strMachineName

        ' Reading Status is the first point where the service is actually queried, so an unknown
        ' service name or an unreachable machine raises here and is caught below, leaving the
        ' result False.
        Try
            ' サービスが開始されている場合
            If objSvc.Status = ServiceControllerStatus.Running Then
                ' 稼動中
                blnRTN = True
            End If
        Catch exp As Exception
            ' ステータス取得エラーメッセージの表示
            strErrMsg = strErrMsg & vbNewLine & exp.Message.ToString & vbNewLine
        Finally
            ' Disposing in Finally releases the controller whether or not the query failed, and
            ' this happens before any message box is shown.
            objSvc.Dispose()
            objSvc = Nothing
        End Try

        ' エラー発生時でメッセージ表示可能な場合
        If blnShowError AndAlso strErrMsg.Trim.Length > 0 Then
            ' With the flag at its False default nothing is displayed, so errors are visible to
            ' the caller only through the False return.
            MsgBox(strErrMsg, MsgBoxStyle.Critical, "サービス状態確認")
        End If

        Return blnRTN

    End Function

    ''' ==========================================================================
    ''' <summary>
    '''     サービスを起動する
    ''' </summary>
    ''' <param name="strMachineName">対象のコンピュータ名</param>
    ''' <param name="strServiceName">対象のサービス名</param>
    ''' <param name="blnShowError">エラー発生時に表示するか</param>
    ''' <returns>処理結果（FALSE：未処理・失敗、TRUE：起動成功）</returns>
    ''' ==========================================================================
    Function gfnc_blnStartService(ByVal strMachineName As String, _
                      ByVal strServiceName As String, _
                      Optional ByVal blnShowError As Boolean = False) As Boolean
        ' 戻り値
        Dim blnRTN As Boolean = False
        ' 対象のサービスコントローラ
        Dim objSvc As ServiceController
        ' エラーメッセージ
        Dim strErrMsg As String = ""

        objSvc = New ServiceController()

        ' 対象となるサービス名を指定します。
        objSvc.ServiceName = strServiceName

        ' 対象とするマシン名を指定します。
        objSvc.MachineName = strMachineName

        ' Only a service in the Stopped state is started. One already Running or in a pending
        ' state is left untouched and the function returns False, so False does not by itself mean
        ' the start failed.
        Try
            ' サービスが停止している場合
            If objSvc.Status = ServiceControllerStatus.Stopped Then
                objSvc.Start()
                ' Start only sends the request, so this wait blocks for up to 20 seconds until
                ' Running is reached. On timeout the exception skips the assignment below and the
                ' result stays False, even though the start request was already sent.
                objSvc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20))
                ' 処理成功
                blnRTN = True

            End If
        Catch SvcTime As ServiceProcess.TimeoutException
            ' A timeout is recorded exactly like any other exception; the separate Catch only
            ' distinguishes it by type.
            strErrMsg = strErrMsg & vbNewLine & SvcTime.Message.ToString & vbNewLine
        Catch exp As Exception

            ' ステータス取得エラーメッセージの表示
            strErrMsg = strErrMsg & vbNewLine & exp.Message.ToString & vbNewLine
        Finally
            objSvc.Dispose()
        End Try

        ' エラー発生時でメッセージ表示可能な場合
        If blnShowError AndAlso strErrMsg.Trim.Length > 0 Then
            MsgBox(strErrMsg, MsgBoxStyle.Critical, "サービス起動処理")
        End If

        Return blnRTN

    End Function

    ''' ==========================================================================
    ''' <summary>
    '''     サービスを停止する
    ''' </summary>
    ''' <param name="strMachineName">対象のコンピュータ名</param>
    ''' <param name="strServiceName">対象のサービス名</param>
    ''' <param name="blnShowError">エラー発生時に表示するか</param>
    ''' <returns>処理結果（FALSE：未処理・失敗、TRUE：停止成功）</returns>
    ''' ==========================================================================
    Function gfnc_blnStopService(ByVal strMachineName As String, _
                      ByVal strServiceName As String, _
                      Optional ByVal blnShowError As Boolean = False) As Boolean
        ' 戻り値
        Dim blnRTN As Boolean = False
        ' 対象のサービスコントローラ
        Dim objSvc As ServiceController
        ' エラーメッセージ
        Dim strErrMsg As String = ""

        objSvc = New ServiceController()

        ' 対象となるサービス名を指定します。
        objSvc.ServiceName = strServiceName

        ' 対象とするマシン名を指定します。
        objSvc.MachineName = strMachineName

        ' This mirrors the start function: only a Running service is stopped, and a Stopped or
        ' pending service returns False without any action.
        Try
            ' サービスが開始されている場合
            If objSvc.Status = ServiceControllerStatus.Running Then
                objSvc.Stop()
                ' This waits up to 20 seconds for Stopped. A shutdown that takes longer raises a
                ' TimeoutException and leaves the result False.
                objSvc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(20))
                ' 処理成功
                blnRTN = True

            End If
        Catch SvcTime As ServiceProcess.TimeoutException
            strErrMsg = strErrMsg & vbNewLine & SvcTime.Message.ToString & vbNewLine
        Catch exp As Exception

            ' ステータス取得エラーメッセージの表示
            strErrMsg = strErrMsg & vbNewLine & exp.Message.ToString & vbNewLine
        Finally
            objSvc.Dispose()
        End Try

        ' エラー発生時でメッセージ表示可能な場合
        If blnShowError AndAlso strErrMsg.Trim.Length > 0 Then
            MsgBox(strErrMsg, MsgBoxStyle.Critical, "サービス停止処理")
        End If

        ' True means the stop finished within the wait. Without the message box, a caller cannot
        ' tell "was not running" apart from "failed".
        Return blnRTN

    End Function


End Class
