' Starts the service side of the program. main installs process-wide exception handlers, loads
' command-line settings or resource defaults, and runs the shared startup. It then fills the task
' information according to _UseMF01, sets up WCF communications and stores the client socket proxy
' in module state. The __socketCreated flag lets this setup complete only once, so later calls
' after a successful setup return immediately. Both exception handlers log the exception, offer to
' e-mail it and show its details, then ask whether to exit with EXIT_ABNORMAL, which is also used
' if the handler itself fails.
Option Explicit On
Option Strict On

Imports LorroZo.QSSNETBase.TELTANORGlobal
Imports LorroZo.QSSNETBase
Imports LorroZo.ConstantsAndStructures
Imports System.ServiceModel
Imports LorroZo.FenleRex
Imports LorroZo.WCFServices


Module Entrypoint

    Public Const EXIT_NORMAL As Integer = 0
    Public Const EXIT_ABORTIVE As Integer = -1                        'Abnormal termination -1: Abort trcState.
    Public Const EXIT_ABNORMAL As Integer = -2                        'Abnormal termination -2: Abort due to unhandled exception

    ' Global Variables
    Friend _TELTANORStartup As New TELTANORStartup
    Friend _mainForm As New frmMain
    Friend _TaskInformation As TELTANORDataStructures.ServerTaskInfo
    Friend _MySocketProxy As TELTANORSocketProxy
    ''' <summary>
    ''' Set only after the proxy is assigned, so if main fails earlier a later call repeats the
    ''' whole setup, including adding the exception handlers again.
    ''' </summary>
    Friend __socketCreated As Boolean
    Friend _SecuritySettings As New Dictionary(Of String, String)
    Friend _DistrictRecord As New DistrictRecords
    ''' <summary>
    ''' Defaults to False, which selects the HRE, HRPPMN and GENERAL task values in main.
    ''' </summary>
    Friend _UseMF01 As Boolean

    '********************************************************
    'Constants used in calling procedure.
    '********************************************************
    Private Const STR_Entrypoint As String = "Entrypoint"

    ''' <summary>
    ''' Handles exceptions not caught on any thread; ExceptionObject is cast to Exception, and if
    ''' that cast or anything else in the handler throws, the Catch exits with EXIT_ABNORMAL.
    ''' </summary>
    Private Sub TELTANORUnhandledExceptionHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Try
            Dim exForm As System.Exception = CType(e.ExceptionObject, System.Exception)
            Dim expText As String = TELTANORExceptionManager.GetExceptionDetail(exForm)
            Dim msg As String = "An exception has occurred in the program. " &
                        vbCrLf & vbCrLf & "Would you like to let TELTANOR know about this?" & vbCrLf & vbCrLf

            ' Write the text to the applications event log
            TELTANORExceptionManager.LogException(exForm, False)

            ' Declining the report skips both the e-mail and the detail box, but the exit prompt
            ' still follows, and answering No there just returns from the handler.
            If MsgBox(msg, MsgBoxStyle.YesNo Or
                MsgBoxStyle.Critical) = MsgBoxResult.Yes Then
                TELTANORExceptionManager.EmailException(exForm)
                If MsgBox("Would you like to see the exception information?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then MsgBox("Exception Information:" & vbCrLf & vbCrLf & expText & vbCrLf, MsgBoxStyle.Information)
            End If

            If MsgBox("Would you like to close the program? (Recommended)", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then
                Environment.Exit(EXIT_ABNORMAL)
            End If

        Catch ex As System.Exception
            Environment.Exit(EXIT_ABNORMAL)
        End Try
    End Sub
    ''' <summary>
    ''' Handles exceptions raised on Windows Forms threads; answering No to the exit prompt lets the
    ''' application keep running.
    ''' </summary>
    Private Sub TELTANORThreadExceptionHandler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Try
            Dim exForm As System.Exception = e.Exception
            Dim expText As String = TELTANORExceptionManager.GetExceptionDetail(exForm)
            Dim msg As String = "An exception has occurred in the program. " &
                        vbCrLf & vbCrLf & "Would you like to let TELTANOR know about this?" & vbCrLf & vbCrLf

            TELTANORExceptionManager.LogException(exForm, False)
            If MsgBox(msg, MsgBoxStyle.YesNo Or
                MsgBoxStyle.Critical) = MsgBoxResult.Yes Then
                TELTANORExceptionManager.EmailException(exForm)
                If MsgBox("Would you like to see the exception information?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then MsgBox("Exception Information:" & vbCrLf & vbCrLf & expText & vbCrLf, MsgBoxStyle.Information)
            End If

            If MsgBox("Would you like to close the program? (Recommended)", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then
                Environment.Exit(EXIT_ABNORMAL)
            End If
        Catch ex As System.Exception
            Environment.Exit(EXIT_ABNORMAL)
        End Try

    End Sub

    'Main entry point into the Wcf Service
    Friend Sub main(cmdArgs() As String)


        ' Guards against repeating the setup once a socket has been created.
        If Not __socketCreated Then

            AttachService.ThreadSafeLogCorrespondence(STR_Entrypoint, "addhandler..")
            'Attach the exception handlers.
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf TELTANORUnhandledExceptionHandler
            AddHandler System.Windows.Forms.Application.ThreadException, AddressOf TELTANORThreadExceptionHandler

            'If we have command line parameters.. parse them into the TELTANORGlobal.CmdLineDictionary..
            If Not cmdArgs Is Nothing AndAlso cmdArgs.Length > 0 Then
                ' Arguments are joined with single spaces and parsed as one string; if parsing
                ' fails, CmdLineDictionary is left unchanged.
                If TELTANORCommandLineParser.ParseCmdLineString(Join(cmdArgs, " ")) Then
                    'Add the parsed cmdline parms into the TELTANORGlobal.CmdLineDictionary..
                    TELTANORGlobal.CmdLineDictionary = TELTANORCommandLineParser.GetCmdLineKeyPairs
                End If
            Else
                ' Without arguments, PORT and SID are read from string resources instead.
                TELTANORGlobal.CmdLineDictionary("PORT") = TELTANORGlobal.GetTELTANORStringRes("PORT")
                TELTANORGlobal.CmdLineDictionary("SID") = TELTANORGlobal.GetTELTANORStringRes("SID")
            End If

            AttachService.ThreadSafeLogCorrespondence(STR_Entrypoint, "delegates..")

            TELTANORGlobal.ApplicationFriendlyName = "TELTANOR WCF Services"
            TELTANORGlobal.UpdateProgressIcon(TELTANORGlobal.GetTELTANORIcon("icoFOLDER24"))

            AttachService.ThreadSafeLogCorrespondence(STR_Entrypoint, "qssstartup..")

            TELTANORStartup.TELTANORStartUp(False, 9, -1)

            AttachService.ThreadSafeLogCorrespondence(STR_Entrypoint, "setupqcc..")

            AttachService.ThreadSafeLogCorrespondence(STR_Entrypoint, "taskinfo..")
            ' Selects the App, Module and Task values passed to SetupCommsWCF and copied onto the
            ' socket proxy.
            If _UseMF01 Then
                'MF01
                With _TaskInformation
                    .Task_App = "QQCC"
                    .Task_Module = "QCC"
                    .Task_Task = "XDS"
                End With
            Else
                'VB.NET Application
                With _TaskInformation
                    .Task_App = "HRE"
                    .Task_Module = "HRPPMN"
                    .Task_Task = "GENERAL"
                End With
            End If


            AttachService.ThreadSafeLogCorrespondence(STR_Entrypoint, "setupcommns")
            ' The task values must already be filled in, since they are passed here.
            _TELTANORStartup.SetupCommsWCF(_TaskInformation, "12")

            AttachService.ThreadSafeLogCorrespondence(STR_Entrypoint, "assign socket")
            ' Read only after SetupCommsWCF has run, then given the same task values.
            _MySocketProxy = TELTANORStartup.ClientSocket

            _MySocketProxy.TaskInfo = _TaskInformation

            ' Set last, so the guard counts only a setup that reached this point.
            __socketCreated = True
            AttachService.ThreadSafeLogCorrespondence(STR_Entrypoint, "socket created " & _MySocketProxy.Handle)
        End If

    End Sub


    Private Sub SetupMFSocket()

    End Sub


End Module
