' Holds the shared logger and helpers that turn the VB Err state into log text; logWriter must be
' assigned before any of them run.
Option Strict Off
Option Explicit On 

Imports ADODB
Module modGlobals

	Public logWriter As Logger

	Public Function formatVBError(ByRef theErr As ErrObject) As String
    Dim finalStr As String
    ' The number and description come from the global Err, but LastDllError comes from theErr;
    ' with no error, an unset string is returned.
    If (Not theErr Is Nothing) And (Err.Number <> 0) Then
      finalStr = finalStr & " Error #" & Str(Err.Number)
      finalStr = finalStr & " ,Description= " & Err.Description
      finalStr = finalStr & " ,LastDllError= " & theErr.LastDllError
    End If
    formatVBError = finalStr
  End Function

  Public Sub handleExceptionalError(Optional ByVal functionName As String = "")
    logWriter.logError(formatVBError(Err))
    If functionName <> "" Then logWriter.logInfo("An Unhandled Exception occured in '" & functionName & "'")
  End Sub

End Module
