' Part of the iTunesLib stand-in (see iTunesLib.vb). Real iTunesLib objects are COM objects, and
' clsMediaInterface hands each one to Marshal.FinalReleaseComObject, which Mono accepts only for
' runtime callable wrappers. So the stand-in's managed objects are shown to Mono as COM objects:
' each is an IUnknown pointer whose vtable slots call the managed object's interface methods.
Imports System.Reflection
Imports System.Runtime.InteropServices

Friend Module ComObjects

    ' Every slot has this native shape. On x86-64 an argument a slot does not take is only an
    ' unread register: IUnknown's slots take (self, iid, result) and (self); an interface method
    ' takes (self, result) as a property, (self, argument, result) as an indexed property and
    ' (self, argument) as a method with one argument.
    Private Delegate Function Slot(ByVal self As IntPtr, ByVal a As IntPtr, ByVal b As IntPtr) As Integer

    Private Const E_NOINTERFACE As Integer = &H80004002
    Private Const E_FAIL As Integer = &H80004005
    Private ReadOnly IID_IUnknown As New Guid("00000000-0000-0000-C000-000000000046")

    Private Class Entry
        Public target As Object
        Public iface As Type
        Public refs As Integer
    End Class

    Private ReadOnly objects As New Dictionary(Of IntPtr, Entry)
    Private ReadOnly vtables As New Dictionary(Of Type, IntPtr)
    ' Native code holds the slots' function pointers, so the delegates stay referenced.
    Private ReadOnly slots As New List(Of Slot)

    ''' <summary>A new COM object for target seen as iface, holding one reference for the caller.</summary>
    Public Function create(ByVal target As Object, ByVal iface As Type) As IntPtr
        If target Is Nothing Then Return IntPtr.Zero
        SyncLock objects
            Dim self As IntPtr = Marshal.AllocHGlobal(IntPtr.Size)
            Marshal.WriteIntPtr(self, vtableFor(iface))
            objects(self) = New Entry With {.target = target, .iface = iface, .refs = 1}
            Return self
        End SyncLock
    End Function

    Private Function vtableFor(ByVal iface As Type) As IntPtr
        If vtables.ContainsKey(iface) Then Return vtables(iface)
        ' An IUnknown-based interface's methods follow IUnknown's three in declaration order.
        Dim methods As MethodInfo() = iface.GetMethods().OrderBy(Function(m) m.MetadataToken).ToArray()
        Dim entries As New List(Of Slot) From {AddressOf queryInterface, AddressOf addRef, AddressOf release}
        For Each m As MethodInfo In methods
            Dim method As MethodInfo = m
            entries.Add(Function(self, a, b) invoke(self, method, a, b))
        Next
        Dim table As IntPtr = Marshal.AllocHGlobal(IntPtr.Size * entries.Count)
        For i As Integer = 0 To entries.Count - 1
            slots.Add(entries(i))
            Marshal.WriteIntPtr(table, i * IntPtr.Size, Marshal.GetFunctionPointerForDelegate(entries(i)))
        Next
        vtables(iface) = table
        Return table
    End Function

    Private Function queryInterface(ByVal self As IntPtr, ByVal iid As IntPtr, ByVal result As IntPtr) As Integer
        Dim wanted As Guid = CType(Marshal.PtrToStructure(iid, GetType(Guid)), Guid)
        SyncLock objects
            Dim entry As Entry = Nothing
            If objects.TryGetValue(self, entry) AndAlso (wanted = IID_IUnknown OrElse wanted = entry.iface.GUID) Then
                entry.refs += 1
                Marshal.WriteIntPtr(result, self)
                Return 0
            End If
        End SyncLock
        Marshal.WriteIntPtr(result, IntPtr.Zero)
        Return E_NOINTERFACE
    End Function

    Private Function addRef(ByVal self As IntPtr, ByVal a As IntPtr, ByVal b As IntPtr) As Integer
        SyncLock objects
            Dim entry As Entry = Nothing
            If Not objects.TryGetValue(self, entry) Then Return 0
            entry.refs += 1
            Return entry.refs
        End SyncLock
    End Function

    Private Function release(ByVal self As IntPtr, ByVal a As IntPtr, ByVal b As IntPtr) As Integer
        SyncLock objects
            Dim entry As Entry = Nothing
            If Not objects.TryGetValue(self, entry) Then Return 0
            entry.refs -= 1
            If entry.refs = 0 Then
                objects.Remove(self)
                Marshal.FreeHGlobal(self)
            End If
            Return entry.refs
        End SyncLock
    End Function

    Private Function invoke(ByVal self As IntPtr, ByVal method As MethodInfo, ByVal a As IntPtr, ByVal b As IntPtr) As Integer
        Try
            Dim entry As Entry
            SyncLock objects
                entry = objects(self)
            End SyncLock
            Dim args As New List(Of Object)
            Dim result As IntPtr = a
            If method.GetParameters().Length = 1 Then
                If method.GetParameters()(0).ParameterType Is GetType(String) Then
                    args.Add(Marshal.PtrToStringBSTR(a))
                Else
                    args.Add(BitConverter.ToInt32(BitConverter.GetBytes(a.ToInt64()), 0))
                End If
                result = b
            End If
            Dim value As Object = method.Invoke(entry.target, args.ToArray())
            If method.ReturnType Is GetType(Void) Then
            ElseIf method.ReturnType Is GetType(String) Then
                Marshal.WriteIntPtr(result, If(value Is Nothing, IntPtr.Zero, Marshal.StringToBSTR(value)))
            ElseIf method.ReturnType.IsInterface Then
                Marshal.WriteIntPtr(result, create(value, method.ReturnType))
            Else
                Marshal.WriteInt32(result, CInt(value))
            End If
            Return 0
        Catch ex As Exception
            Return E_FAIL
        End Try
    End Function

End Module
