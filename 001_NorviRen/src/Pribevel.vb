Option Explicit On
Option Strict Off

''' <summary>
''' File names are written with "\" in this program; another platform takes its own separator.
''' </summary>
Module Pribevel

    Friend ReadOnly Property OperatingSystemIsWindows As Boolean
        Get
            Return Environment.OSVersion.Platform = PlatformID.Win32NT
        End Get
    End Property

    ''' <summary>
    ''' Joins name and extension, and outside Windows turns every "\" into the platform's separator,
    ''' so that another program can open the file.
    ''' </summary>
    Friend Function PlatformAdjustedFileName(ByVal name As String, ByVal extension As String) As String
        PlatformAdjustedFileName = name & extension
        If Not OperatingSystemIsWindows Then
            PlatformAdjustedFileName = PlatformAdjustedFileName.Replace("\", IO.Path.DirectorySeparatorChar)
        End If
    End Function

End Module
