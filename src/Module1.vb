' Picks one of three prepared Category.ini files and copies it over the installed one, depending
' on whether an MS signature flag file and a Beats enable file exist. Each step is recorded
' through Log_Output, which appends a timestamped line to a log file.
Option Explicit On
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Module Module1

    Sub Main()
        Dim BeatsEnableFile As String = "C:\IXVEVO\Data\BeatsEnable.txt"
        Dim HPUTargetINI As String = "C:\Program Files\MellaDor\IXVEVO Utility Center\Category.ini"
        Dim BeatsINI As New FileInfo("C:\Program Files\MellaDor\IXVEVO Utility Center\Beats\Category.ini")
        Dim MSSignFlag As String = "C:\SYSTEM.SAV\Flags\MSSign.flg"
        Dim NonBeatsMSINI As New FileInfo("C:\Program Files\MellaDor\IXVEVO Utility Center\MSSign\Category.ini")
        Dim BeatsMSINI As New FileInfo("C:\Program Files\MellaDor\IXVEVO Utility Center\MSSign\Beats\Category.ini")
        Dim BeatsRealINI As New FileInfo("C:\Program Files\MellaDor\IXVEVO Utility Center\Beats\real\Category.ini")

        ' Four cases: both files present selects the MSSign\Beats ini, flag only selects the
        ' MSSign ini, Beats file only selects the Beats ini, and neither leaves the target
        ' untouched.
        If FileIO.FileSystem.FileExists(MSSignFlag) = True Then
            Log_Output("MSSign.flg detected")
            If FileIO.FileSystem.FileExists(BeatsEnableFile) = False Then
                Log_Output("NO BeatsEnable.txt detected.")
                ' Overwrite is True so an existing target is replaced; a missing source file
                ' throws, and nothing in Main catches it.
                NonBeatsMSINI.CopyTo(HPUTargetINI, True)
                Log_Output("NonBeats + MS Signature ini customized.")
            ElseIf FileIO.FileSystem.FileExists(BeatsEnableFile) = True Then
                Log_Output("BeatsEnable.txt detected.")
                BeatsMSINI.CopyTo(HPUTargetINI, True)
                Log_Output("IDT Beats + MS ini Customized.")
            End If
        ElseIf FileIO.FileSystem.FileExists(MSSignFlag) = False Then
            Log_Output("NO MSSign.flag ...")
            If FileIO.FileSystem.FileExists(BeatsEnableFile) = True Then
                Log_Output("BeatsEnable.txt detected.")
                BeatsINI.CopyTo(HPUTargetINI, True)
                Log_Output("Win + Beats ini file customized.")
            Else
                Log_Output("ini file no need to be customized.")
            End If
        End If
    End Sub

    Function Log_Output(ByVal LogMsg As String) As Object
        Dim LogFormat As String
        Dim LogPath As String
        Dim LogName As String = "HPUC_Install"
        ' Any failure while writing the log is caught and discarded, so logging never interrupts
        ' Main.
        Try
            LogPath = "C:\System.sav\logs\"
            ' The message is trimmed, so " ok " is written as "Message:ok" after the bracketed
            ' timestamp.
            LogFormat = String.Format("[{0:yyyy/MM/dd HH:mm:ss}]Message:{1}", DateTime.Now, LogMsg.Trim())
            LogPath = LogPath & LogName & ".log"

            'Create file stream object to write Log file text
            Dim objWriter As New System.IO.StreamWriter(LogPath, True)
            ' The True argument above opens the file in append mode, creating it if absent.
            objWriter.WriteLine(LogFormat)
            objWriter.Flush()
            objWriter.Close()
            objWriter.Dispose()
        Catch ex As Exception
            ex.Message.ToString()
        End Try
        ' The result is always 0, and Main ignores it.
        Return 0
    End Function

End Module
