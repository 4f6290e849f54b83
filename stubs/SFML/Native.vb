' Stand-in for SFML.Net's native binding: finds CSFML 2.5's functions by name, so the drawable
' kinds that share a set of functions under their own prefix (sfSprite_, sfText_, ...) share one
' declaration each.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Namespace SFML
    Friend Module Native
        <DllImport("libdl.so.2")>
        Private Function dlopen(file As String, mode As Integer) As IntPtr
        End Function

        <DllImport("libdl.so.2")>
        Private Function dlsym(handle As IntPtr, name As String) As IntPtr
        End Function

        Private ReadOnly Libraries As New Dictionary(Of String, IntPtr)
        Private ReadOnly Functions As New Dictionary(Of String, [Delegate])

        ''' <summary>The CSFML function of that name in libcsfml-LIBRARY.so, as a delegate of type T.</summary>
        Public Function Fn(Of T As Class)(library As String, name As String) As T
            Dim found As [Delegate] = Nothing
            If Not Functions.TryGetValue(name, found) Then
                Dim handle As IntPtr
                If Not Libraries.TryGetValue(library, handle) Then
                    ' Only this exact file name is opened, through libdl, so this stub runs only
                    ' where libdl.so.2 and libcsfml-<library>.so.2.5 can be loaded; SFML.Net names
                    ' its CSFML libraries in DllImport and leaves the search to the .NET runtime.
                    handle = dlopen("libcsfml-" & library & ".so.2.5", 2)
                    If handle = IntPtr.Zero Then Throw New DllNotFoundException("libcsfml-" & library)
                    Libraries(library) = handle
                End If
                Dim address As IntPtr = dlsym(handle, name)
                If address = IntPtr.Zero Then Throw New EntryPointNotFoundException(name)
                found = Marshal.GetDelegateForFunctionPointer(address, GetType(T))
                Functions(name) = found
            End If
            Return TryCast(found, T)
        End Function

        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Function Create() As IntPtr
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub SetVector(obj As IntPtr, value As Window.Vector2f)
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Function GetVector(obj As IntPtr) As Window.Vector2f
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub SetFloat(obj As IntPtr, value As Single)
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Function GetFloat(obj As IntPtr) As Single
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub SetUInt(obj As IntPtr, value As UInteger)
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Function GetUInt(obj As IntPtr) As UInteger
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub SetColor(obj As IntPtr, value As Graphics.Color)
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Function GetColor(obj As IntPtr) As Graphics.Color
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Function GetRect(obj As IntPtr) As Graphics.FloatRect
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub SetPointer(obj As IntPtr, value As IntPtr)
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub SetTexture(obj As IntPtr, texture As IntPtr, resetRect As Integer)
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub SetIntRect(obj As IntPtr, value As Graphics.IntRect)
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub DrawOn(window As IntPtr, obj As IntPtr, states As IntPtr)
    End Module
End Namespace
