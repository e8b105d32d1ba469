' Holds the shared trace-log manager and two process-wide mode flags.
Option Strict Off

Public Module globals

  Public g_CTraceLog As New CLogManager
  Public g_MODE_SUPERUSER As Boolean = False
  Public g_MODE_DEBUG As Boolean = False

End Module
