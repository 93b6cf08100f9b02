''' <summary>
''' Caches the running assembly's file name, folder and file version when the shared fields
''' initialize, in declaration order, and exposes them read-only. The folder is the path minus the
''' file name, so "C:\Tools\app.exe" gives "C:\Tools\", keeping the trailing separator.
''' </summary>
Public Class ThisApp
    Private Shared mExeName As String = Dir(System.Reflection.Assembly.GetExecutingAssembly().Location)
    Private Shared mPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
    Private Shared mAppPath As String = System.IO.Path.GetFullPath(Left(mPath, Len(mPath) - Len(mExeName)))
    Private Shared mExeVersion As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion

    Public Shared ReadOnly Property AppPath() As String
        Get
            Return mAppPath
        End Get
    End Property

    Public Shared ReadOnly Property ExeName() As String
        Get
            Return mExeName
        End Get
    End Property

    Public Shared ReadOnly Property ExeVersion() As String
        Get
            Return mExeVersion
        End Get
    End Property

End Class
