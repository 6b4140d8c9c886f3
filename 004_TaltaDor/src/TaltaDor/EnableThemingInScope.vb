Imports System.IO
Imports System.Runtime.InteropServices

Namespace TaltaDor
''' <summary>
''' While in scope, the forms shown get the visual styles of the common controls version 6, which
''' Excel does not activate for an add-in: an activation context built from the manifest that the
''' framework ships beside its own assemblies. Where there are no activation contexts (not Windows)
''' it does nothing.
''' </summary>
Public Class EnableThemingInScope
    Implements IDisposable

    Private Const ACTCTX_FLAG_ASSEMBLY_DIRECTORY_VALID As UInteger = &H4

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Structure ACTCTX
        Public cbSize As Integer
        Public dwFlags As UInteger
        Public lpSource As String
        Public wProcessorArchitecture As UShort
        Public wLangId As UShort
        Public lpAssemblyDirectory As String
        Public lpResourceName As String
        Public lpApplicationName As String
        Public hModule As IntPtr
    End Structure

    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function CreateActCtx(ByRef actctx As ACTCTX) As IntPtr
    End Function

    <DllImport("kernel32.dll")>
    Private Shared Function ActivateActCtx(ByVal hActCtx As IntPtr, ByRef lpCookie As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll")>
    Private Shared Function DeactivateActCtx(ByVal dwFlags As Integer, ByVal lpCookie As IntPtr) As Boolean
    End Function

    Private Shared hActCtx As IntPtr = New IntPtr(-1)
    Private cookie As IntPtr

    Public Sub New(ByVal enable As Boolean)
        If enable AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso ContextCreated() Then
            If Not ActivateActCtx(hActCtx, cookie) Then cookie = IntPtr.Zero
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If cookie <> IntPtr.Zero AndAlso DeactivateActCtx(0, cookie) Then cookie = IntPtr.Zero
    End Sub

    ''' <summary>
    ''' Creates the context once; False when the manifest is missing or the context can't be made.
    ''' </summary>
    Private Shared Function ContextCreated() As Boolean
        SyncLock GetType(EnableThemingInScope)
            If hActCtx = New IntPtr(-1) Then
                Dim dir As String = Path.GetDirectoryName(GetType(Object).Assembly.Location)
                Dim manifest As String = Path.Combine(dir, "XPThemes.manifest")
                If Not File.Exists(manifest) Then Return False
                Dim ctx As New ACTCTX With {.lpSource = manifest, .lpAssemblyDirectory = dir,
                                            .dwFlags = ACTCTX_FLAG_ASSEMBLY_DIRECTORY_VALID}
                ctx.cbSize = Marshal.SizeOf(GetType(ACTCTX))
                hActCtx = CreateActCtx(ctx)
            End If
            Return hActCtx <> New IntPtr(-1)
        End SyncLock
    End Function
End Class
End Namespace
